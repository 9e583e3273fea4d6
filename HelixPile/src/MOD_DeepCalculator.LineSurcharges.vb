' Line loads on a retaining wall are turned into lateral pressures at each wall node for one
' stage, and two passive-coefficient helpers are provided alongside. Calculate_LineSurcharges
' hands each load in DS.LineLoads to Calculate_LineSurcharge. That routine applies the load
' factor, picks a distribution method from OptUseDistributionAngle and then adds elastic line-load
' pressures into MyW.QpresI and MyW.QpresJ. Those arrays are indexed by (node, stage) and shared
' by every load and method. Because results are added with +=, Reset_Surcharges must zero the
' stage column before loads are applied.
Imports System.Math

Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' FR is used in radians, since it goes straight into Sin. The level-ground value starts from
    ''' (1+sinFR)/(1-sinFR), e.g. FR = 30° gives 1.5/0.5 = 3.0. That value is replaced only when the
    ''' stage enables wall friction (UseWallFRP).
    ''' </summary>
    Public Function ReturnKP_LevelGround(ByRef FR As Double, ByRef MyW As MOD_WallResults.WallInstance,
                                         ByRef MyST As Stage, ByRef Ax As Double, ByRef Ay As Double) As Double
        Dim WFR As Double
        'Find Passive Coefficient Kp for level ground

        ReturnKP_LevelGround = (1 + Sin(FR)) / (1 - Sin(FR))

        'Find wall friction angle
        If MyST.UseWallFRP = True Then
            ' DFrictionType 1 takes DFRP as a percent of FR, so DFRP = 50 with FR = 30° gives 15°
            ' in radians. Type 2 converts DFR from degrees. Any other type leaves WFR at its
            ' default of 0.
            Select Case MyW.DFrictionType
                Case 0
                    WFR = 0
                Case 1
                    WFR = MyW.DFRP * FR / 100
                Case 2
                    WFR = MyW.DFR * PI / 180
            End Select

            With MyST

                ' Every method is called for level ground (slope 0). The EC7 variants also get a
                ' vertical wall back of 90° converted to radians.
                Select Case .RESIST_KP_EQUATION_DFR
                    Case 1
                        ReturnKP_LevelGround = Kp_ButteeTable(0, WFR, FR, True, True)
                    Case 2
                        ReturnKP_LevelGround = Kp_CaquotKerisel(FR, WFR, 0, True, True)
                    Case 3
                        ReturnKP_LevelGround = Lancellota_Kp(FR, 0, WFR, True, True, Ax, Ay)
                    Case 4
                        ReturnKP_LevelGround = EC7_Kp(FR, 0, 90 / 180 * PI, WFR, True, True)
                    Case 5
                        ReturnKP_LevelGround = EC7_Kp_Orr(FR, 0, 90 / 180 * PI, WFR, True, True)
                    Case Else 'coulomb
                        ' When WFR = 0 this reduces to cos²FR/(1-sinFR)², which equals the Rankine
                        ' value above, e.g. 3.0 for FR = 30°.
                        ReturnKP_LevelGround = Cos(FR) * Cos(FR) / (Cos(WFR) * (1 - Sqrt(Sin(WFR + FR) * Sin(FR) / Cos(WFR))) ^ 2) * Cos(WFR)

                End Select
            End With
        End If

    End Function


    ''' <summary>
    ''' The wall angle is fixed at PI/2 (vertical), and the stage's UseWallFRP flag decides whether
    ''' wall friction applies.
    ''' </summary>
    Public Function ReturnPassiveDFR(ByRef FR As Double, ByRef MyST As Stage, ByRef MyW As MOD_WallResults.WallInstance) As Double
        Dim Df As Double = 0
        Return Return_WallFriction(FR, MyW, PI / 2, Df, MyST.UseWallFRP, False)
    End Function

    'Reset Surcharges
    Public Sub Reset_Surcharges(ByVal MyN As Integer, ByRef MyW As WallResults)
        ' Clears the stage column MyN of both pressure arrays for nodes 0 through Nd inclusive.
        Dim i As Integer
        ''Reset presures
        For i = 0 To MyW.Nd()
            ' If an index is out of range, the exception is swallowed, that entry is left as it
            ' was and the loop moves on to the next node.
            Try
                MyW.QpresI(i, MyN) = 0
                MyW.QpresJ(i, MyN) = 0
            Catch ex As Exception

            End Try
        Next
    End Sub
    Public Sub Calculate_LineSurcharges(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MyST As Stage, ByVal Windex As Integer,
                                        ByRef DS As DesignSection,
                                        ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String,
                                        ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
                                        ByRef UseEquationsWithRigidity As Boolean,
                                        ByRef MyXML As MyXML_Result, ByRef OptUseDistributionAngle As Integer,
                                        ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                        ByRef Winst As WallInstance, ByRef MyWsec As Wall, ByRef MyScratch As ScratchWriter, ByRef p3 As Project3D_Deep)

        ' With no line loads, the pressure arrays stay exactly as they are.
        If DS.LineLoads.Count = 0 Then Exit Sub

        ' Each load adds into the same QpresI/QpresJ column, so the sums do not depend on order.
        ' EchoString and the XML report do grow in list order.
        For iSur = 0 To DS.LineLoads.Count - 1
            Calculate_LineSurcharge(MyN, MyW, MyST, Windex,
                                    DS, TempUserCode, SoilCase1, EchoString,
                                    DR_Side, UseStandardFactorB, StandardFactor,
                                                UseEquationsWithRigidity,
                                                MyXML, OptUseDistributionAngle, MyB, MySoils, Winst, MyWsec,
                                                DS.LineLoads(iSur), iSur, MyST.mElasticLoads, MyScratch, p3)

        Next

    End Sub

    Public Sub Calculate_LineSurcharge(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MyST As Stage, ByVal Windex As Integer,
                                ByRef DS As DesignSection,
                                ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String,
                                ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
                                ByRef UseEquationsWithRigidity As Boolean,
                                ByRef MyXML As MyXML_Result, ByRef OptUseDistributionAngle As Integer,
                                 ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef Winst As WallInstance, ByRef MyWsec As Wall,
                                ByRef MyL As LineLoad, ByRef iSur As Integer, mElasticLoads As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)


        Dim Zi, Pxi, Pzi, Dx, ZSo1, ZSurface, Pn, Zo, Di, Beta2, D1, SH_1, SH_2 As Double
        Dim DoCalc, IsOnSurface, AnyIOnWall, UseMaxLoadFromIorJ, WallConfined As Boolean
        Dim SurfaceIndex, MaxLoadPointIndex, ZLoad_ElasticityEquation As Integer
        Dim MaxLoadMagnitude As Double

        ' This starting value is overwritten by the per-node, per-side value before each pressure
        ' call.
        D1 = 0.25

        Dim ZSoilTotalHeight As Double
        Dim ZSoilTotalHeightR As Double

        ' The left side uses its last surface point and the right side its first, each measured
        ' above the active wall bottom. A non-positive height is clamped to 1, e.g. surface Y 10
        ' over bottom 12 gives -2, which becomes 1.
        ZSoilTotalHeight = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y - MyST.WallBottomActive
        ZSoilTotalHeightR = MyST.SurfaceR(0).Y - MyST.WallBottomActive
        If ZSoilTotalHeight <= 0 Then ZSoilTotalHeight = 1
        If ZSoilTotalHeightR <= 0 Then ZSoilTotalHeightR = 1

        Dim line As String
        Dim space As String = vbTab + vbTab
        Dim SurchargesFactor As Double = 1.0
        SurchargesFactor = 1

        With MyL
            ' The GoTo exits land on the reporting block. With option 0, that block still writes
            ' the load position and magnitudes, which are still zero at that point.
            If .IsActive(MyN) = False Then GoTo QuitWithoutCalculation
            If DS.ListOfWallsAtX(.X, 0).Contains(Windex) = False Then GoTo QuitWithoutCalculation

            'Echo String
            line = ""
            ' The line is cleared first, so only this load's factor text is added to EchoString
            ' and the scratch output.
            SurchargesFactor = LoadFactor_LineLoad(MyN, MyL, iSur, DS,
         MyST, TempUserCode, SoilCase1, line, DR_Side, UseStandardFactorB, StandardFactor, space)
            EchoString = EchoString & line

            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(space & line)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(space & "Load Factor: LF= " & SurchargesFactor)

            With MyXML
                .Add_SimpleText("Examine line load: " & iSur & " " & MyL.name & " for stage " & MyN & " with load factor LF= " & Round(SurchargesFactor, 3))

            End With

            ' A load on the wall is still factored and reported, but it adds no pressure here.
            If .IsOnWall = True Then GoTo QuitWithoutCalculation

            'Calculate wall surcharges in the surcharge location on each of the nodes
            'FOR EVERY WALL'S PRESSURE...

            If .IsSurface = False Then

                ' A buried load more than 0.01 above the ground surface at its X leaves the
                ' routine with Exit Sub. Unlike the GoTo exits, this also skips the final report.
                ZSurface = Y_Surface(MyN, .X, MyST, Winst, P3, False)
                'if it is the surface... we do not check if load is ok

                'If this is not loaded with surface load, check
                If .Z(MyN) > ZSurface + 0.01 Then Exit Sub

            End If

            'line Load is assumed to be horizontal...

            If OptUseDistributionAngle = 0 Or OptUseDistributionAngle = 7 Then
                'Calculate using Equations for wall rigidity

                If UseEquationsWithRigidity = True Then
                    ' With rigidity equations, the elastic-load multiplier is applied only to
                    ' loads below the surface, e.g. LF 1.5 × mElasticLoads 2 = 3.0.
                    If .IsSurface = False Then

                        SurchargesFactor = SurchargesFactor * mElasticLoads
                        With MyXML
                            .Add_SimpleText("Equations with wall rigidity are used, additional factor for elasticity equations applied. ")

                            .Add_TwoParameterMultiply("Total load factor LF",
                                                  "tot", "LF", "", "m", "ElasticLoads", Round(SurchargesFactor, 3), " applied on loads that are not on the surface.")

                        End With
                    End If

                Else
                    'use the screen input
                    If .ElasticityEquation <> 3 And .ElasticityEquation <> 2 Then
                        ' Without rigidity equations, the multiplier is applied unless the load's
                        ' ElasticityEquation is 2 or 3. The report line appears whenever the
                        ' multiplier differs from 1.
                        SurchargesFactor = SurchargesFactor * mElasticLoads
                    End If
                    If mElasticLoads <> 1 Then
                        With MyXML
                            .Add_TwoParameterMultiply("  Total load factor LF",
                                                  "tot", "LF", "", "m", "ElasticLoads", Round(SurchargesFactor, 3), " elasticity equations for flexible walls.")

                        End With
                    End If

                End If


            ElseIf OptUseDistributionAngle = 6 Then
                'Use NORVODEX Methods
                With MyXML
                    .Add_SimpleText("Line load effects computed with NORVODEX ACM 2015 Plate A-6B Methods.")
                End With
                ' The NORVODEX routine receives the factored SurchargesFactor and does its own
                ' work. Control then continues into the elastic node loop below.
                NORVODEX_METHODS.CalculateLineLoad(MyL, MyN, DR_Side, MyST, MyW, DS, TempUserCode, SoilCase1,
                                    UseStandardFactorB, StandardFactor, SurchargesFactor, Winst, P3)
            Else
                'Use Teng Method 

                Dim OnlyHorizontal = False
                ' Options 3 and 5 use only the horizontal load. Option 4 marks the wall as
                ' confined, and that flag is then passed to the distribution-angle routine.
                If OptUseDistributionAngle = 3 Or OptUseDistributionAngle = 5 Then
                    'Only Horizontal load is used to calculate horizontal effects
                    OnlyHorizontal = True
                ElseIf OptUseDistributionAngle = 4 Then
                    WallConfined = True
                End If

                ' Options 1 and 4 spread the load with the stage's STRIP_BETA distribution angle.
                If OptUseDistributionAngle = 1 Or OptUseDistributionAngle = 4 Then
                    LineLoad_ApplyToWallWithDistributionAngle(MyL, MyW, MyST, DS, MyN,
                        MyST.STRIP_BETA, SurchargesFactor, OnlyHorizontal, SoilCodes(0), WallConfined,
                        MyB, MySoils, OptUseDistributionAngle, Winst, P3)
                End If

                ' Options 2, 3 and 5 use a triangular distribution instead. Option 8 and any other
                ' unlisted option reach neither call.
                If OptUseDistributionAngle = 2 Or OptUseDistributionAngle = 3 Or OptUseDistributionAngle = 5 Then
                    LineLoad_ApplyToWallWithTriangularDistribution(MyL, MyW, MyST, DS, MyN,
                      MyST.STRIP_BETA, SurchargesFactor, OnlyHorizontal, SoilCodes(0), Winst, P3)
                End If

            End If

            '_______________________________________________________________________ I=Left J=Right EXCAVATED .... J=Left I=Right
            Dim SurfaceFlag, Zc As Double
            ' Dx is the horizontal distance from the load to the near wall face. For a wall at X =
            ' 10 with W = 0.5 and a load at X = 13, Dx = 2.5 with SurfaceFlag -1. A load lying
            ' between the two faces keeps SurfaceFlag at 0, so every node pressure below comes out
            ' as 0.
            Dim DBG_DOUBLE As Double

            DBG_DOUBLE = .X
            If DBG_DOUBLE <= MyW.RES.X Then
                'LINE LOAD IS ON LEFT SIDE OF EXCAVATION
                Dx = MyW.RES.X - MyL.X
                SurfaceIndex = MyST.SurfaceL.GetUpperBound(0)
                ZSo1 = MyST.SurfaceL(SurfaceIndex).Y
                SurfaceFlag = 1
                Zc = ZSoilTotalHeight
            ElseIf DBG_DOUBLE >= Winst.X + Winst.W Then

                'LINE LOAD IS ON RIGHT SIDE OF EXCAVATION
                Dx = MyL.X - (Winst.X + Winst.W)
                SurfaceIndex = 0
                ZSo1 = MyST.SurfaceR(SurfaceIndex).Y
                SurfaceFlag = -1
                Zc = ZSoilTotalHeightR
            End If

            Pxi = .Px(MyN)
            Pzi = .Pz(MyN)
            ZLoad_ElasticityEquation = .ElasticityEquation
            ' Option 8 keeps the vertical load and forces plane-strain equation 4. Option 0 keeps
            ' both components and the load's own equation.
            If OptUseDistributionAngle = 8 Then
                ZLoad_ElasticityEquation = 4  'Use new plane strain equations for LSM cases!
            Else
                ' Every other nonzero option, including 6 after its NORVODEX call, drops Pz. A load
                ' with no horizontal component then adds nothing here.
                If OptUseDistributionAngle > 0 Then Pzi = 0
                If OptUseDistributionAngle > 0 And Pxi = 0 Then
                    GoTo QuitWithoutCalculation
                End If
            End If


            ' Zo is the load's depth below the ground at its X. For example, a surface at 100 and
            ' a load at Z 97 give Zo = 3.
            IsOnSurface = MyL.IsSurface
            Zo = 0
            If IsOnSurface = False Then
                Zo = Y_SurfaceGeneral(MyN, MyL.X, DS, P3) - MyL.Z(MyN)

            Else
                'when it is on EL=0... don't check negative EL.
            End If
            ' A cut-off load is treated as a surface load. Zc is limited to the load's height
            ' above the wall bottom but kept at least 1. For example, Zc 12, load Z 8 and bottom 2
            ' give min(12, 6) = 6.
            If MyL.CutOffAboveElevation = True Then
                IsOnSurface = True
                Zc = Min(Zc, MyL.Z(MyN) - MyST.WallBottomActive)
                Zc = Max(Zc, 1)
                Zo = Min(Zo, MyL.Z(MyN))
            End If
            MaxLoadMagnitude = 0

            ' Only nodes at or below the chosen side's surface elevation ZSo1 take pressure. Zi is
            ' how far each node lies below the load elevation.
            For NodeR = 0 To MyW.Nd
                If MyW.RES.EL(NodeR) <= ZSo1 Then
                    'Effects further than SurfaceIndex are not applied on the wall
                    Zi = MyL.Z(MyN) - MyW.RES.EL(NodeR)

                    ' The two wall sides can carry different values, so the pressure is computed
                    ' once per side at every node.
                    D1 = MyW.nPoissonI(NodeR)

                    '_______________________________________________________I SIDE Left
                    SH_1 = SurfaceFlag * Max(SH_LineLoad(Pxi, Pzi, D1, Zi, Dx, IsOnSurface, Zo, Zc, UseEquationsWithRigidity, ZLoad_ElasticityEquation, DS.ProjectInfo), 0) * SurchargesFactor

                    '_____________________________________________J Side Right
                    D1 = MyW.nPoissonJ(NodeR)

                    ' Negative raw results are clipped to 0 before the sign is applied. A load on
                    ' the right therefore pushes in the negative direction.
                    SH_2 = SurfaceFlag * Max(SH_LineLoad(Pxi, Pzi, D1, Zi, Dx, IsOnSurface, Zo, Zc, UseEquationsWithRigidity, ZLoad_ElasticityEquation, DS.ProjectInfo), 0) * SurchargesFactor

                    ' This tracks the node and side with the largest magnitude for the sample
                    ' calculation. Because the test is a strict >, a tie keeps the earlier node,
                    ' and equal sides at a node fall to I.
                    If Max(Abs(SH_1), Abs(SH_2)) > MaxLoadMagnitude Then
                        MaxLoadPointIndex = NodeR
                        If Abs(SH_2) > Abs(SH_1) Then UseMaxLoadFromIorJ = True Else UseMaxLoadFromIorJ = False
                        MaxLoadMagnitude = Max(Abs(SH_1), Abs(SH_2))
                    End If


                    ' These are added onto earlier loads and methods, which is why the stage
                    ' column must be reset beforehand.
                    MyW.QpresI(NodeR, MyN) += SH_1
                    MyW.QpresJ(NodeR, MyN) += SH_2


                End If


            Next

QuitWithoutCalculation:

            ' The detailed report is written only for option 0. Under that option
            ' ZLoad_ElasticityEquation equals the load's own equation, so recomputing with
            ' MyL.ElasticityEquation reproduces the loop's value.
            If OptUseDistributionAngle = 0 Then
                With MyXML
                    .Add_SimpleText("Load Position: X" & iSur & "= " & Dx & DS.ProjectInfo.UnitS & " , Z" & iSur & "= " & ZSo1 & DS.ProjectInfo.UnitS)

                    .Add_SimpleEqual("Vertical load P", "z", Round(Pzi, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF)
                    If Pxi <> 0 Then
                        .Add_SimpleEqual("Horizontal load P", "x", Round(Pxi, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF)
                    End If


                    ' The maximum point's pressure is recomputed with MyXML passed in, so the
                    ' report shows its working. The side is taken from UseMaxLoadFromIorJ.
                    If MaxLoadMagnitude > 0 Then
                        .Add_SimpleText("Sample surcharge calculations at maximum point for this load at El. " & Round(MyW.RES.EL(MaxLoadPointIndex), 3) & " " & DS.ProjectInfo.UnitL)
                        Dim Zix_ = MyL.Z(MyN) - MyW.RES.EL(MaxLoadPointIndex)
                        Dim maxSH As Double
                        If UseMaxLoadFromIorJ = False Then
                            'On Left
                            D1 = MyW.nPoissonI(MaxLoadPointIndex)
                            'CALCULATE Hi ON LEFT I SIDE FIRST
                            maxSH = max(SH_LineLoad(Pxi, Pzi, D1, Zix_, Dx, IsOnSurface, Zo, Zc, UseEquationsWithRigidity,
                                      MyL.ElasticityEquation, MyXML, DS.ProjectInfo), 0)
                        Else
                            'On Right
                            D1 = MyW.nPoissonJ(MaxLoadPointIndex)
                            maxSH = max(SH_LineLoad(Pxi, Pzi, D1, Zix_, Dx, IsOnSurface, Zo, Zc, UseEquationsWithRigidity,
                                      MyL.ElasticityEquation, MyXML, DS.ProjectInfo), 0)
                        End If
                        ' The factor is printed only when it differs from 1, but the value itself
                        ' is the same either way.
                        If SurchargesFactor <> 1 Then
                            maxSH = maxSH * SurchargesFactor
                            .Add_TwoParameterMultiply("Multiply by load factor, thus q",
                                                      "h.tot." & iSur, "LF", "", "q", "h", Round(maxSH, 3), DS.ProjectInfo.UnitS)

                        End If
                        ' For a load on the right, the sample value is shown negated, matching the
                        ' sign stored in the arrays.
                        If SurfaceFlag < 0 Then
                            .Add_SimpleEqual("However load is applied on left direction, q", "h.tot." & iSur, Round(-maxSH, 3), DS.ProjectInfo.UnitS)
                        End If
                    End If
                End With

                ' The scratch output repeats the position and magnitudes in raw, unrounded form.
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(space & "Load Position: X" & iSur & "= " & Dx & " , Z" & iSur & "= " & ZSo1 & " Load Magnitude: Px" & iSur & " = " & Pxi & " Pz" & iSur & "= " & Pzi & vbCrLf)
            End If
        End With
QuitWithoutHorizLine:

    End Sub

    ''' <summary>
    ''' This follows the same per-load loop as Calculate_LineSurcharges, but each load goes to the
    ''' horizontal-only base routine with the stage's elastic-load multiplier.
    ''' </summary>
    Public Sub Calculate_LineSurchargesOnlyHorizontal(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MyST As Stage, ByVal Windex As Integer,
                                        ByRef DS As DesignSection,
                                        ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String,
                                        ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
                                        ByRef UseEquationsWithRigidity As Boolean,
                                        ByRef MyXML As MyXML_Result, ByRef OptUseDistributionAngle As Integer,
                                        ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                        ByRef Winst As WallInstance, ByRef MyWsec As Wall, ByRef MyScratch As ScratchWriter, ByRef p3 As Project3D_Deep)

        ' With no line loads, nothing is called and the arrays stay unchanged.
        If DS.LineLoads.Count = 0 Then Exit Sub

        For iSur = 0 To DS.LineLoads.Count - 1
            Calculate_LineSurchargeOnlyHorizontalBase(MyN, MyW, MyST, Windex,
                  DS, TempUserCode, SoilCase1, EchoString,
                  DR_Side, UseStandardFactorB, StandardFactor,
                  UseEquationsWithRigidity,
                  MyXML, OptUseDistributionAngle, MyB, MySoils, Winst, MyWsec,
                  DS.LineLoads(iSur), iSur, MyST.mElasticLoads, MyScratch, p3)

        Next


    End Sub


End Module
