' Computes Wood-method seismic earth pressures on one side of a wall for load column MyN and
' writes them into MyW.EQI and MyW.EQJ. For each node, the soil's horizontal permeability decides
' which pressure applies: below the limit the soil is impervious and the total-stress value is
' used, otherwise the effective-stress value. The work runs in this order: fix the bottom and
' surface node indices, take the net vertical stresses between them on the seismic side, derive
' the two pressures, fill the per-node arrays, optionally replace them with a height-averaged
' rectangle, then store the result with the side's sign. A summary of the diagram goes into the
' ST.EQ_* fields. Every step appends explanatory text to tempECHO and, when OptRecordXML is set,
' to MyXML.
Option Strict Off
Option Explicit On

Partial Module MOD_Seismic

    Partial Public Class SeismicWallResultCalculator

        ''' <summary>
        ''' Any DR_SIDE of zero or below takes the left-side branches in most places. Results go
        ''' into column MyN of MyW, and tempECHO is only ever appended to.
        ''' </summary>
        Public Shared Sub CALC_EQ_Wood_Automatic(ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef GWT As GroundWater, ByRef MyI As ProjectInformation, MyB As Boring, ByRef tempUserCode As General_SoilCode, ByVal UseAverageEQB As Boolean, ByRef tempECHO As String, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)
            'DR_SIDE=-1 => Left seismic pressures will be applied
            'DR_SIDE=1 =>  Right seismic pressures will be applied

            'Permeability limit for impervious behavior
            Dim Klimit As Double = 0.0005 '0.0005 (SI)
            ' The SI limit is scaled by the ratio of the length factors of UnitConvert entry 1 and
            ' the entry for the project unit system, so it can be compared with Kx in project
            ' length units per second.
            Klimit *= UnitConvert(1).L / UnitConvert(MyI.UnitSystem - 1).L

            Dim MyMsg As String
            Dim MyGroundMsg As String
            If OptRecordXML = True Then
                MyXML.Add_SimpleText("Seismic pressures according to Wood method with pervious-impervious behavior determined automatically from EC8 limits.")
                MyXML.Add_SimpleEqual("K", "limit", Math.Round(Klimit, 8), MyI.UnitL & " per sec (EC8 permeability limit for impervious behavior)")
            End If

            ' With custom layer lines, an equivalent boring is regenerated into MyB at the wall x
            ' (left) or at the first right-surface x (right) before any soil lookup below uses
            ' MyB.
            If UseCustomLineMode = True Then
                If DR_SIDE <= 0 Then
                    DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyW.RES.x, DS, MyB, P3.Soils, P3)
                Else
                    DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, ST.SurfaceR(0).X, DS, MyB, P3.Soils, P3)
                End If
            End If

            Dim j1 As Integer
            Dim godown As Integer
            Dim gtop As Integer
            Dim wtxL As Double
            Dim wtxR As Double

            Dim Elyi As Integer
            Dim Elsurf As Integer

            ' Elyi is the default bottom node of the pressure diagram. Node 0 is the top and
            ' elevations fall as the index grows, which the area sum in the averaging step relies
            ' on.
            Elyi = Find_iAtEL(MyW, ST.WallBottomActive)
            MyMsg = "Seismic pressures are applied to the wall bottom at EL= " & Math.Round(MyW.RES.EL(Elyi), 3) & MyI.UnitL

            '1) Find water elevations
            Call ST.GetLeftRightWaterElev(wtxL, wtxR, MyW.RES.x)

            ' Elsurf is read from the ground on the side opposite the seismic side, which becomes
            ' the diagram bottom when EQ_Hexc is set.
            If DR_SIDE = -1 Then
                'DR_SIDE = -1 =>Left seismic pressures will be applied
                Elsurf = Find_iAtEL(MyW, ST.SurfaceR(0).Y)
            Else
                'DR_SIDE = 1 =>Right seismic pressures will be applied
                godown = ST.SurfaceL.GetUpperBound(0)
                Elsurf = Find_iAtEL(MyW, ST.SurfaceL(godown).Y)
            End If

            ' The index is clamped at 0 so that a negative result from Find_iAtEL is never used to
            ' read EL.
            MyGroundMsg = "Ground surface at EL= " & Math.Round(MyW.RES.EL(Math.Max(Elsurf, 0)), 3) & MyI.UnitL

            If ST.EQ_Hexc = True Then
                'if seismic pressures applied to excavation subgrade
                Elyi = Elsurf
                MyMsg = "Seismic pressures are applied to the excavation at EL= " & Math.Round(MyW.RES.EL(Elyi), 3) & MyI.UnitL
                If OptRecordXML = True Then
                    MyXML.Add_SimpleText("Seismic pressures assumed to excavation subgrade at El. " & Math.Round(MyW.RES.EL(Elyi), 3) & MyI.UnitL)
                End If
            End If

            ' Both messages are echoed before the side check below, which may still move Elyi back
            ' to the wall bottom.
            tempECHO = tempECHO & MySpaceS & "* " & MyGroundMsg & vbCrLf
            tempECHO = tempECHO & MySpaceS & "* " & MyMsg & vbCrLf

            Dim YW1 As Double
            Dim YW2 As Double
            YW1 = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
            YW2 = ST.SurfaceR(0).Y

            ' If the opposite side's ground is higher than the seismic side's ground, the bottom
            ' reverts to the active wall bottom, overriding the EQ_Hexc choice made above.
            Select Case DR_SIDE
                Case -1
                    If YW2 > YW1 Then Elyi = Find_iAtEL(MyW, ST.WallBottomActive)
                Case 1
                    If YW2 < YW1 Then Elyi = Find_iAtEL(MyW, ST.WallBottomActive)
            End Select

            Dim SIV() As Double
            ' Both arrays span every node 0..Nd. SIV holds the value approaching a node from above
            ' and SIVT the value leaving it downward, which is how the surface and bottom steps
            ' are encoded later.
            ReDim SIV(0 To MyW.Nd())
            Dim SIVT() As Double
            ReDim SIVT(0 To MyW.Nd())

            'Values for ax (horizontal acceleration) and az (vertical acceleration)
            Dim Ax As Double
            Dim Az As Double
            Dim as_ As Double
            ' Only the size of the horizontal acceleration matters here; the vertical acceleration
            ' keeps its sign. With Ax=0.2 and Az=0.1, as_ = 0.9 and the multiplier Ax*as_ = 0.18.
            Ax = Math.Abs(ST.EQ_ax) 'Use Abs to convert to positive value for acceleration
            Az = ST.EQ_ay

            as_ = 1.0 - Az

            ' Ax and Az are printed unrounded here, and later lines use rounded values.
            tempECHO = tempECHO & MySpaceS & "* Automatic calculation of Wood seismic pressures for wall: " & MyWi.Name & " , with Ax= " & Ax & "g, Az= " & Az & "g" & vbCrLf

            Dim YTop As Double 'surface elevation at the seismic side
            Dim YW As Double 'water elevation at the seismic side
            Dim SvBot As Double
            Dim SvBotTot As Double
            Dim TTEQ As Double

            ' Left branch: stresses are measured from the last left-surface point down to Elyi.
            ' gtop is clamped to 0 for the same reason as Elsurf.
            If DR_SIDE <= 0 Then
                godown = ST.SurfaceL.GetUpperBound(0)
                YTop = ST.SurfaceL(godown).Y

                gtop = Find_iAtEL(MyW, ST.SurfaceL(godown).Y)
                gtop = Math.Max(gtop, 0)

                ' Net stresses remove the stress already present at ground level. For example, if
                ' SvL is 150 at the bottom and 0 at the surface, SvBot is 150.
                SvBot = MyW.SvL(Elyi, MyN) - MyW.SvL(gtop, MyN)
                SvBotTot = MyW.SvTL(Elyi, MyN) - MyW.SvTL(gtop, MyN)

                ' This TTEQ is only a provisional value; the node loops below overwrite it.
                TTEQ = SvBot * Ax
                YW = wtxL

                tempECHO = tempECHO & MySpaceS & "* Vertical net effective stress SV1 = sv'.bottom - sv'surface = " & Math.Round(MyW.SvL(Elyi, MyN), 3) & " - " & Math.Round(MyW.SvL(gtop, MyN), 3) & " = " & Math.Round(SvBot, 3) & vbCrLf
                tempECHO = tempECHO & MySpaceS & "* Vertical net total stress SVT1 = svt.bottom - svt.surface = " & Math.Round(MyW.SvTL(Elyi, MyN), 3) & " - " & Math.Round(MyW.SvTL(gtop, MyN), 3) & " = " & Math.Round(SvBotTot, 3) & vbCrLf

                If OptRecordXML = True Then
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vTot.Bot", Math.Round(MyW.SvTL(Elyi, MyN), 3), MyI.UnitS)
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vTot.Top.(" & Math.Round(YTop, 3) & ")", Math.Round(MyW.SvTL(gtop, MyN), 3), MyI.UnitS)
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vEff.Bot", Math.Round(MyW.SvL(Elyi, MyN), 3), MyI.UnitS)
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vEff.Top.(" & Math.Round(YTop, 3) & ")", Math.Round(MyW.SvL(gtop, MyN), 3), MyI.UnitS)
                End If

            ElseIf DR_SIDE = 1 Then

                ' Right branch: the seismic-side ground is the first right-surface point, and the
                ' water level comes from wtxR.
                godown = 0
                gtop = Find_iAtEL(MyW, ST.SurfaceR(godown).Y)
                gtop = Math.Max(gtop, 0)

                YTop = ST.SurfaceR(godown).Y
                SvBot = MyW.SvR(Elyi, MyN) - MyW.SvR(gtop, MyN)
                SvBotTot = MyW.SvTR(Elyi, MyN) - MyW.SvTR(gtop, MyN)

                TTEQ = SvBot * Ax
                YW = wtxR

                tempECHO = tempECHO & MySpaceS & "* Vertical net effective stress SV1 = sv'.bottom - sv'surface = " & Math.Round(MyW.SvR(Elyi, MyN), 3) & " - " & Math.Round(MyW.SvR(gtop, MyN), 3) & " = " & Math.Round(SvBot, 3) & vbCrLf
                tempECHO = tempECHO & MySpaceS & "* Vertical net total stress SV2 = svt.bottom - svt.surface = " & Math.Round(MyW.SvTR(Elyi, MyN), 3) & " - " & Math.Round(MyW.SvTR(gtop, MyN), 3) & " = " & Math.Round(SvBotTot, 3) & vbCrLf

                If OptRecordXML = True Then
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vTot.Bot", Math.Round(MyW.SvTR(Elyi, MyN), 3), MyI.UnitS)
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vTot.Top.(" & Math.Round(YTop, 3) & ")", Math.Round(MyW.SvTR(gtop, MyN), 3), MyI.UnitS)

                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vEff.Bot", Math.Round(MyW.SvR(Elyi, MyN), 3), MyI.UnitS)
                    MyXML.Add_SimpleEqual(GREEK_Sigma, "vEff.Top.(" & Math.Round(YTop, 3) & ")", Math.Round(MyW.SvR(gtop, MyN), 3), MyI.UnitS)
                End If

            End If

            'Seismic pressures for pervious and impervious soils
            Dim FFi As Double
            Dim FFj As Double
            ' Both pressures are uniform over depth. For example, with SvBot=150, Ax=0.2 and
            ' Az=0.1, FFi = 150*0.2*0.9 = 27; with SvBotTot=250, FFj = 45.
            FFi = SvBot * Ax * as_
            FFj = SvBotTot * Ax * as_

            tempECHO = tempECHO & MySpaceS & "* For pervious soils seismic load =>   DEQ1 = sv1 x Ax x (1-Az) = " & Math.Round(SvBot, 3) & " x " & Math.Round(Ax, 3) & " x (1 - " & Math.Round(Az, 3) & ")= " & FFi & vbCrLf
            tempECHO = tempECHO & MySpaceS & "* For impervious soils seismic load => DEQ2 = sv2 x Ax x (1-Az) = " & Math.Round(SvBotTot, 3) & " x " & Math.Round(Ax, 3) & " x (1 - " & Math.Round(Az, 3) & ")= " & FFj & vbCrLf

            If OptRecordXML = True Then

                ' The four pieces render the equation as (sigma bottom - sigma surface)(1 - Az) Ax
                ' for the XML report.
                Dim tempS(0 To 3) As String

                tempS(0) = MyXML.Return_OneParameter("(" & GREEK_Sigma, "vEff.Bot", "")
                tempS(1) = MyXML.Return_OneParameter(" - " & GREEK_Sigma, "vEff.El(" & Math.Round(YTop, 3) & ")", "")
                tempS(2) = MyXML.Return_OneParameter(")(1 - A", "z", "")
                tempS(3) = MyXML.Return_OneParameter(") A", "x", "")

                MyXML.Add_GenericEquations(GREEK_DELTA_CAP & "EQ", "1", tempS, Math.Round(FFi, 3), MyI.UnitS & " (Wood earthquake pressure for pervious soils)")

                tempS(0) = MyXML.Return_OneParameter("(" & GREEK_Sigma, "vTot.Bot", "")
                tempS(1) = MyXML.Return_OneParameter(" - " & GREEK_Sigma, "vTot.El(" & Math.Round(YTop, 3) & ")", "")
                tempS(2) = MyXML.Return_OneParameter(")(1 - A", "z", "")
                tempS(3) = MyXML.Return_OneParameter(") A", "x", "")

                MyXML.Add_GenericEquations(GREEK_DELTA_CAP & "EQ", "2", tempS, Math.Round(FFj, 3), MyI.UnitS & " (Wood earthquake pressure for impervious soils)")

            End If

            ' The start value -1 never matches a soil index, so the first node in the ground
            ' always produces a soil report.
            Dim ez_i As Integer = -1
            Dim Kx As Double
            Dim AREA_EQ As Double

            If DR_SIDE <= 0 Then

                ' The loop walks nodes from the top down to the bottom node. Nodes above the
                ' seismic-side ground get zero, and each node in the ground picks a pressure from
                ' its own Kx.
                For j1 = 0 To Elyi
                    If MyW.RES.EL(j1) <= YTop Then

                        'Find soil kx values
                        Kx = SoilAt_XYZ(MyN, MyW.RES.x, MyW.RES.EL(j1), ST, MyB, MyWi, P3.Soils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0.0).Kx

                        ' For example, Kx=1e-6 is below Klimit=0.0005 (SI), so the node is treated
                        ' as impervious and takes FFj.
                        If Kx < Klimit Then
                            TTEQ = FFj
                        Else
                            TTEQ = FFi
                        End If

                        'check if the soil index is different
                        If MyW.SpLI(j1).SoilIndex(MyN) <> ez_i Then
                            ez_i = MyW.SpLI(j1).SoilIndex(MyN)
                            tempECHO = tempECHO & vbCrLf & MySpaceS & "* Soils type " & ez_i & " at EL= " & Math.Round(MyW.RES.EL(j1), 3) & MyI.UnitL & ", name: " & P3.Soils(ez_i).Name & vbCrLf
                            If Kx < Klimit Then
                                tempECHO = tempECHO & MySpaceS & "* Permeability check Kx < Klimit (" & Kx & " " & DS.ProjectInfo.UnitL & "/sec <" & Klimit & " " & DS.ProjectInfo.UnitL & "/sec) . Soil is treated as impervious use DEQ2 = " & Math.Round(FFj, 3) & MyI.UnitS & vbCrLf
                            Else
                                tempECHO = tempECHO & MySpaceS & "* Permeability check Kx >= Klimit (" & Kx & " " & DS.ProjectInfo.UnitL & "/sec <" & Klimit & " " & DS.ProjectInfo.UnitL & "/sec) . Soil is treated as pervious use DEQ1 = " & Math.Round(FFi, 3) & MyI.UnitS & vbCrLf
                            End If

                            If OptRecordXML = True Then
                                MyXML.Add_SimpleText("Seismic pressures for soil type " & P3.Soils(ez_i).Name & " at El. " & Math.Round(MyW.RES.EL(j1), 3) & MyI.UnitL)
                                MyXML.Add_SimpleEqual("K", "x", Math.Round(Kx, 10), MyI.UnitL & " per sec")
                                If Kx < Klimit Then
                                    MyXML.Add_SimpleEqual("Permeability check Kx smaller than Klimit. Soil is treated as impervious use " & GREEK_DELTA_CAP & "EQ", "2", Math.Round(FFj, 3), MyI.UnitS)
                                Else
                                    MyXML.Add_SimpleEqual("Permeability check Kx greater than Klimit. Soil is treated as pervious use " & GREEK_DELTA_CAP & "EQ", "1", Math.Round(FFi, 3), MyI.UnitS)
                                End If
                            End If

                        End If
                    Else
                        TTEQ = 0
                    End If

                    ' Inside a layer the value above and below a node is the same; steps at the
                    ' surface and bottom are set afterwards.
                    SIV(j1) = TTEQ
                    SIVT(j1) = TTEQ
                Next j1
            Else
                For j1 = 0 To Elyi
                    If MyW.RES.EL(j1) <= YTop Then

                        'Find soil kx values
                        Kx = SoilAt_XYZ(MyN, MyWi.X + MyWi.W, MyW.RES.EL(j1), ST, MyB, MyWi, P3.Soils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0.0).Kx

                        If Kx < Klimit Then
                            TTEQ = FFj
                        Else
                            TTEQ = FFi
                        End If

                        'check if the soil index is different
                        If MyW.SpRI(j1).SoilIndex(MyN) <> ez_i Then
                            ez_i = MyW.SpRI(j1).SoilIndex(MyN)
                            tempECHO = tempECHO & vbCrLf & MySpaceS & "* Soils type " & ez_i & " at EL= " & Math.Round(MyW.RES.EL(j1), 3) & MyI.UnitL & ", name: " & P3.Soils(ez_i).Name & vbCrLf
                            If Kx < Klimit Then
                                tempECHO = tempECHO & MySpaceS & "* Permeability check Kx < Klimit (" & Kx & " " & DS.ProjectInfo.UnitL & "/sec <" & Klimit & " " & DS.ProjectInfo.UnitL & "/sec) . Soil is treated as impervious use DEQ2 = " & Math.Round(FFj, 3) & MyI.UnitS & vbCrLf
                            Else
                                tempECHO = tempECHO & MySpaceS & "* Permeability check Kx >= Klimit (" & Kx & " " & DS.ProjectInfo.UnitL & "/sec <" & Klimit & " " & DS.ProjectInfo.UnitL & "/sec) . Soil is treated as pervious use DEQ1 = " & Math.Round(FFi, 3) & MyI.UnitS & vbCrLf
                            End If

                            If OptRecordXML = True Then
                                MyXML.Add_SimpleText("Seismic pressures for soil type " & P3.Soils(ez_i).Name & " at El. " & Math.Round(MyW.RES.EL(j1), 3) & MyI.UnitL)
                                MyXML.Add_SimpleEqual("K", "x", Math.Round(Kx, 10), MyI.UnitL & " per sec")
                                If Kx < Klimit Then
                                    MyXML.Add_SimpleEqual("Permeability check Kx smaller than Klimit. Soil is treated as impervious use " & GREEK_DELTA_CAP & "EQ", "2", Math.Round(FFj, 3), MyI.UnitS)
                                Else
                                    MyXML.Add_SimpleEqual("Permeability check Kx greater than Klimit. Soil is treated as pervious use " & GREEK_DELTA_CAP & "EQ", "1", Math.Round(FFi, 3), MyI.UnitS)
                                End If
                            End If
                        End If
                    Else
                        TTEQ = 0
                    End If

                    SIV(j1) = TTEQ
                    SIVT(j1) = TTEQ
                Next j1
            End If

            ' Nodes below the diagram bottom carry no pressure in the work arrays.
            If Elyi < MyW.Nd Then
                For j1 = Elyi + 1 To MyW.Nd
                    SIV(j1) = 0.0
                    SIVT(j1) = 0.0
                Next j1
            End If

            ' When the ground is above the water table, the value approaching the surface node
            ' from above is zeroed, so the diagram starts at the surface node.
            If YTop > YW Then
                SIV(gtop) = 0.0
            End If

            ' The diagram is integrated with trapezoids between the downward value of the upper
            ' node and the upward value of the lower node. Nodes above ground contribute nothing.
            ' For example, 4 at 27 plus 6 at 40 gives 108 + 240 = 348 over H=10, an average of
            ' 34.8.
            If UseAverageEQB = True Then

                'Define the integral of the seismic pressure area
                For j1 = 1 To Elyi
                    AREA_EQ = AREA_EQ + (SIVT(j1 - 1) + SIV(j1)) * (MyW.RES.EL(j1 - 1) - MyW.RES.EL(j1)) / 2.0
                Next j1

                tempECHO = tempECHO & MySpaceS & "* Seismic force is averaged, total soil horizontal thrust = " & Math.Round(AREA_EQ, 3) & " " & MyI.UnitWL & vbCrLf

                Try
                    ' Floating division by zero does not throw, so a zero height (gtop equal to
                    ' Elyi) is detected as NaN or Infinity, converted into an exception and
                    ' caught, which sets the average to 0.
                    TTEQ = AREA_EQ / (MyW.RES.EL(gtop) - MyW.RES.EL(Elyi)) 'average seismic pressure
                    If Double.IsNaN(TTEQ) OrElse Double.IsInfinity(TTEQ) Then Throw New DivideByZeroException()
                    tempECHO = tempECHO & MySpaceS & "* Averaged seismic pressure EQK.ave = " & Math.Round(AREA_EQ, 3) & "/H = " & Math.Round(TTEQ, 3) & MyI.UnitS & vbCrLf
                Catch ex As Exception
                    TTEQ = 0
                End Try

                If OptRecordXML = True Then
                    MyXML.Add_SimpleEqual("Seismic force is averaged, total seismic thrust F", "eq.h", Math.Round(AREA_EQ, MyI.RoundF), MyI.UnitF)
                    MyXML.Add_FractionOneByTwo(GREEK_DELTA_CAP & "EQ", "ave", "F", "eq.h", "", "EL", "surface", "", "- EL", "base", "", Math.Round(TTEQ, 3), MyI.UnitS)
                End If

                ' The averaged diagram is a rectangle from the surface node down to Elyi. The
                ' surface node keeps zero above it and TTEQ below it.
                SIV(gtop) = 0.0
                SIVT(gtop) = TTEQ
                For j1 = gtop + 1 To Elyi
                    SIV(j1) = TTEQ
                    SIVT(j1) = TTEQ
                Next j1
            End If

            ' The top node has nothing above it and the bottom node nothing below it, so both
            ' outer edges are forced to zero whether or not averaging ran.
            SIV(0) = 0.0
            SIVT(Elyi) = 0.0

            ' Negative values are clipped, for example when Az > 1 makes as_ negative.
            For j1 = 0 To Elyi
                SIV(j1) = Math.Max(SIV(j1), 0.0)
                SIVT(j1) = Math.Max(SIVT(j1), 0.0)
            Next j1

            'Assign the I,J pressures of the pile/wall
            If DR_SIDE = 1 Then
                For j1 = 0 To Elyi
                    MyW.EQI(j1, MyN) = -SIV(j1)
                    MyW.EQJ(j1, MyN) = -SIVT(j1)
                Next j1
            Else
                For j1 = 0 To Elyi
                    MyW.EQI(j1, MyN) = SIV(j1)
                    MyW.EQJ(j1, MyN) = SIVT(j1)
                Next j1
            End If

            ' With EQ_Hexc, the downward value at the bottom node and everything below it are
            ' explicitly zeroed in the wall results.
            If ST.EQ_Hexc = True Then
                MyW.EQJ(Elyi, MyN) = 0
                For j1 = Elyi + 1 To MyW.Nd()
                    If j1 <= MyW.Nd() Then
                        MyW.EQI(j1, MyN) = 0
                        MyW.EQJ(j1, MyN) = 0
                    End If
                Next j1
            End If

            Try
                ' The top of the trapezoid is the higher of the ground and water elevations on the
                ' seismic side.
                ST.EQ_Ztop = Math.Round(Math.Max(YTop, YW), 3) 'Define the top of trapezoid seismic wall pressures
                ST.EQ_Zbot = Math.Round(MyW.RES.EL(Elyi), 3) 'Define the bottom of trapezoid seismic wall pressures
                ' TTEQ is the average when averaging ran. Otherwise it is the value last chosen in
                ' the node loop, which is the bottom node's pressure, or 0 if that node lies above
                ' ground.
                ST.EQ_Utop = Math.Round(TTEQ, 3) 'Define the top dynamic pressure value
                ' Ubot is read back from EQI, so it carries the side's sign, whereas Utop is taken
                ' from the unsigned TTEQ. Any failure in this block leaves the earlier ST.EQ_*
                ' values as they were.
                ST.EQ_Ubot = Math.Round(MyW.EQI(Elyi, MyN), 3) 'Define the bottom dynamic pressure value
            Catch ex As Exception

            End Try

            ' The XML report repeats the stored summary values, so it shows exactly what was
            ' written to ST.
            If OptRecordXML = True Then
                MyXML.Add_SimpleEqual("EQ", "top", Math.Round(ST.EQ_Utop, 3), MyI.UnitS & " (seismic pressure at Ztop)")
                MyXML.Add_SimpleEqual("Z", "top", Math.Round(ST.EQ_Ztop, 3), MyI.UnitL & " (top elevation for seismic pressures)")

                MyXML.Add_SimpleEqual("EQ", "bot", Math.Round(ST.EQ_Ubot, 3), MyI.UnitS & " (seismic pressure at Zbot)")
                MyXML.Add_SimpleEqual("Z", "bot", Math.Round(ST.EQ_Zbot, 3), MyI.UnitL & " (bottom elevation for seismic pressures)")
            End If

        End Sub

    End Class

End Module
