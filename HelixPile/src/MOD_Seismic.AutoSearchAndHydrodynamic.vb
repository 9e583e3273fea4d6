Option Explicit On
Imports System.Windows.Forms.DataVisualization.Charting
Imports DeepEx
Imports TriangleNet.Meshing.Iterators
Imports DeepEx.DeepExSoilsCloudModule
Imports <xmlns:NS="ModInputFile.xsd">


Partial Module MOD_Seismic

    Partial Public Class SeismicWallResultCalculator
        'last updated in April 2021
        Public Shared Function CALC_EQ_FX_FromAutoSearch(ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef MyI As ProjectInformation, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result) As Boolean
            Dim done As Boolean = False
            ' Without autosearch surfaces nothing is distributed and the caller gets False.
            If ST.ActiveCFS.MyCFS Is Nothing Then
                Return done
            End If
            With MyXML
                .Add_SimpleText("Seismic forces to be determined from autosearch surfaces and applied as a trapezoid.")
            End With

            'step 1: find the elevation for the line force
            Dim iLineF As Integer
            Dim FLINE As Double
            Dim iWallBot As Integer
            If ST.EQ_Hexc = True Then
                Dim Elev As Double = ST.ReturnSideElev(-DR_SIDE)

                For i = 0 To ST.ActiveCFS.MyCFS.GetUpperBound(0)
                    ' Takes the first surface in array order whose base is at or below the
                    ' opposite side elevation. If none qualifies, iLineF stays 0 and the
                    ' proportional branch below is used.
                    If ST.ActiveCFS.MyCFS(i).PTbase.Y <= Elev Then iLineF = i : Exit For
                Next
                If iLineF = 0 Then
                    'we are between the side and the first UA surface
                    Dim SideEXC As Double = ST.ReturnSideElev(DR_SIDE)
                    ' Scales the first surface force linearly from zero at the retained side
                    ' surface. For example, SideEXC 10, Elev 6, base 2 and FX_EQ 80 give 80*4/8 =
                    ' 40.
                    FLINE = ST.ActiveCFS.MyCFS(iLineF).FX_EQ * (SideEXC - Elev) / (SideEXC - ST.ActiveCFS.MyCFS(iLineF).PTbase.Y)
                Else
                    ' Uses the surface found and the one before it, whose bases bracket Elev.
                    FLINE = Find_VALinBetweenX(Elev, ST.ActiveCFS.MyCFS(iLineF).PTbase.Y, ST.ActiveCFS.MyCFS(iLineF).FX_EQ, ST.ActiveCFS.MyCFS(iLineF - 1).PTbase.Y, ST.ActiveCFS.MyCFS(iLineF - 1).FX_EQ)
                End If
            Else
                'the excavation boundary is above the top of the walls. Take the maximum seismic force from the uniform soil behind the wall...        
                'this should be the top of the CFS just after the first wall
                For i = 0 To ST.ActiveCFS.MyCFS.GetUpperBound(0)
                    ' FLINE starts at zero, so it stays zero if no surface force is positive.
                    FLINE = Math.Max(FLINE, ST.ActiveCFS.MyCFS(i).FX_EQ)
                Next

            End If

            'step 2: identify the wall bottom
            iWallBot = Find_iAtEL(MyW, ST.WallBottomActive)
            Dim EchoText As String = "Seismic pressures are applied to the wall bottom at EL= " & Math.Round(MyW.RES.EL(iWallBot), 3) & MyI.UnitL
            'Identify the Excavation Line
            Dim iCorrespondingToLeftSurface As Integer
            If DR_SIDE <= 0 Then iCorrespondingToLeftSurface = Find_iAtEL(MyW, ST.SurfaceR(0).Y) 'Point to the excavation elevation on the right retained side 
            If DR_SIDE > 0 Then
                Dim tempUB As Integer = ST.SurfaceL.GetUpperBound(0)
                iCorrespondingToLeftSurface = Find_iAtEL(MyW, ST.SurfaceL(tempUB).Y) 'Point to the excavation elevation on the left retained side
            End If
            If ST.EQ_Hexc = True Then
                ' Moves the load bottom up to the excavation level on the other side. A negative
                ' index means that level was not found on the wall, and the function returns False
                ' without passing any load.
                iWallBot = iCorrespondingToLeftSurface
                If iWallBot >= 0 Then
                    EchoText = "Seismic pressures are applied to the excavation at EL= " & Math.Round(MyW.RES.EL(iWallBot), 3) & MyI.UnitL
                Else
                    'we are in trouble: the wall did not bury in rock
                    GoTo ExitPoint
                End If
            End If

            'step 3 identify the distribution of the surcharge for the active side of the wall: this distribution may be uniform second degree trapezoid or triangular, no loads on the passive side

            'step 3A: identify the upper and lower limits of the active side pressure distribution
            Dim iActiveUpperLimit As Integer = MyW.RES.iSUR(MyN) 'finding active side upper limit to consider seismic
            Dim myCFSts As Double = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
            Dim CFSleft As Double = ST.SurfaceR(0).Y
            ' This runs after step 2, so in either case below iWallBot is reset to the active wall
            ' bottom and the excavation-level bottom from EQ_Hexc is dropped. DR_SIDE values other
            ' than -1 and 1 keep the defaults.
            Select Case DR_SIDE
                Case -1
                    If CFSleft > myCFSts Then
                        iActiveUpperLimit = Find_iAtEL(MyW, myCFSts) 'There is Subsurface on the other side of the wall, take the top of the CFS since it is higher or at the very least equal to the surface level on the other side of the wall
                        iWallBot = Find_iAtEL(MyW, ST.WallBottomActive)
                    Else
                        'leave the surface level in ST.GS
                    End If
                Case 1
                    If CFSleft < myCFSts Then
                        iActiveUpperLimit = Find_iAtEL(MyW, CFSleft) 'There is Subsurface on the other side of the wall, take the top of the CFS since it is higher or at the very least equal to the surface level on the other side of the wall
                        iWallBot = Find_iAtEL(MyW, ST.WallBottomActive)
                    Else
                        'leave the surface level in ST.GS
                    End If
            End Select

            EchoText = "Ground surface at EL= " & Math.Round(MyW.RES.EL(iActiveUpperLimit), 3) & MyI.UnitL

            If ST.EQ_MO_TO_ROCK = True Then
                'Search for soil type 5 (Bedrock) Along the wall
                Dim FoundSoil5 As Integer = -1
                Select Case DR_SIDE
                    Case -1
                        For i = iActiveUpperLimit To iWallBot
                            If MyW.SPLJ(i).SoilType(MyN) = 5 Then FoundSoil5 = i : Exit For
                        Next
                    Case 1
                        For i = iActiveUpperLimit To iWallBot
                            If MyW.SPRJ(i).SoilType(MyN) = 5 Then FoundSoil5 = i : Exit For
                        Next
                End Select
                ' Rock exactly at the upper limit is not used, since it would give zero height;
                ' the bottom found earlier then stays.
                If FoundSoil5 > iActiveUpperLimit Then
                    iWallBot = FoundSoil5
                    tempECHO = tempECHO & MySpaceS & "* Seismic pressures with MO calculated to top of rock El. " & Math.Round(MyW.RES.EL(FoundSoil5), 3) & vbCrLf
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleText("* Seismic pressures with MO calculated to top of rock El. " & Math.Round(MyW.RES.EL(FoundSoil5), 3))
                    End If
                End If

            End If ' Seismic stress is applied till top of rock

            'step 4: distribute the lateral loading for each distinct soil layer.
            Dim RightBoundaryP As Integer = MyW.RES.EL.GetUpperBound(0)
            ' Sized to all result points and zero at the start. EQ_DistributeTrapezoid fills them
            ' and EQ_PassToWall applies them.
            Dim FxW(RightBoundaryP) As Double, FxN(RightBoundaryP) As Double
            ' Height of the trapezoid. For example, a top at EL 10 and a bottom at EL -5 give 15.
            Dim UserHi As Double = MyW.RES.EL(iActiveUpperLimit) - MyW.RES.EL(iWallBot)

            EQ_DistributeTrapezoid(ST, MyW, iActiveUpperLimit, UserHi, FLINE, iWallBot, iCorrespondingToLeftSurface, tempECHO, MySpaceS, FxW, FxN, MyI, OptRecordXML, MyXML)
            EQ_PassToWall(MyW, MyN, DR_SIDE, FxW, FxN, ST, iWallBot)
            done = True
ExitPoint:
            Return done

        End Function



        Public Shared Sub CALC_EQ_Hydrodynamic(ByRef MyN As Integer, ByRef kFlag As Integer, ByRef DR_SIDE As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef GWT As GroundWater, ByRef MyI As ProjectInformation, MyB As Boring, ByRef tempUserCode As General_SoilCode, ByRef EQIw() As Double, ByRef EQJw() As Double, ByRef ModelFromWaterPressureB As Boolean, ByRef tempECHO As String, ByRef MySoils As List(Of Soil), ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef P3 As Project3D_Deep)
            'last updated in April 2021

            If UseCustomLineMode = True Then
                'generates equivalent boring
                If DR_SIDE <= 0 Then
                    ' The equivalent boring is generated at the wall face on the side picked by
                    ' DR_SIDE.
                    DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyW.RES.X, DS, MyB, MySoils, P3)
                Else
                    DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyW.X + MyW.RES.W, DS, MyB, MySoils, P3)
                End If
            End If


            ' 0.05/100 gives 0.0005 length units per second, rescaled by the ratio of the L
            ' factors of entry 1 and the project's unit system.
            Dim Kxmin As Double = 0.05 / 100 'KxMin is needed because if Kx= 0, the software breaks down
            Kxmin = Kxmin * UnitConvert(1).L / UnitConvert(MyI.UnitSystem - 1).L
            With MyXML
                ' Written only on the kFlag -1 call, so the limit appears once in the report.
                If OptRecordXML = True And kFlag = -1 Then .Add_SimpleEqual("K", "x.limit", Math.Round(Kxmin, 9), MyI.UnitL & " per sec. permeability limit per EC8 for impervious behavior")
            End With
            Dim EQI_Start As Integer = MyW.Nd
            If ST.EQ_Hexc = True Then EQI_Start = MyW.RES.iExc(MyN)
            Dim RightBoundaryP As Integer = MyW.Nd
            If ST.EQ_Hexc = True Then
                ' With this option EQI_Start is the excavation index, so the loops cover points
                ' 0 to that index. A negative value exits before the arrays are resized, leaving the
                ' caller's arrays as they were.
                If EQI_Start < 0 Then GoTo NextNPoint
            End If
            ' ReDim without Preserve clears both arrays to zero, so the ignore option below
            ' returns no hydrodynamic load.
            ReDim EQIw(EQI_Start)
            ReDim EQJw(EQI_Start)

            If ST.EQ_IgnoreFreeWaterHydrodynamic = True Then
                If OptRecordXML = True Then
                    MyXML.Add_SimpleText("Hydrodynamic water pressures (Westergaard) ignored by user option.")
                End If
                GoTo NextNPoint
            End If

            'direction of seismic acceleration matters to decide the wetted depth in the seismic calculation.
            Dim SurfaceElevAtWallLeft As Double, SurfaceElevAtWallRight As Double, WettedDepth As Double
            Dim MY_UW_WT As Double
            Dim tempUB As Integer
            If DR_SIDE <= 0 Then
                WettedDepth = Y_SurfaceNoWalls(MyW.X + MyW.RES.W, ST)
                SurfaceElevAtWallRight = WettedDepth
                RightBoundaryP = MyW.Nd
            Else
                'The level of ST.GS and the level of the wall bottom is the same for all the walls in that stage condition no need to cycle on the walls to find it
                RightBoundaryP = CInt(MyW.ReturnBottom)
                SurfaceElevAtWallLeft = Y_SurfaceNoWalls(MyW.X, ST)
            End If

            If DR_SIDE <= 0 Then
                SurfaceElevAtWallLeft = Y_SurfaceNoWalls(MyW.X, ST)
                MY_UW_WT = ST.Water.Z
                WettedDepth = SurfaceElevAtWallLeft
            Else
                SurfaceElevAtWallRight = Y_SurfaceNoWalls(MyW.X + MyW.RES.W, ST)
                tempUB = MyW.Find_iAtEL(SurfaceElevAtWallRight)
                MY_UW_WT = ST.Water.Zexc
                WettedDepth = SurfaceElevAtWallRight
            End If
            ' Keeps tempUB a usable index when the surface elevation is not found on the wall.
            tempUB = Math.Max(tempUB, 0)

            Dim WL_El As Double, WR_EL As Double
            ST.GetLeftRightWaterElev(WL_El, WR_EL, MyW)

            ' Water height above the lowest point used. For example, water at 5.0 and
            ' EL(EQI_Start) at -7.0 give 12.0; water below that point gives 0.
            Dim HWL As Double = Math.Max(WL_El - MyW.RES.EL(EQI_Start), 0.0)
            Dim HWR As Double = Math.Max(WR_EL - MyW.RES.EL(EQI_Start), 0.0)

            Dim NumberOfDamfeedDepths As Double = 1
            Dim GammaW As Double = GWT.g * MyI.ConvG
            ' The sign of the acceleration is dropped here and restored by the DR_SIDE reversal at
            ' the end.
            Dim kh As Double = Math.Abs(ST.EQ_ax) * NumberOfDamfeedDepths 'Note this is differenct than the OCE method where kh = g*k*h
            Dim LastMaterialIndex = -1
            Dim OPTVerify As Boolean
            Dim PressWESTERGAARD As Double
            '***************************Find the value along the wall on the Active Side ****************************
            For i = 0 To EQI_Start
                If MyW.RES.EL(i) < WL_El Then
                    OPTVerify = False
                    If ST.WaterIsPluggedLeft Then
                        'Even if the soil is impervious Westergaard model is perfectly applicable as short as it is a "Plugged Model". For instance the water inside a clay soil is perfectly applicable with the Westergaard Model since there is no free water at all inside the soil pores
                        If MyW.RES.EL(i) >= SurfaceElevAtWallLeft Then GoTo SkipIt 'if the plug is saturated, no point in compiling dynamic water pressure
                    End If
                    PressWESTERGAARD = DynamicWaterPressure(GammaW, kh, HWL, WL_El, MyW.RES.EL(i), ModelFromWaterPressureB, MyW.WpresL(i, MyN))
                    If OptRecordXML = True Then
                        If LastMaterialIndex <> MyW.SpLI(i).SoilIndex(MyN) Or i = EQI_Start Or i = RightBoundaryP Then
                            MyXML.Add_SimpleText("Sample hydrodynamic pressure calculation on left side at El. " & Math.Round(MyW.RES.EL(i), 3))
                            ' Repeats the call with the XML writer so the worked steps are
                            ' recorded, and its result replaces the one above. A sample is written
                            ' when the soil index changes, at EQI_Start or at RightBoundaryP; the
                            ' -1 start value forces one at the first wet point.
                            PressWESTERGAARD = DynamicWaterPressure(GammaW, kh, HWL, WL_El, MyW.RES.EL(i), ModelFromWaterPressureB, MyW.WpresL(i, MyN), MyXML, MyI)
                            LastMaterialIndex = MyW.SpLI(i).SoilIndex(MyN)
                            OPTVerify = True
                        End If
                    End If
                Else
                    'we are above the water table
                    PressWESTERGAARD = 0.0
                    GoTo SkipIt
                End If

                ' select case changed to use a varying Kx at each elevation for free water reduction
                'Updated for EC8
                If MyW.RES.EL(i) >= SurfaceElevAtWallLeft And ST.WallTopActive > SurfaceElevAtWallLeft Then
                    'No reduction is permitted if in the subsurface and the top of the wall is below the water table
                Else
                    ' kFlag -1 zeroes the pressure only at or below the ground where the soil Kx
                    ' is under the limit. kFlag 0 zeroes it everywhere in this branch. Any other
                    ' value keeps the full pressure.
                    Select Case kFlag
                        Case -1 'ACTIVE SIDE
                            If MyW.RES.EL(i) <= SurfaceElevAtWallLeft Then
                                Dim tempKX As Double = SoilAt_XYZ(MyN, MyW.RES.X, MyW.RES.EL(i), ST, MyB, P3.Soils, tempUserCode, False, DS, False, False, False, P3).Kx
                                'BE CAREFUL HERE TO CONFIRM THE ELEVATION where the soil parameter should be investigated ?????
                                If tempKX < Kxmin Then
                                    PressWESTERGAARD = 0.0
                                    If OptRecordXML = True Then
                                        ' OPTVerify is true only right after a sample heading, so
                                        ' the Kx and zero-pressure lines are written once, under
                                        ' that heading.
                                        If OPTVerify = True Then
                                            MyXML.Add_SimpleEqual("K", "x", Math.Round(tempKX, 8), MyI.UnitL & " per sec")
                                            MyXML.Add_SimpleEqual("q", "hydrodynamic", "0", MyI.UnitS & " (soil treated as impervious)")
                                            OPTVerify = False
                                        End If
                                    End If
                                End If
                            End If
                        Case 0 'NO LOAD FROM FREE WATER
                            PressWESTERGAARD = 0.0
                            If OptRecordXML = True Then
                                If OPTVerify = True Then
                                    MyXML.Add_SimpleEqual("q", "hydrodynamic", "0", MyI.UnitS & " (soil treated as impervious)")
                                    OPTVerify = False
                                End If
                            End If
                        Case Else
                    End Select
                    OPTVerify = False
                End If
SkipIt:

                ' The left loop assigns and the right loop below adds, so this loop must run
                ' first. Each entry ends as the sum of the left and right Westergaard pressures.
                EQIw(i) = PressWESTERGAARD
                EQJw(i) = PressWESTERGAARD
            Next
            'now to end the free water model of free solid interaction in which the solids in the Active side should ignore dynamic water pressures, we will add on each point where the ground level >0  a value of zero...
            'This will only effect forst point on wall only where the water pressure is changed to zero. since further points are ignored due to the buoyancy pressure.
            Try
                ' Only the point at tempUB is cleared, and only when the surface is above the
                ' water level chosen for this side. For DR_SIDE <= 0, tempUB is still 0.
                If WettedDepth > MY_UW_WT Then EQIw(tempUB) = 0.0 'the wall is usually modeled with one point above its water level
            Catch ex As Exception
            End Try

            '***************************Find the value along the wall on the Passive Side ****************************
            LastMaterialIndex = -1
            '*********************************** ASSIGN WATER PRESSURES *****************************************
            For i = 0 To EQI_Start
                If MyW.RES.EL(i) < WR_EL Then
                    OPTVerify = False
                    If ST.WaterIsPluggedRight Then
                        If MyW.RES.EL(i) >= SurfaceElevAtWallRight Then GoTo SkipIt2 'if the plug is saturated, no point in compiling dynamic water pressure
                    End If
                    PressWESTERGAARD = DynamicWaterPressure(GammaW, kh, HWR, WR_EL, MyW.RES.EL(i), ModelFromWaterPressureB, MyW.WpresR(i, MyN))
                    If OptRecordXML = True Then
                        If LastMaterialIndex <> MyW.SpRI(i).SoilIndex(MyN) Or i = EQI_Start Or i = RightBoundaryP Then
                            MyXML.Add_SimpleText("Sample hydrodynamic pressure calculation on right side at El. " & Math.Round(MyW.RES.EL(i), 3))
                            PressWESTERGAARD = DynamicWaterPressure(GammaW, kh, HWR, WR_EL, MyW.RES.EL(i), ModelFromWaterPressureB, MyW.WpresR(i, MyN), MyXML, MyI)
                            LastMaterialIndex = MyW.SpRI(i).SoilIndex(MyN)
                            OPTVerify = True
                        End If
                    End If
                Else
                    'we are above the water table
                    PressWESTERGAARD = 0.0
                    GoTo SkipIt2
                End If

                ' select case changed to use a varying Kx at each elevation for free water reduction
                'Updated for EC8
                If MyW.RES.EL(i) >= SurfaceElevAtWallRight And ST.WallTopActive > SurfaceElevAtWallRight Then
                    'No reduction is permitted if in the subsurface and the top of the wall is below the water table
                Else
                    Select Case kFlag
                        Case -1 'ACTIVE SIDE
                            If MyW.RES.EL(i) <= SurfaceElevAtWallRight Then
                                'BE CAREFUL HERE TO CONFIRM THE ELEVATION where the soil parameter should be investigated ?????
                                Dim tempKX As Double = SoilAt_XYZ(MyN, MyW.X + MyW.RES.W, MyW.RES.EL(i), ST, MyB, P3.Soils, tempUserCode, False, DS, False, False, False, P3).Kx
                                If tempKX < Kxmin Then
                                    PressWESTERGAARD = 0.0
                                    If OptRecordXML = True Then
                                        If OPTVerify = True Then
                                            MyXML.Add_SimpleEqual("K", "x", Math.Round(tempKX, 8), MyI.UnitL & " per sec")
                                            MyXML.Add_SimpleEqual("q", "hydrodynamic", "0", MyI.UnitS & " (soil treated as impervious)")
                                            OPTVerify = False
                                        End If
                                    End If
                                End If
                            End If
                        Case 0 'NO LOAD FROM FREE WATER
                            PressWESTERGAARD = 0.0
                            If OptRecordXML = True Then
                                If OPTVerify = True Then
                                    MyXML.Add_SimpleEqual("q", "hydrodynamic", "0", MyI.UnitS & " (soil treated as impervious)")
                                    OPTVerify = False
                                End If
                            End If
                        Case Else
                    End Select
                    OPTVerify = False
                End If
SkipIt2:
                EQIw(i) += PressWESTERGAARD
                EQJw(i) += PressWESTERGAARD
            Next

            'Need to reverse the water pressure if DR_SIDE>0 (the wall is on the other side)
            If DR_SIDE >= 1 Then
                Try
                    For i = 0 To EQI_Start
                        EQIw(i) *= -1.0
                        EQJw(i) *= -1.0
                    Next
                Catch ex As Exception
                End Try
            End If

NextNPoint:
        End Sub





    End Class

End Module
