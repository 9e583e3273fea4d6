' Computes load factors for point and vehicle loads in a slope stability check, and the vertical
' shear forces on the two end boundaries of a sliding surface. Each load-factor function takes an
' unfavorable and a favorable base factor, from the soil code case or 1.0. A selected load
' combination may fix the result; otherwise the load's x is compared with Xcheck and the side
' DR_Side. The factor may then be divided by a standard factor, and a report block is appended to
' EchoString. MomentForces_VerticalEndSoilForces calls Calc_Tvertical_EndSlice, which picks a
' pressure mode per end and calls Tvertical_EndSlice to integrate shear strength, then stores the
' results on the end slices and forms a resisting moment about SLP.X.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module MOD_SlopeStabl

    Partial Class SlidingSurface
        ''' <summary>
        ''' Returns the factor for point load MyIndex at stage MyN1. A combination Behave of -1, 0
        ''' or 1 fixes the factor and jumps to Save. Behave 2, any other value, a missing
        ''' combination or any exception in the Try falls through to the automatic side test, which
        ''' overwrites LoadFactor. Example: permanent load with F_LP 1.35, F_LPfavor 1.0, DR_Side
        ''' -1, X 2 and Xcheck 5 gives 1.35, the unfavorable factor.
        ''' </summary>
        Public Function LoadFactorSlope_PointLoad(ByRef MyN1 As Integer, ByRef MyL As PointLoad, ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef UseSoilCode As Boolean, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef Xcheck As Double) As Double
            ' Report lines are gathered here and appended to EchoString once at the end, so an
            ' exception raised outside the Try leaves EchoString as it was.
            Dim ReportText = ""
            Dim LFbase As Double = 1.0
            Dim MyBehave As Integer = -1
            Dim LFbaseFav As Double = 1.0
            Dim LoadFactor As Double = 1.0
            Dim Sib As Integer
            Dim N As Integer
            Dim XactionCheck As Double
            Dim LoadType As String

            Dim MyMaxLayersNum As Integer

            ' Stage index used for the Z and Pz lookups: MyN1, but never above the last index of
            ' IsActive; e.g. stage 7 with IsActive(0 To 4) reads index 4.
            MyMaxLayersNum = Min(MyN1, MyL.IsActive.GetUpperBound(0))

            'site load
            If MyL.IsPerm = True Then
                LoadType = " permanent load"
            Else
                LoadType = " variable load"
            End If
            ReportText = ReportText + ControlChars.NewLine
            ReportText = ReportText + "* Stage: " + CStr(MyN1) + ",Examine Point load " + CStr(MyIndex)
            ReportText = ReportText + " at Elev. " + CStr(Math.Round(MyL.Z(MyMaxLayersNum), 3)) + ", x = " + CStr(Math.Round(MyL.X, 3)) + ", y = " + CStr(Math.Round(MyL.Y, 3))
            ReportText = ReportText + ", Pz= " + CStr(Math.Round(MyL.Pz(MyMaxLayersNum), 3)) + ControlChars.NewLine

            'get load factors from soil code
            If UseSoilCode Then
                ' Permanent loads take the F_LP pair and variable loads the F_LV pair, both from
                ' soil code case SoilCase1.
                If MyL.IsPerm Then
                    LFbase = tempUserCode.S(SoilCase1).F_LP
                    LFbaseFav = tempUserCode.S(SoilCase1).F_LPfavor

                Else
                    LFbase = tempUserCode.S(SoilCase1).F_LV
                    LFbaseFav = tempUserCode.S(SoilCase1).F_LVfavor
                End If
            Else
                ' Without a soil code LFbaseFav also stays at its initial 1.0, so favorable and
                ' unfavorable choices both give 1.0.
                LFbase = 1.0
            End If
            LoadFactor = LFbase
            ' And evaluates both sides; a negative LoadCombinationIndex skips the combination
            ' entirely and goes straight to the automatic selection.
            If DS.UseLoadCombination And DS.LoadCombinationIndex >= 0 Then

                Try
                    ' If LoadCombinations is Nothing, or MyIndex is beyond that combination's
                    ' PointLoads, the exception is caught below and the automatic selection is
                    ' used.
                    N = LoadCombinations.GetUpperBound(0)

                    Sib = DS.LoadCombinationIndex
                    If Sib > N Then
                        ' N is the highest valid index, so with three combinations (N = 2) an
                        ' index of 3 or more lands here and the automatic selection runs.
                        ReportText = ReportText + "* Load combination " + CStr(DS.LoadCombinationIndex) + " does not exist, combinations available are " + CStr(N) + ControlChars.NewLine
                        ReportText = ReportText + "* Normal load factors used, with automatic selection." + ControlChars.NewLine
                        GoTo SkipAction
                    End If

                    ' Behave codes handled here: -1 ignore, 0 unfavorable, 1 favorable, 2
                    ' automatic.
                    MyBehave = LoadCombinations(Sib).PointLoads(MyIndex).Behave

                    Select Case MyBehave
                        Case -1
                            ' A zero factor removes the load from this combination; Save still
                            ' runs, and dividing zero by a non-zero standard keeps it zero.
                            LoadFactor = 0.0

                            ReportText = ReportText + "* "
                            ReportText = ReportText + "Point Load is ignored in load combination " + CStr(Sib) + ". LF= 0"
                            ReportText = ReportText + ControlChars.NewLine
                            GoTo Save
                        Case 0
                            LoadFactor = LFbase

                            ReportText = ReportText + "* "
                            ReportText = ReportText + "Point Load is treated as unfavorable" + LoadType + " in load combination " + CStr(Sib) + ". LF= " + CStr(LoadFactor)
                            ReportText = ReportText + ControlChars.NewLine
                            GoTo Save
                        Case 1
                            LoadFactor = LFbaseFav

                            ReportText = ReportText + "* "
                            ReportText = ReportText + "Point Load is treated as favorable " + LoadType + " in load combination " + CStr(Sib) + ". LF= " + CStr(LoadFactor)
                            ReportText = ReportText + ControlChars.NewLine
                            GoTo Save
                        Case 2
                            ' No GoTo here, so control leaves the Try and continues at SkipAction;
                            ' Behave values outside -1 to 2 take the same path.
                            ReportText = ReportText + "* Point Load is treated automatically in load combination " + CStr(Sib) + "." + ControlChars.NewLine
                    End Select
                Catch ex As Exception
                    ReportText = ReportText + "* Load combination " + CStr(DS.LoadCombinationIndex) + " does not exist." + ControlChars.NewLine
                    ReportText = ReportText + "* Normal load factors used, with automatic selection." + ControlChars.NewLine

                End Try
            End If
SkipAction:
            'action on left or right of the slope (if there is action example for negative cut, then LD will be on the right)
            XactionCheck = Xcheck 'at action
            ' With DR_Side <= 0 a load at or left of Xcheck gets LFbase and one to the right gets
            ' LFbaseFav; DR_Side > 0 swaps this. A load exactly at Xcheck counts as left. Example:
            ' DR_Side 1, X 8, Xcheck 5 gives LFbase.
            If DR_Side <= 0 Then 'at x before, LD

                If MyL.X <= XactionCheck Then
                    LoadFactor = LFbase
                    ReportText = ReportText + "* Auto Procedure: Excavation on the right, point load is on left side. Load is treated as unfavorable" + LoadType + " LF=" + CStr(LoadFactor) + ControlChars.NewLine
                Else
                    LoadFactor = LFbaseFav
                    ReportText = ReportText + "* Auto Procedure: Excavation on the right, point load is on right. Load is treated as favorable" + LoadType + " LF=" + CStr(LoadFactor) + ControlChars.NewLine
                End If
            Else
                If MyL.X <= XactionCheck Then
                    LoadFactor = LFbaseFav
                    ReportText = ReportText + "* Auto Procedure: Excavation on the left, point load is on left side. Load is treated as favorable" + LoadType + " LF=" + CStr(LoadFactor) + ControlChars.NewLine
                Else
                    LoadFactor = LFbase
                    ReportText = ReportText + "* Auto Procedure: Excavation on the left, point load is on right side. Load is treated as unfavorable" + LoadType + " LF=" + CStr(LoadFactor) + ControlChars.NewLine
                End If
            End If

Save:

            'correct the load factor with a mathematical standard
            'introduced on Abril 2020
            If UseStandardFactorB Then
                ' Ftemp keeps the unstandardized factor for the report line.
                Dim Ftemp As Double = LoadFactor

                ' Example: 1.35 / 1.35 = 1.0 and 1.0 / 1.35 ≈ 0.741. StandardFactor must be
                ' non-zero whenever UseStandardFactorB is set, or the factor becomes infinite or
                ' NaN.
                LoadFactor /= StandardFactor
                ReportText = ReportText + "* Load factors standardized by LF= LFbase / LFstandard = " + CStr(Math.Round(Ftemp, 3)) + "/" + CStr(Math.Round(StandardFactor, 3)) + "= " + CStr(Math.Round(LoadFactor, 3)) + ControlChars.NewLine
            End If


            ReportText = ReportText + "***** " + "END determination of load factors for line load " + CStr(MyIndex) + ControlChars.NewLine + ControlChars.NewLine

            'return value
            EchoString = EchoString + ReportText
            ' EchoString accumulates over successive calls; the returned factor is the only
            ' numeric result.
            Return LoadFactor

        End Function
        ''' <summary>
        ''' Same selection as LoadFactorSlope_PointLoad, except that a vehicle always uses the
        ''' variable-load pair, its behaviour comes from VehicleFactors(MyIndex), and its x is the
        ''' stage-indexed X(MyMaxLayersNum).
        ''' </summary>
        Public Function LoadFactorSlope_Vehicle(ByRef MyN1 As Integer, ByRef MyL As Vehicle, ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef UseSoilCode As Boolean, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef Xcheck As Double) As Double
            Dim ReportText = ""
            Dim LFbase As Double = 1.0
            Dim MyBehave As Integer = -1
            Dim LFbaseFav As Double = 1.0
            Dim LoadFactor As Double = 1.0
            Dim Sib As Integer
            Dim N As Integer
            Dim XactionCheck As Double
            Dim LoadType As String

            Dim MyMaxLayersNum As Integer

            'vehicle load
            MyMaxLayersNum = Min(MyN1, MyL.IsActive.GetUpperBound(0))

            ' Vehicles have no permanent path, so F_LP and F_LPfavor are never read here.
            LoadType = " variable load"


            ReportText = ReportText + ControlChars.NewLine
            ReportText = ReportText + "* Stage: " + CStr(MyN1)
            ReportText = ReportText + ", Examine vehicle load " + CStr(MyIndex) + ", name: " + MyL.name
            ReportText = ReportText + ", at Elev. " + CStr(Math.Round(MyL.Z(MyMaxLayersNum), 3)) + ControlChars.NewLine
            '------------------------------------------------------------------------------------------------
            'get load factors from soil code
            If UseSoilCode Then
                LFbase = tempUserCode.S(SoilCase1).F_LV
                LFbaseFav = tempUserCode.S(SoilCase1).F_LVfavor

            Else
                LFbase = 1.0
            End If
            LoadFactor = LFbase
            ' Same combination handling as for point loads: a negative index, a missing
            ' combination or an exception all end in the automatic selection.
            If DS.UseLoadCombination And DS.LoadCombinationIndex >= 0 Then


                Try
                    N = LoadCombinations.GetUpperBound(0)
                    '---------------------------------------------------------------
                    Sib = DS.LoadCombinationIndex
                    If Sib > N Then
                        ReportText = ReportText + "* Load combination " + CStr(DS.LoadCombinationIndex) + " does not exist, combinations available are " + CStr(N) + ControlChars.NewLine
                        ReportText = ReportText + "* Normal load factors used, with automatic selection." + ControlChars.NewLine
                        GoTo SkipAction
                    End If
                    '-------------------------------------------------------------------------------------
                    MyBehave = LoadCombinations(Sib).VehicleFactors(MyIndex).Behave


                    ' -1 zeroes the factor; 0 and 1 pick LFbase or LFbaseFav and jump to Save; 2
                    ' or any unlisted value drops through to SkipAction.
                    Select Case MyBehave
                        Case -1
                            LoadFactor = 0.0
                            ReportText = ReportText + "* "
                            ReportText = ReportText + "Vehicle load is ignored in load combination " + CStr(Sib) + ". LF= 0"
                            ReportText = ReportText + ControlChars.NewLine
                            GoTo Save
                        Case 0
                            LoadFactor = LFbase

                            ReportText = ReportText + "* "
                            ReportText = ReportText + "Vehicle load is treated as unfavorable" + LoadType + " in load combination " + CStr(Sib) + ". LF= " + CStr(LoadFactor)
                            ReportText = ReportText + ControlChars.NewLine
                            GoTo Save
                        Case 1
                            LoadFactor = LFbaseFav

                            ReportText = ReportText + "* "
                            ReportText = ReportText + "Vehicle load is treated as favorable " + LoadType + " in load combination " + CStr(Sib) + ". LF= " + CStr(LoadFactor)
                            ReportText = ReportText + ControlChars.NewLine

                            GoTo Save
                        Case 2
                            ReportText = ReportText + "* Vehicle load is treated automatically in load combination " + CStr(Sib) + "." + ControlChars.NewLine
                    End Select

                Catch ex As Exception
                    ReportText = ReportText + "* Load combination " + CStr(DS.LoadCombinationIndex) + " does not exist." + ControlChars.NewLine
                    ReportText = ReportText + "* Normal load factors used, with automatic selection." + ControlChars.NewLine

                End Try
            End If
SkipAction:
            'action on left or right of the slope (if there is action example for negative cut, then LD will be on the right)
            XactionCheck = Xcheck 'at action
            If DR_Side <= 0 Then 'at x before, LD

                ' Same side rule as for point loads, with the vehicle's x read at the clamped
                ' stage index and ties at Xcheck counted as left.
                If MyL.X(MyMaxLayersNum) <= XactionCheck Then
                    LoadFactor = LFbase
                    ReportText = ReportText + "* Auto Procedure: Excavation on the right, load is on left side. Load is treated as unfavorable" + LoadType + " LF=" + CStr(LoadFactor) + ControlChars.NewLine
                Else
                    LoadFactor = LFbaseFav
                    ReportText = ReportText + "* Auto Procedure: Excavation on the right, load is on right. Load is treated as favorable" + LoadType + " LF=" + CStr(LoadFactor) + ControlChars.NewLine
                End If
            Else
                If MyL.X(MyMaxLayersNum) <= XactionCheck Then
                    LoadFactor = LFbaseFav
                    ReportText = ReportText + "* Auto Procedure: Excavation on the left, load is on left side. Load is treated as favorable" + LoadType + " LF=" + CStr(LoadFactor) + ControlChars.NewLine
                Else
                    LoadFactor = LFbase
                    ReportText = ReportText + "* Auto Procedure: Excavation on the left, load is on right side. Load is treated as unfavorable" + LoadType + " LF=" + CStr(LoadFactor) + ControlChars.NewLine
                End If
            End If

Save:


            'correct the load factor with a mathematical standard
            'introduced on Abril 2020
            If UseStandardFactorB Then
                Dim Ftemp As Double = LoadFactor

                ' Same standardization as for point loads; a zero StandardFactor is not guarded
                ' against.
                LoadFactor /= StandardFactor
                ReportText = ReportText + "* Load factors standardized by LF= LFbase / LFstandard = " + CStr(Math.Round(Ftemp, 3)) + "/" + CStr(Math.Round(StandardFactor, 3)) + "= " + CStr(Math.Round(LoadFactor, 3)) + ControlChars.NewLine
            End If


            ReportText = ReportText + "***** " + "END determination of load factors for line load " + CStr(MyIndex) + ControlChars.NewLine + ControlChars.NewLine

            'return value
            EchoString = EchoString + ReportText
            Return LoadFactor

        End Function


        ''' <summary>
        ''' Writes end forces onto the first and last slices of S and sets
        ''' S.MexternalVerticalEndsRES. DR_Side is not a parameter here, so the instance's DR_Side
        ''' is passed by reference. When both values at an end are zero, that slice's EiL, TL, ZeiL
        ''' (or EiR, TR, ZeiR) keep whatever they held before.
        ''' </summary>
        Public Sub MomentForces_VerticalEndSoilForces(ByRef SL As SlopeSearch, ByRef ST As Stage, ByVal MyN As Integer, ByRef S As SlidingSurface, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring, ByRef MyW As WallInstance, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef SLP As SlopePoint, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep)
            Dim MaxSliceIndex As Integer

            ' With a single slice MaxSliceIndex is 0, so both ends are written on slice 0.
            MaxSliceIndex = S.Slices.GetUpperBound(0) 'last slice
            '----------------------------------------------------------------------------------------------
            'calculate vertical shear forces at end slices - oct 26,2023
            'Surface
            Dim FLsurf As Double
            Dim FRsurf As Double
            '-----------------------------------------------------------------------
            'overburden
            Dim HiL As Double
            Dim HiR As Double

            ' Calc_Tvertical_EndSlice fills its TL, TR, FL and FR outputs in that order, so FLsurf
            ' and FRsurf receive the vertical shear forces and HiL and HiR receive the flat
            ' vertical soil loads of the left and right ends.
            Calc_Tvertical_EndSlice(SL, ST, MyN, DR_Side, S, GWT, MyB, MyW, FLsurf, FRsurf, HiL, HiR, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode, DS, UseCustomLineMode, UseSlopeCodeB, Wres, P3)


            'set the vertical end forces
            If (FLsurf <> 0.0 Or HiL <> 0.0) Then
                ' ZeiL sits one third of the end height above the slip-surface point, the
                ' resultant height of a pressure growing linearly with depth; e.g. Zs1 10 and ZT1
                ' 16 give 12.
                S.Slices(0).EiL = HiL
                S.Slices(0).TL = FLsurf
                S.Slices(0).ZeiL = S.Slices(0).Zs1 + (S.Slices(0).ZT1 - S.Slices(0).Zs1) / 3.0
            End If

            If (FRsurf <> 0.0 Or HiR <> 0.0) Then
                S.Slices(MaxSliceIndex).EiR = HiR
                S.Slices(MaxSliceIndex).TR = FRsurf
                ' Right-end counterpart using Zs2 and ZT2 of the last slice.
                S.Slices(MaxSliceIndex).ZeiR = S.Slices(MaxSliceIndex).Zs2 + (S.Slices(MaxSliceIndex).ZT2 - S.Slices(MaxSliceIndex).Zs2) / 3.0
            End If

            ' Only the shear forces enter this moment, each times its lever arm from SLP.X, and
            ' absolute values make both add. Example: FLsurf 20 at Xs1 0, FRsurf 10 at Xs2 12 and
            ' SLP.X 5 give 100 + 70 = 170. HiL and HiR do not contribute.
            S.MexternalVerticalEndsRES = Abs((FLsurf * (SLP.X - S.Slices(0).Xs1))) + Abs((FRsurf * (SLP.X - S.Slices(MaxSliceIndex).Xs2)))

        End Sub


        ''' <summary>
        ''' Fills TL/TR (vertical shear) and FL/FR (flat vertical soil load) for the left edge (Xs1
        ''' of slice 0) and the right edge (Xs2 of the last slice). VER_Type 1 uses TYPP 0 (boring
        ''' Ko) on both ends, and VER_Type 2 uses TYPP 1 or 2. Any other VER_Type leaves all four at
        ''' zero.
        ''' </summary>
        Public Sub Calc_Tvertical_EndSlice(ByRef SL As SlopeSearch, ByRef ST As Stage, MyN As Integer, ByRef DR_Side As Integer, ByRef S As SlidingSurface, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring, ByRef MyW As WallInstance, ByRef TL As Double, ByRef TR As Double, ByRef FL As Double, ByRef FR As Double, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep)
            Dim MyM As Integer
            '-----------------------------------------------
            'on Dec 15,2023 we reset the shear forces
            'to avoid double addition
            TL = 0.0
            TR = 0.0
            FL = 0.0
            FR = 0.0
            '------------------------------------------------------------------------------
            Select Case SL.VER_Type
                Case 0
                    'there is no slice to consider
                    TL = 0.0
                    TR = 0.0
                Case 1
                    '----------------------------------------------------------------
                    If Me.DR_Side > 0 OrElse SL.UseTensionCrack = False Then
                        ' The end is evaluated only when its top lies above the slip surface; a
                        ' zero or negative height gives zero forces.
                        If S.Slices(0).ZT1 > S.Slices(0).Zs1 Then
                            TL = Tvertical_EndSlice(0, ST, MyN, S.Slices(0).Xs1, S.Slices(0).Zs1, S.Slices(0).ZT1, SL.VER_Ndiv, GWT, MyB, MyW, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, UseSlopeCodeB, Wres, P3)
                            '1.7.10 add the flat vertical earth load = soil direct load (vertical line load)

                            FL = FLATvertical_EndSliceSoil(0, ST, MyN, S.Slices(0).Xs1, S.Slices(0).Zs1, S.Slices(0).ZT1, SL.VER_Ndiv, GWT, MyB, MyW, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, UseSlopeCodeB, Wres, P3)
                        Else
                            TL = 0.0
                            FL = 0.0
                        End If

                    End If
                    If Me.DR_Side <= 0 OrElse SL.UseTensionCrack = False Then
                        MyM = S.Slices.GetUpperBound(0) 'last slice
                        If S.Slices(MyM).ZT2 > S.Slices(MyM).Zs2 Then
                            TR = Tvertical_EndSlice(0, ST, MyN, S.Slices(MyM).Xs2, S.Slices(MyM).Zs2, S.Slices(MyM).ZT2, SL.VER_Ndiv, GWT, MyB, MyW, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, UseSlopeCodeB, Wres, P3)
                            FR = FLATvertical_EndSliceSoil(0, ST, MyN, S.Slices(MyM).Xs2, S.Slices(MyM).Zs2, S.Slices(MyM).ZT2, SL.VER_Ndiv, GWT, MyB, MyW, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, UseSlopeCodeB, Wres, P3)
                        Else
                            TR = 0.0
                            FR = 0.0
                        End If
                    End If
                Case 2
                    ' With DR_Side -1 the left end uses the active coefficient (TYPP 1) and is
                    ' dropped when a tension crack is used, while the right end always uses the
                    ' passive coefficient (TYPP 2). Every other DR_Side, including 0, mirrors
                    ' this: left always passive, right active only without a tension crack.
                    If DR_Side = -1 Then

                        If SL.UseTensionCrack = False Then
                            If S.Slices(0).ZT1 > S.Slices(0).Zs1 Then
                                TL = Tvertical_EndSlice(1, ST, MyN, S.Slices(0).Xs1, S.Slices(0).Zs1, S.Slices(0).ZT1, SL.VER_Ndiv, GWT, MyB, MyW, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, UseSlopeCodeB, Wres, P3)
                                FL = FLATvertical_EndSliceSoil(1, ST, MyN, S.Slices(0).Xs1, S.Slices(0).Zs1, S.Slices(0).ZT1, SL.VER_Ndiv, GWT, MyB, MyW, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, UseSlopeCodeB, Wres, P3)
                            Else
                                TL = 0.0
                                FL = 0.0
                            End If
                        End If

                        MyM = S.Slices.GetUpperBound(0) 'last slice
                        If S.Slices(MyM).ZT2 > S.Slices(MyM).Zs2 Then
                            TR = Tvertical_EndSlice(2, ST, MyN, S.Slices(MyM).Xs2, S.Slices(MyM).Zs2, S.Slices(MyM).ZT2, SL.VER_Ndiv, GWT, MyB, MyW, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, UseSlopeCodeB, Wres, P3)
                            FR = FLATvertical_EndSliceSoil(2, ST, MyN, S.Slices(MyM).Xs2, S.Slices(MyM).Zs2, S.Slices(MyM).ZT2, SL.VER_Ndiv, GWT, MyB, MyW, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, UseSlopeCodeB, Wres, P3)
                        Else
                            TR = 0.0
                            FR = 0.0
                        End If
                    Else
                        If S.Slices(0).ZT1 > S.Slices(0).Zs1 Then
                            TL = Tvertical_EndSlice(2, ST, MyN, S.Slices(0).Xs1, S.Slices(0).Zs1, S.Slices(0).ZT1, SL.VER_Ndiv, GWT, MyB, MyW, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, UseSlopeCodeB, Wres, P3)
                            FL = FLATvertical_EndSliceSoil(2, ST, MyN, S.Slices(0).Xs1, S.Slices(0).Zs1, S.Slices(0).ZT1, SL.VER_Ndiv, GWT, MyB, MyW, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, UseSlopeCodeB, Wres, P3)
                        Else
                            TL = 0.0
                            FL = 0.0
                        End If
                        If SL.UseTensionCrack = False Then
                            MyM = S.Slices.GetUpperBound(0) 'last slice
                            If S.Slices(MyM).ZT2 > S.Slices(MyM).Zs2 Then
                                TR = Tvertical_EndSlice(1, ST, MyN, S.Slices(MyM).Xs2, S.Slices(MyM).Zs2, S.Slices(MyM).ZT2, SL.VER_Ndiv, GWT, MyB, MyW, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, UseSlopeCodeB, Wres, P3)
                                FR = FLATvertical_EndSliceSoil(1, ST, MyN, S.Slices(MyM).Xs2, S.Slices(MyM).Zs2, S.Slices(MyM).ZT2, SL.VER_Ndiv, GWT, MyB, MyW, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, UseSlopeCodeB, Wres, P3)
                            Else
                                TR = 0.0
                                FR = 0.0
                            End If
                        End If
                    End If

            End Select

        End Sub

        ''' <summary>
        ''' Integrates shear resistance along the vertical x = xs from ys up to yt over VER_Ndiv
        ''' equal divisions, so VER_Ndiv must be at least 1. At each node it gets φ, c and the SVE
        ''' stress and scales the stress by a coefficient chosen by TYPP. It then sums K·σ·tanφ + c
        ''' with the trapezoidal rule.
        ''' </summary>
        Public Function Tvertical_EndSlice(ByRef TYPP As Integer, ByRef ST As Stage, MyN As Integer, ByRef xs As Double, ByRef ys As Double, ByRef yt As Double, ByRef VER_Ndiv As Integer, ByRef GWT As GroundWaterStageData, MyB As Boring, ByRef MyW As WallInstance, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep) As Double
            If UseCustomLineMode Then
                ' In custom line mode an equivalent boring is generated at xs first, before any of
                ' the soil or stress lookups below.
                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, xs, DS, MyB, MySoils, P3)
            End If

            ' Each array holds VER_Ndiv + 1 nodes, with index 0 at the top yt.
            Dim ZV(VER_Ndiv) As Double 'tag the elevation of each vertical division
            Dim CY(VER_Ndiv) As Double
            Dim PHIy(VER_Ndiv) As Double
            ' UWy receives the per-node coefficient chosen by TYPP below; nodes not assigned stay
            ' 0.
            Dim SVEyx(VER_Ndiv) As Double
            Dim UWy(VER_Ndiv) As Double 'soil data from boring
            Dim Tvert As Double 'answer

            Dim i As Integer
            Dim i1 As Integer
            Dim Dy As Double
            Dim DZV As Double 'TEMP vertical segment
            Dim HW As Double 'temporary stuff
            Dim HWy As Double

            Dim MyM As Integer
            Dim MyP As Boolean

            'get stresses from current boring
            'calculate shear strength
            'get the KORy from boing and EWM for layer at xy
            'used on moment order of the slope stability
            'we need to correct for units:
            Dim myConvC As Double = 1000.0
            'and we need to adjust all the stresses

            Select Case MyU ' MyU is set by the user. It tells me the units of the boring.
                ' MyU 1 divides cohesion by 1000, MyU 2 or more divides by 1/ConvC, i.e.
                ' multiplies by ConvC; any other MyU keeps the 1000 default.
                Case 1 'meter
                    myConvC = 1000.0
                Case Is >= 2 'ft or in
                    myConvC = 1 / DS.ProjectInfo.ConvC 'change the soil values to the units of Output
            End Select
            'Deal with boring


            Dy = (yt - ys) / VER_Ndiv
            'calculate water

            HW = Water_EL(MyN, GWT, xs, MyW.X, DS.Staging(0).S(MyN)) 'water pressure level at the end of the vertical boundary of the slice
            ' Example: yt 16, ys 10, VER_Ndiv 3 give Dy 2 and nodes ZV = 16, 14, 12, 10, running
            ' from the top down to the slip surface.
            DZV = Dy  'vertical dimension of divisions
            ZV(0) = yt
            For i1 = 0 To VER_Ndiv
                ZV(i1) = yt - i1 * DZV
            Next
            'go get the info from the current boring
            MyP = UseSoilMassParameters(xs, ys) 'false standard

            ' Each node does its own soil, pore-pressure and stress lookups, so cost grows
            ' linearly with VER_Ndiv.
            For i1 = 0 To VER_Ndiv
                Dim TempLayer As Soil = SoilAt_XYZ(MyN, xs, ZV(i1), ST, MyB, MyW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, MyP, P3.Slabs, P3, 0.0)
                '-------------------------------------------------------------------------------
                'oct 8,2021 to remove ambiguty
                'shear strength
                'PHI defined in radiants
                PHIy(i1) = CDbl(TempLayer.FR) * PI / 180.0
                ' Cohesion is converted with myConvC so that it matches the units of the SVE
                ' stress term it is added to.
                CY(i1) = CDbl(TempLayer.c) / myConvC
                '----------------------------------------
                'get the pore pressure
                HWy = Water_UatXYZ(MyN, GWT, MyW, ST, ST, xs, ZV(i1), 0.0, MyU, DS.ProjectInfo, DS, Wres, P3) 'water pressure head above the water table
                ' HW (water level at xs) and HWy (pore head at the node) are passed to SVE, and
                ' its result is the stress that the coefficient multiplies.
                SVEyx(i1) = SVE(P3.Slabs, MyN, xs, ZV(i1), HW, HWy, ST, MyB, MyW, True, MyU, MySoils, DS, False, DS.UseCustomLineMode, tempUserCode, True, P3)
                Select Case TYPP
                    Case 0
                        ' TYPP 0 uses Ko of the boring layer found at the node. When LayerAt_XYZ
                        ' returns 0 or less, the coefficient stays 0 and that node adds no
                        ' friction term.
                        MyM = LayerAt_XYZ(MyN, xs, ZV(i1), ST, MyB, MyW, DS, False, P3.Soils, P3)
                        If MyM > 0 Then
                            UWy(i1) = MyB.MyLayers(MyM).Ko
                        End If
                    Case 1
                        ' Rankine active coefficient; φ 30° gives (1 − 0.5) / (1 + 0.5) = 1/3.
                        UWy(i1) = (1.0 - Sin(PHIy(i1))) / (1.0 + Sin(PHIy(i1)))
                    Case 2
                        ' Rankine passive coefficient; φ 30° gives 1.5 / 0.5 = 3.
                        UWy(i1) = (1.0 + Sin(PHIy(i1))) / (1.0 - Sin(PHIy(i1)))
                End Select
            Next

            'Sum up shear foces

            Tvert = 0.0
            ' Each division averages its two end nodes. Example: one division, Dy 2, K 1/3, σ 0 at
            ' top and 30 at bottom, φ 30°, c 0 gives 2·(0 + 10·0.577)/2 ≈ 5.77.
            For i = 0 To VER_Ndiv - 1
                i1 = i + 1

                Tvert = Tvert + Dy * (UWy(i) * SVEyx(i) * Tan(PHIy(i)) + UWy(i1) * SVEyx(i1) * Tan(PHIy(i1))) / 2.0 + Dy * (CY(i) + CY(i1)) / 2.0
            Next i
            Return Tvert
        End Function

    End Class

End Module
