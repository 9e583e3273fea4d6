' Computes factored loads that strip surcharges and footings put on a wall in a given stage.
' LoadFactor_StripSurchargeVerticalDirection picks a strip surcharge load factor. A load
' combination's explicit choice wins; otherwise the sign of the vertical load, compared with the
' unfavorable direction, decides, and an optional standard factor then divides the result. For
' footings, the list routines pass each footing to Calculate_FootingStressesOnWallBase, which
' keeps pile-free footings near the first stage's wall and hands them to
' Calculate_FootingStressesOnWallNoPiles. That routine moves the footing into the wall frame, gets
' a load factor and dispatches to the distribution approach chosen on the design section.
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_LoadCombinations
Imports System.Math

Partial Module MOD_DeepCalculator

    Partial Public Class DeepCalculatorSimple

        ''' <summary>
        ''' Returns the load factor for strip surcharge MyIndex in stage MyN1. Echo text is built in
        ''' a local string and appended to EchoString once, at the end, and XML notes are written
        ''' only when OptRecordXML is set.
        ''' </summary>
        Public Shared Function LoadFactor_StripSurchargeVerticalDirection(ByRef MyN1 As Integer, ByRef MyL As Surcharge, ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef MyST As Stage, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef UnfavorableDown As Boolean, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result) As Double

            Dim MyStringEcho As String
            Dim MyLoadFactor As Double = 1
            Dim indexLF As Integer = -1
            Dim StdF1 As Double = 1.0#
            Dim UnF1 As Double = 1.0#

            Dim Numlfactors As Integer
            Dim MyloadName As String
            Dim upB As Double
            ' Clamps the stage to the last column of MyL.Q, so later stages reuse the last defined
            ' values; for example, MyN1 = 5 with Q.Count = 3 reads column 2.
            Dim MyIndex1 As Integer = Min(MyN1, MyL.Q.Count - 1)
            MyloadName = MOD_LoadTypes.LoadType.LoadType_Describe(MyL.Type)
            ' Echo lines are collected only while OptionIgnoreParatieCommentsB is False; the same
            ' test guards every echo line below.
            If OptionIgnoreParatieCommentsB = False Then
                MyStringEcho = MyStringEcho & MySpaceS & "* Stage: " & MyN1 & ", examine surcharge load " & MyIndex & " 1st point at Elev. " & Math.Round(MyL.z(0, MyIndex1), 3) & ", x= " & Math.Round(MyL.x(0), 3) & ", qx = " & Math.Round(MyL.Qx(0, MyIndex1), 3) & ", qz= " & Math.Round(MyL.Qz(0, MyIndex1), 3) & vbCrLf
                MyStringEcho = MyStringEcho & MySpaceS & "*                                   2nd point at Elev. " & Math.Round(MyL.z(1, MyIndex1), 3) & ", x= " & Math.Round(MyL.x(1), 3) & ", qx = " & Math.Round(MyL.Qx(1, MyIndex1), 3) & ", qz= " & Math.Round(MyL.Qz(1, MyIndex1), 3) & vbCrLf
            End If

            If OptRecordXML = True Then MyXML.Add_SimpleText("Strip surcharge " & MyL.Name & " is a " & MyloadName)
            ' With a soil code or multiple codes in use, the unfavorable (UnF1) and favorable
            ' (StdF1) factors come from soil case SoilCase1 for this load type. Otherwise UnF1 is
            ' set to 1 and StdF1 keeps its initial 1, so both factors are 1.
            If MyST.SoilCode_Use Then
                SetSoilCaseLoadFactors(MyL.Type, tempUserCode.S(SoilCase1), UnF1, StdF1, False, False)
            ElseIf MyST.UseMultipleCodes Then
                SetSoilCaseLoadFactors(MyL.Type, tempUserCode.S(SoilCase1), UnF1, StdF1, False, False)
            Else
                UnF1 = 1.0#
            End If
            ' UnF1 is the default result if no later branch changes it.
            MyLoadFactor = UnF1
            ' The load combination override applies only when combinations are enabled and the
            ' index is non-negative.
            If DS.UseLoadCombination And DS.LoadCombinationIndex >= 0 Then
                Try
                    Numlfactors = LoadCombinations.GetUpperBound(0)
                    indexLF = DS.LoadCombinationIndex
                    ' An index past the last combination skips the lookup and goes straight to
                    ' automatic selection at ExL0.
                    If indexLF > Numlfactors Then
                        If OptionIgnoreParatieCommentsB = False Then
                            MyStringEcho = MyStringEcho & MySpaceS & "* Load combination " & DS.LoadCombinationIndex & " does not exist, combinations available are " & Numlfactors & vbCrLf
                            MyStringEcho = MyStringEcho & MySpaceS & "* Normal load factors used, with automatic selection." & vbCrLf
                        End If
                        GoTo ExL0
                    End If

                    ' Behave -1 forces LF = 0, 0 forces the unfavorable factor and 1 forces the
                    ' favorable one, and each of these jumps to ExL1. Behave 2, or any other
                    ' value, falls through to the automatic procedure.
                    Select Case LoadCombinations(indexLF).SurchargeFactors(MyIndex).Behave
                        Case -1
                            MyLoadFactor = 0
                            If OptionIgnoreParatieCommentsB = False Then
                                MyStringEcho = MyStringEcho & MySpaceS & "*Load is ignored in load combination " & indexLF & ". LF= 0" & vbCrLf
                            End If
                            If OptRecordXML = True Then Call MyXML.Add_SimpleEqual("Load is ignored in load combination " & indexLF & ", LF", MyIndex, 0, " ")
                            GoTo ExL1
                        Case 0 'unfavorable
                            MyLoadFactor = UnF1
                            If OptionIgnoreParatieCommentsB = False Then
                                MyStringEcho = MyStringEcho & MySpaceS & "* Load is treated as unfavorable" & MyloadName & " in load combination " & indexLF & ". LF= " & MyLoadFactor & vbCrLf
                            End If
                            If OptRecordXML = True Then Call MyXML.Add_SimpleEqual("Load is treated as unfavorable in load combination " & indexLF & ", LF", MyIndex, Math.Round(MyLoadFactor, 3), " (" & MyloadName & ")")
                            GoTo ExL1
                        Case 1 'favorable
                            MyLoadFactor = StdF1
                            If OptionIgnoreParatieCommentsB = False Then
                                MyStringEcho = MyStringEcho & MySpaceS & "* Load is treated as favorable " & MyloadName & " in load combination " & indexLF & ". LF= " & MyLoadFactor & vbCrLf
                            End If
                            If OptRecordXML = True Then Call MyXML.Add_SimpleEqual("Load is treated as favorable in load combination " & indexLF & ", LF", MyIndex, Math.Round(MyLoadFactor, 3), " (" & MyloadName & ")")
                            GoTo ExL1
                        Case 2 ' automatic mode, do nothing--> keep on evaluating
                            If OptionIgnoreParatieCommentsB = False Then
                                MyStringEcho = MyStringEcho & MySpaceS & "* Load is treated automatically in load combination " & indexLF & "." & vbCrLf
                            End If
                    End Select
                Catch ex As Exception
                    ' Any exception during the lookup, such as a surcharge index past the
                    ' combination's factor list, is reported as a missing combination and falls
                    ' through to automatic selection.
                    If OptionIgnoreParatieCommentsB = False Then
                        MyStringEcho = MyStringEcho & MySpaceS & "* Load combination " & DS.LoadCombinationIndex & " does not exist." & vbCrLf
                        MyStringEcho = MyStringEcho & MySpaceS & "* Normal load factors used, with automatic selection." & vbCrLf
                    End If
                End Try
            End If
ExL0:
            ' The sum of the vertical intensities at the two end points sets the load direction;
            ' for example, qz = 5 and -2 gives sumQz = 3, which counts as downward.
            Dim sumQz As Double = MyL.Qz(0, MyIndex1) + MyL.Qz(1, MyIndex1)
            ' When downward is unfavorable, sumQz >= 0 takes UnF1, so a zero-sum load is treated
            ' as unfavorable.
            If UnfavorableDown Then
                If sumQz >= 0 Then 'vertical load is downwards>> unfavorable
                    MyLoadFactor = UnF1
                    If OptionIgnoreParatieCommentsB = False Then
                        MyStringEcho = MyStringEcho & MySpaceS & "* Auto Procedure: Unfavorable dir downwards, load is pushing down. Load is treated as unfavorable" & MyloadName & " LF=" & MyLoadFactor & vbCrLf
                    End If
                    If OptRecordXML = True Then Call MyXML.Add_SimpleEqual("Unfavorable dir downwards, load is pushing down, LF", MyIndex, Math.Round(MyLoadFactor, 3), " (treated as unfavorable " & MyloadName & ")")
                Else 'favorable
                    MyLoadFactor = StdF1
                    If OptionIgnoreParatieCommentsB = False Then
                        MyStringEcho = MyStringEcho & MySpaceS & "* Auto Procedure: Unfavorable dir downwards, load is pushing upwards. Load is treated as favorable" & MyloadName & " LF=" & MyLoadFactor & vbCrLf
                    End If
                    If OptRecordXML = True Then Call MyXML.Add_SimpleEqual("Unfavorable dir downwards, load is pushing upwards, LF", MyIndex, Math.Round(MyLoadFactor, 3), " (treated as favorable " & MyloadName & ")")
                End If
            Else
                ' When upward is unfavorable, only a strictly positive sum is favorable, so a zero
                ' sum again takes UnF1.
                If sumQz > 0 Then 'favorable
                    MyLoadFactor = StdF1
                    If OptionIgnoreParatieCommentsB = False Then
                        MyStringEcho = MyStringEcho & MySpaceS & "* Auto Procedure: Unfavorable dir upwards, load is pushing upwards. Load is treated as favorable" & MyloadName & " LF=" & MyLoadFactor & vbCrLf
                    End If
                    If OptRecordXML = True Then Call MyXML.Add_SimpleEqual("Unfavorable dir upwards, load is pushing upwards, LF", MyIndex, Math.Round(MyLoadFactor, 3), " (treated as favorable " & MyloadName & ")")
                Else
                    MyLoadFactor = UnF1
                    If OptionIgnoreParatieCommentsB = False Then
                        MyStringEcho = MyStringEcho & MySpaceS & "* Auto Procedure: Unfavorable dir upwards, load is pushing down. Load is treated as unfavorable" & MyloadName & " LF=" & MyLoadFactor & vbCrLf
                    End If
                    If OptRecordXML = True Then Call MyXML.Add_SimpleEqual("Unfavorable dir upwards, load is pushing down, LF", MyIndex, Math.Round(MyLoadFactor, 3), " (treated as unfavorable " & MyloadName & ")")
                End If
            End If

            ' Standardisation divides the chosen factor by StandardFactor; for example, 1.5 / 1.35
            ' gives 1.111. Only the automatic path reaches this step.
            If UseStandardFactorB Then
                upB = MyLoadFactor
                MyLoadFactor = upB / StandardFactor
                If OptionIgnoreParatieCommentsB = False Then
                    MyStringEcho = MyStringEcho & MySpaceS & "* Load factors standardized by LF= LFbase / LFstandard = " & Math.Round(upB, 3) & "/" & Math.Round(StandardFactor, 3) & "= " & Math.Round(MyLoadFactor, 3) & vbCrLf
                End If
                If OptRecordXML = True Then Call MyXML.Add_TwoParameterFractionExtended("LF", "standardized", "LF", MyIndex, "", "LF", "standard", "", Math.Round(MyLoadFactor, 3), " (due to design approach or load combination)", Math.Round(upB, 3), 1.0#, 1.0#, Math.Round(StandardFactor, 3))
            End If

' Explicit ignored, unfavorable and favorable choices jump here, so they skip standardisation,
' while their echo text is still added to EchoString.
ExL1:
            If OptionIgnoreParatieCommentsB = False Then
                MyStringEcho = MyStringEcho & MySpaceS & "***** END determination of load factors for strip surcharge load " & MyIndex & vbCrLf & vbCrLf
            End If
            ' Echo text is added only once, at the end.
            EchoString = EchoString & MyStringEcho
            ' Explicit combination results come back unstandardised, while automatic results are
            ' divided by StandardFactor when UseStandardFactorB is set.
            Return MyLoadFactor
        End Function

        ''' <summary>
        ''' Hands each footing in FT to Calculate_FootingStressesOnWallBase, passing its list
        ''' position as the footing index; an empty list does nothing.
        ''' </summary>
        Public Shared Sub Calculate_FootingStressesOnWall(ByRef FT As List(Of MOD_Footings.Footing), ByRef MyW As MOD_WallResults.WallResults, ByRef ST As Stage, ByRef MyN As Integer,
                                                          ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef Windex As Integer, ByRef MySoils As List(Of Soil), ByRef Winst As WallInstance, ByRef OptConsiderWallList As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, OptIncludeLateralFootingLoads As Boolean)

            Dim nca As Integer = FT.Count - 1
            If nca >= 0 Then
                For I = 0 To nca
                    If Winst.UseRT_Wall = False Then
                        Calculate_FootingStressesOnWallBase(FT(I), MyW, ST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, I, Windex, MySoils, Winst, OptConsiderWallList, MyScratch, P3, OptIncludeLateralFootingLoads)
                    Else
                        Calculate_FootingStressesOnWallBase(FT(I), MyW, ST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, I, Windex, MySoils, Winst, OptConsiderWallList, MyScratch, P3, OptIncludeLateralFootingLoads)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Runs the same per-footing loop as Calculate_FootingStressesOnWall, with the same
        ''' arguments passed to Calculate_FootingStressesOnWallBase.
        ''' </summary>
        Public Shared Sub Calculate_FootingStressesOnWallOnlyHorizontal(ByRef FT As List(Of MOD_Footings.Footing), ByRef MyW As MOD_WallResults.WallResults, ByRef ST As Stage, ByRef MyN As Integer,
                                                          ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef Windex As Integer, ByRef MySoils As List(Of Soil), ByRef Winst As WallInstance, ByRef OptConsiderWallList As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, OptIncludeLateralFootingLoads As Boolean)


            Dim nca As Integer = FT.Count - 1
            If nca >= 0 Then
                For I = 0 To nca
                    If Winst.UseRT_Wall = False Then
                        Calculate_FootingStressesOnWallBase(FT(I), MyW, ST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, I, Windex, MySoils, Winst, OptConsiderWallList, MyScratch, P3, OptIncludeLateralFootingLoads)
                    Else
                        Calculate_FootingStressesOnWallBase(FT(I), MyW, ST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, I, Windex, MySoils, Winst, OptConsiderWallList, MyScratch, P3, OptIncludeLateralFootingLoads)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Filters a single footing. Only footings with no piles that fall within the zone around
        ''' the first stage's wall point, taken at angle AngleFromY, reach
        ''' Calculate_FootingStressesOnWallNoPiles; all others add no load.
        ''' </summary>
        Public Shared Sub Calculate_FootingStressesOnWallBase(ByRef FT As MOD_Footings.Footing, ByRef MyW As MOD_WallResults.WallResults, ByRef ST As Stage, ByRef MyN As Integer, ByRef DS As DesignSection,
                                                              ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean,
                                                              ByRef StandardFactor As Double, ByRef MyFTindex As Integer, ByRef Windex As Integer, ByRef MySoils As List(Of Soil), ByRef MyWi As WallInstance, ByRef OptConsiderWallList As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, OptIncludeLateralFootingLoad As Boolean)

            ' The zone half-width is 15 when UnitSystem is 1 or less and 5 otherwise, and it is
            ' used in both directions of the zone test.
            Dim Tolx As Double = 15 'in meters
            If DS.ProjectInfo.UnitSystem > 1 Then Tolx = 5
            If FT.Piles.Count = 0 Then

                ' The zone is centred on the wall of Staging(0), not the current stage, so every
                ' stage tests against the same position.
                If FT.IsWithinZone(DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, DS.AngleFromY, Tolx, Tolx) Then 'footing is possibly in the pile zone 3/2020
                    Calculate_FootingStressesOnWallNoPiles(FT, MyW, ST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, MyFTindex,
                                                       Windex, MySoils, MyWi, OptConsiderWallList, MyScratch, P3, OptIncludeLateralFootingLoad)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Applies one pile-free footing's stresses to the wall results MyW for stage MyN, using
        ''' the load factor from LoadFactor_Footing and the distribution approach set on the design
        ''' section.
        ''' </summary>
        Public Shared Sub Calculate_FootingStressesOnWallNoPiles(ByRef FT As MOD_Footings.Footing, ByRef MyW As MOD_WallResults.WallResults, ByRef ST As Stage, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer,
                                      ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
                                                                ByRef MyFTindex As Integer, ByRef Windex As Integer, ByRef MySoils As List(Of Soil), ByRef MyWi As WallInstance, ByRef OptConsiderWallList As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, Optional ByVal IncludeLateralFootingLoads As Boolean = False)

            ' Clamps the stage to the last entry of IsActive, so stages past the footing's defined
            ' range reuse its last state; inactive footings contribute nothing.
            Dim i As Integer = Min(FT.IsActive.GetUpperBound(0), MyN)
            If FT.IsActive(i) Then
                Dim LF As Double
                Dim XP As Double = FT.x
                Dim YP As Double = FT.y
                Dim THrad As Double = RAD(DS.AngleFromY)
                ' Rotating by -AngleFromY about the first stage's wall point puts the footing into
                ' the wall frame. XP is then the coordinate used for the wall list, the load
                ' factor and the surface elevation.
                Call Rotate_Coordinates(XP, YP, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, -THrad)
                ' When walls are filtered by position, a footing whose XP does not map to wall
                ' Windex in this stage is skipped after a scratch note, before any load factor is
                ' computed.
                If OptConsiderWallList AndAlso DS.ListOfWallsAtX(XP, MyN).Contains(Windex) = False Then
                    If (MyScratch IsNot Nothing) Then Call MyScratch.WriteMSG("Footing " & FT.Name & " with equivalent xp= " & Math.Round(XP, 3) & " not considered in wall " & Windex)
                    Exit Sub
                End If

                LF = 1.0#

                ' LoadFactor_Footing also appends to EchoString through its ByRef argument, so the
                ' scratch line below writes the whole echo accumulated so far, not just this
                ' footing's part.
                LF = LoadFactor_Footing(MyN, FT, MyFTindex, DS, ST,
                                        tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, XP)

                If MyScratch IsNot Nothing Then Call MyScratch.WriteMSG("            " & EchoString)
                If (MyScratch IsNot Nothing) Then Call MyScratch.WriteMSG("            Load Factor: LF= " & LF)

                ' Approach codes 0 and 8 to 11 use the direct Sx routine. Codes 1, 2, 7 and 3 use
                ' two-way distribution, as a point load or over the full area depending on
                ' TreatAsPointLoad for this stage. Code 4 uses the SV × Ka routine, 5 the CIRIA
                ' method and 6 the NORVODEX routine. Any other code adds no vertical footing
                ' stress.
                Select Case DS.OptUseDistributionSurchargeApproachLEM
                    Case 0, 8, 9, 10, 11
                        Calculate_Footing_Sx_Wall(FT, MyN, ST, MyW, False, DS, LF, MyWi, MyScratch, P3)
                    Case 1, 2, 7 '1:old 1981  2:new 2021 7: 2023
                        If FT.TreatAsPointLoad(i) Then
                            Calculate_Footing_Sx_Wall_TwoWayDistribution(FT, MyN, ST, DS, LF, MyW, 0.0R, MyWi, P3)
                        Else
                            Calculate_Footing_Sx_Wall_TwoWayDistributionFULLAREA(FT, MyN, ST, DS, LF, MyW, False, MyWi, P3)
                        End If
                    ' Code 3 uses the same two routines as codes 1, 2 and 7 but passes -1 instead
                    ' of 0 to the point-load routine and True instead of False to the full-area
                    ' one.
                    Case 3 'half
                        If FT.TreatAsPointLoad(i) Then
                            Calculate_Footing_Sx_Wall_TwoWayDistribution(FT, MyN, ST, DS, LF, MyW, -1.0R, MyWi, P3)
                        Else
                            Calculate_Footing_Sx_Wall_TwoWayDistributionFULLAREA(FT, MyN, ST, DS, LF, MyW, True, MyWi, P3)
                        End If
                    Case 4 'full 2021 (both method)
                        Calculate_Footing_Sx_Wall_FromSVxKa(FT, MyN, ST, DS, LF, MyW, True, MyWi, P3)
                    Case 5 'CIRIA 135
                        Call FT.CIRIA_METHOD(MyW, MyN, ST, DS, Windex, MySoils, LF, tempUserCode, MyWi, P3)
                    Case 6 'NORVODEX method
                        ' The NORVODEX routine receives a band in y centred on the wall result
                        ' point. Its width is the largest of the wall spacing, the spacing of the
                        ' supports on this wall and the footing's larger plan size.
                        Dim P1Y As Double = MyW.RES.y
                        Dim P2Y As Double = MyW.RES.y
                        Dim ListToSup As New List(Of Integer)
                        ListToSup = DS.ListOfSupportsAtWall(Windex, MyN, True, False)
                        Dim MyS As Double = MyW.S
                        If ListToSup.Count >= 0 Then
                            For J As Integer = 0 To ListToSup.Count - 1
                                ' Example: wall S = 2, one support with S = 3 and a footing of 1.5
                                ' by 2.5 give MyS = 3, so the band runs from y - 1.5 to y + 1.5.
                                MyS = Math.Max(MyS, DS.Supports(ListToSup.Item(J)).S)
                            Next
                        End If

                        ' The routine works on a copy, so rotating the coordinates and THETA into
                        ' the wall frame leaves the caller's footing unchanged.
                        Dim FTcl As New MOD_Footings.Footing(False)
                        FT.Copy(FTcl, True, False)
                        ' With AngleFromY = 0 the copy keeps its original x, y and THETA.
                        If DS.AngleFromY <> 0 Then
                            Dim NP1 As MitaRen.Vertex = FTcl.GetTransformedCoordinates(MyW.RES.x, MyW.RES.y, DS.AngleFromY)
                            FTcl.x = NP1.x
                            FTcl.y = NP1.y
                            FTcl.THETA += -DS.AngleFromY
                        End If
                        MyS = Math.Max(MyS, Math.Max(FT.By, FT.Bx))
                        P1Y += -MyS / 2
                        P2Y += +MyS / 2

                        Call NORVODEX_METHODS.CalculateFootingLoad(FTcl, MyN, DR_Side, ST, MyW, DS,
                                                                tempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, LF, P1Y, P2Y, MyWi, P3)

                End Select

                'adding also the footing lateral loads
                If IncludeLateralFootingLoads Then
                    ' Lateral loads are added only when requested and when this stage has a
                    ' nonzero Vx or Vy. They go in as a horizontal point load at the footing
                    ' elevation FT.z, using the same LF as the vertical part.
                    If FT.Vx(i) <> 0 Or FT.Vy(i) <> 0 Then
                        Dim THODRAD As Double = RAD(FT.THETA)
                        ' Lateral components are combined with the footing angle. THETA = 0 leaves
                        ' Vx and Vy as they are, and THETA = 90 gives vxF = -Vy and vyF = Vx.
                        Dim vxF As Double = FT.Vx(i) * Cos(THODRAD) - FT.Vy(i) * Sin(THODRAD)
                        Dim vyF As Double = FT.Vx(i) * Sin(THODRAD) + FT.Vy(i) * Cos(THODRAD)
                        ' The ground surface elevation at the wall-frame coordinate XP for this
                        ' stage is passed along with the point load.
                        Dim zsup As Double = Y_SurfaceGeneral(MyN, XP, DS, P3)
                        Call Calculate_HorPointLoad_Sx_Wall(vxF, vyF, zsup, XP, YP, FT.z, MyN, ST, MyW, False, DS, LF)
                    End If
                End If
            End If
        End Sub

    End Class
End Module
