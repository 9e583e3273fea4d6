' Turns the wall's stored geometry and analysis results into drawings, report tables and per-stage
' wave pressures. Infill zones are painted in plan. Pile and rebar tables are 2-D string arrays:
' the first index is the column, rows 0 and 1 are headings and data starts at row 2. The base
' helpers find a reference point and the base limits, then use them for the moment about the base
' centre. SetWavePressures writes stage MyN's wave pressure onto every line in RL and then calls
' AdjustWavePressuresForNovVerticalSides, which can scale those same values in place, so the two
' calls must run in that order.
Imports System.Drawing.Drawing2D
Imports netDxf.Entities
Imports MathNet.Numerics

Partial Module MOD_RT_WALL

    Partial Public Class RT_Wall
        ''' <summary>
        ''' Boundary lines of the wall section. Each holds point arrays xp and yp, a uWave(point,
        ''' stage) pressure array, and flag or direction arrays (IsAtBot, IsKey, xDir, an) that the
        ''' code mostly reads at index 0 as a value for the whole line.
        ''' </summary>
        Public RL() As RT_Line


        ''' <summary>
        ''' Fills each infill zone that has at least two points. The points are shifted by (MyX,
        ''' MyY), rotated about that point when THETArad is nonzero, filled with the colour of
        ''' Soils(zz.MATindex) and outlined in black. MATindex must be a valid index into Soils.
        ''' </summary>
        Public Sub DrawInfillZonePlan(ByRef g As Drawing.Graphics, ByRef MyG As GraphSetting, ByRef MyN As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyX As Double, ByRef MyY As Double, ByRef THETArad As Double, ByRef MyI As ProjectInformation, ByRef Soils As List(Of Soil))
            For Each zz In InfillZones
                If zz.pts.Count > 1 Then
                    Dim j1 As Integer = zz.pts.Count - 1
                    ' VB array bounds are inclusive, so sizing to j1 = Count - 1 gives exactly one
                    ' slot per zone point.
                    Dim Xp(j1) As Double
                    Dim Yp(j1) As Double
                    Dim i As Integer
                    For i = 0 To j1
                        Xp(i) = zz.pts(i).X + MyX
                        Yp(i) = zz.pts(i).Y + MyY
                    Next i
                    If THETArad <> 0 Then Rotate_CoordinatesMult(Xp, Yp, MyX, MyY, THETArad)
                    Dim B = New SolidBrush(Soils(zz.MATindex).Color)
                    DrawFillPath(g, Xp, Yp, MyG, Xo, Yo, B, Pens.Black)
                    ' A brush is made and disposed for each zone because each zone can use a
                    ' different soil colour.
                    B.Dispose()
                End If
            Next
        End Sub


        ''' <summary>
        ''' Finds the stage with the largest StressCheck over all piles and stages, sets iStage to
        ''' it and builds that stage's table. The ratio starts at 0 and the test is strict, so only
        ''' positive ratios count, and the first pile and stage to reach a value wins ties. For
        ''' example, pile 0 with {0.4, 0.9} and pile 1 with {0.95, 0.2} gives stage 0. Each pile's
        ''' stage count comes from its Fx bound.
        ''' </summary>
        Public Function GeneratePileSummaryTableAllStages(ByRef iStage As Integer, ByRef HelicalAnchors() As Helical_Anchor, ByRef NonHelicalSections As List(Of Object), ByRef MyI As ProjectInformation) As String(,)
            Dim WorstStageNo As Integer = -1
            Dim StressRatio As Double
            For j = 0 To MyResults.PileRES.GetUpperBound(0) 'Check stress for each pile (j)
                For i = 0 To MyResults.PileRES(j).Fx.GetUpperBound(0) 'Check stress for each stage (i)
                    If MyResults.PileRES(j).StressCheck(i) > StressRatio Then
                        StressRatio = MyResults.PileRES(j).StressCheck(i)
                        WorstStageNo = i
                    End If
                Next i
            Next j
            ' No positive ratio was found, so the caller gets Nothing and iStage keeps its
            ' incoming value.
            If WorstStageNo < 0 Then Return Nothing
            iStage = WorstStageNo
            Return GeneratePileSummaryTable(WorstStageNo, HelicalAnchors, NonHelicalSections, MyI)
        End Function


        ''' <summary>
        ''' Builds 14 result columns for stage MyN, with one row per pile after the two heading
        ''' rows. Numbers are stored through implicit conversion of rounded doubles to strings.
        ''' Lengths, coordinates and ratios use 3 decimals, while forces and moments use the
        ''' project's RoundF and RoundM settings.
        ''' </summary>
        Public Function GeneratePileSummaryTable(ByRef MyN As Integer, ByRef HelicalAnchors() As Helical_Anchor, ByRef NonHelicalSections As List(Of Object), ByRef MyI As ProjectInformation) As String(,)
            Dim j1 As Integer = Piles.Count - 1
            Dim TABLE(13, j1 + 2) As String 'Two extra for headings

            TABLE(0, 0) = "Pile"
            TABLE(0, 1) = "Name"
            TABLE(1, 0) = "x"
            TABLE(1, 1) = MyI.UnitL
            TABLE(2, 0) = "y"
            TABLE(2, 1) = MyI.UnitL
            TABLE(3, 0) = "Top El."
            TABLE(3, 1) = MyI.UnitL
            TABLE(4, 0) = "Rotation"
            TABLE(4, 1) = "(deg.)"
            TABLE(5, 0) = "Length"
            TABLE(5, 1) = MyI.UnitL
            TABLE(6, 0) = "Section"
            TABLE(6, 1) = "Name"
            TABLE(7, 0) = "Axial"
            TABLE(7, 1) = MyI.UnitF
            TABLE(8, 0) = "STR Cap."
            TABLE(8, 1) = MyI.UnitF
            TABLE(9, 0) = "GEO Cap."
            TABLE(9, 1) = MyI.UnitF
            TABLE(10, 0) = "Mmax"
            TABLE(10, 1) = MyI.UnitM
            TABLE(11, 0) = "Vmax"
            TABLE(11, 1) = MyI.UnitF
            TABLE(12, 0) = "RAT.STR"
            TABLE(12, 1) = " "
            TABLE(13, 0) = "RAT.GEO"
            TABLE(13, 1) = " "

            Dim k As Integer = 2
            For j = 0 To j1
                ' Offsets the row past the title row (0) and the unit row (1).
                k = j + 2

                TABLE(0, k) = Piles(j).MyPile.MyPile.Name
                TABLE(1, k) = Math.Round(Piles(j).MyPile.X, 3)
                TABLE(2, k) = Math.Round(Piles(j).MyPile.Y, 3)
                TABLE(3, k) = Math.Round(Piles(j).MyPile.Z, 3)
                TABLE(4, k) = Math.Round(Piles(j).MyPile.Angle, 3)
                TABLE(5, k) = Math.Round(Piles(j).MyPile.MyPile.GetLength, 3)
                TABLE(6, k) = Piles(j).GetPileName
                TABLE(8, k) = Math.Round(MyResults.PileRES(j).PallSTR(MyN), MyI.RoundF)
                ' Reports whichever axial force is larger in magnitude, together with its matching
                ' geotechnical capacity. For example, Fx = -120 and FxTension = 80 gives -120 with
                ' PallGEO. Equal magnitudes fall to the tension pair.
                If Math.Abs(MyResults.PileRES(j).Fx(MyN)) > Math.Abs(MyResults.PileRES(j).FxTension(MyN)) Then
                    TABLE(7, k) = Math.Round(MyResults.PileRES(j).Fx(MyN), MyI.RoundF)
                    TABLE(9, k) = Math.Round(MyResults.PileRES(j).PallGEO(MyN), MyI.RoundF)
                Else
                    TABLE(7, k) = Math.Round(MyResults.PileRES(j).FxTension(MyN), MyI.RoundF)
                    TABLE(9, k) = Math.Round(MyResults.PileRES(j).PallGEOtension(MyN), MyI.RoundF)
                End If
                TABLE(10, k) = Math.Round(MyResults.PileRES(j).GetMaxAbsMomentXX(MyN), MyI.RoundM)
                TABLE(11, k) = Math.Round(MyResults.PileRES(j).GetMaxAbsShearXX(MyN), MyI.RoundF)
                TABLE(12, k) = Math.Round(MyResults.PileRES(j).StressCheckSTR(MyN), 3)
                TABLE(13, k) = Math.Round(MyResults.PileRES(j).StressCheckGEO(MyN), 3)
            Next

            Return TABLE
        End Function

        ''' <summary>
        ''' Same row layout as the results table, but with 8 input columns (geometry, free length,
        ''' section name) and no stage dependence.
        ''' </summary>
        Public Function GeneratePileInput(ByRef HelicalAnchors() As Helical_Anchor, ByRef NonHelicalSections As List(Of Object), ByRef MyI As ProjectInformation) As String(,)
            Dim j1 As Integer = Piles.Count - 1
            Dim TABLE(7, j1 + 2) As String 'Two extra for headings

            TABLE(0, 0) = "Pile"
            TABLE(0, 1) = "Name"
            TABLE(1, 0) = "x"
            TABLE(1, 1) = MyI.UnitL
            TABLE(2, 0) = "y"
            TABLE(2, 1) = MyI.UnitL
            TABLE(3, 0) = "Top El."
            TABLE(3, 1) = MyI.UnitL
            TABLE(4, 0) = "Rotation"
            TABLE(4, 1) = "(deg.)"
            TABLE(5, 0) = "Length"
            TABLE(5, 1) = MyI.UnitL
            TABLE(6, 0) = "Free"
            TABLE(6, 1) = "Length"
            TABLE(7, 0) = "Section"
            TABLE(7, 1) = "Name"

            Dim k As Integer = 2
            For j = 0 To j1
                k = j + 2

                TABLE(0, k) = Piles(j).MyPile.MyPile.Name
                TABLE(1, k) = Math.Round(Piles(j).MyPile.X, 3)
                TABLE(2, k) = Math.Round(Piles(j).MyPile.Y, 3)
                TABLE(3, k) = Math.Round(Piles(j).MyPile.Z, 3)
                TABLE(4, k) = Math.Round(Piles(j).MyPile.Angle, 3)
                TABLE(5, k) = Math.Round(Piles(j).MyPile.MyPile.GetLength, 3)
                TABLE(6, k) = Math.Round(Piles(j).MyPile.Lfree, 3)
                TABLE(7, k) = Piles(j).GetPileName

            Next

            Return TABLE
        End Function


        ''' <summary>
        ''' Returns a reference point in Xc and Yc. When DR_Side is greater than 0, it is the first
        ''' outline point (x(0), y(0)). Otherwise, Type 14 walls use the last outline point whose x
        ''' differs from x(0). Other walls scan RL backward for the first line that has point arrays
        ''' and is neither at the bottom nor a key at its start, and take that line's endpoint with
        ''' the lower elevation (its last point on a tie). If nothing matches, Xc and Yc are left
        ''' unchanged.
        ''' </summary>
        Public Sub SetXcYc(ByRef DR_Side As Integer, ByRef Xc As Double, ByRef Yc As Double)
            Dim j As Integer = x.GetUpperBound(0)

            If DR_Side <= 0 Then 'Base Pressure is on Right_Side of DRained Surface
                Dim i As Integer
                j = RL.GetUpperBound(0)
                If Type = 14 Then
                    For i = x.GetUpperBound(0) To 0 Step -1
                        If x(i) <> x(0) Then
                            Yc = y(i)
                            Xc = x(i)
                            Exit For
                        End If
                    Next i
                Else
                    For i = j To 0 Step -1
                        ' And here does not short-circuit, so IsKey(0) is evaluated whenever the
                        ' null checks pass, and IsKey must exist for every such line.
                        If (RL(i).xp Is Nothing = False AndAlso RL(i).IsAtBot Is Nothing = False) AndAlso (RL(i).IsAtBot(0) = False And RL(i).IsKey(0) = False) Then
                            Dim ii As Integer = RL(i).xp.GetUpperBound(0)
                            ' When yp(0) >= yp(ii), the last point is taken. That is the lower or
                            ' equal end, not the higher one.
                            If RL(i).yp(0) >= RL(i).yp(ii) Then 'Find which is higher
                                Yc = RL(i).yp(ii)
                                Xc = RL(i).xp(ii)
                            Else
                                Yc = RL(i).yp(0)
                                Xc = RL(i).xp(0)
                            End If
                            Exit For
                        End If
                    Next
                End If
            Else
                Xc = x(0)
                Yc = y(0)
            End If
        End Sub

        ''' <summary>
        ''' Starts both limits at x(0) and widens them with both endpoints of every line flagged at
        ''' the bottom at its start or keyed at its end. For example, x(0)=0, a bottom line from 0
        ''' to 6 and a key line from 6 to 7 give 0 to 7. Any exception is swallowed, so the limits
        ''' keep whatever values they reached.
        ''' </summary>
        Public Sub SetBaseXlimits(ByRef Xmin As Double, ByRef Xmax As Double)
            Dim j As Integer
            Try
                Xmin = x(0)
                Xmax = x(0)
                For i = 0 To RL.GetUpperBound(0)
                    If Not (RL(i).xp Is Nothing Or RL(i).IsAtBot Is Nothing) Then
                        j = RL(i).xp.GetUpperBound(0)
                        If RL(i).IsAtBot(0) Or RL(i).IsKey(j) Then
                            Xmax = Math.Max(Xmax, RL(i).xp(0))
                            Xmax = Math.Max(Xmax, RL(i).xp(j))
                            Xmin = Math.Min(Xmin, RL(i).xp(0))
                            Xmin = Math.Min(Xmin, RL(i).xp(j))
                        End If
                    End If
                Next i
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Places the centre of pressure at Mnet1/NrBase1 from the reference x, with the sign set
        ''' by the side, and returns NrBase1 times the offset from the midpoint of the base limits.
        ''' For example, with Xc=2, Mnet1=30, NrBase1=10 and limits 0 to 6 (refX=3), DR_Side=0 gives
        ''' xP=-1 and a return of -40, while DR_Side=1 gives xP=5 and a return of 20.
        ''' </summary>
        Public Function MomentAboutBaseCenter(ByRef DR_Side As Integer, ByRef Mnet1 As Double, ByRef NrBase1 As Double) As Double
            Dim MR As Double 'Resisting moment
            Dim xP As Double 'CoP
            Dim DUMMY1 As Double
            Dim DUMMY2 As Double
            ' Only the x result is used; the elevation returned in DUMMY2 is ignored.
            SetXcYc(DR_Side, DUMMY1, DUMMY2) 'Get X for NPBase_Center
            Dim refX As Double
            Dim xLIM1 As Double
            Dim xLIM2 As Double
            'We know that all pressures act against wall face, so no need to adjust SIGN & CoP calcs.
            SetBaseXlimits(xLIM1, xLIM2) 'Get Limits for daylight net base pressures
            refX = 0.5 * (xLIM1 + xLIM2) 'Ref position at mid of base
            If NrBase1 <> 0 Then
                If DR_Side <= 0 Then 'Base Pressure is on Right_Side of DRained Surface
                    xP = DUMMY1 - (Mnet1 / NrBase1) 'Find total pressure CoP
                Else 'Base Pressure is on Left_Side of DRained Surface
                    xP = DUMMY1 + (Mnet1 / NrBase1) 'Find total pressure CoP
                End If
                'Now get moment about base center
                MR = (xP - refX) * NrBase1
            Else
                ' With no normal force there is no lever arm, so the result is just the negated
                ' net moment.
                xP = DUMMY1
                MR = -Mnet1
            End If
            Return MR 'Returns the resisting moment about base center
        End Function


        ''' <summary>
        ''' Lists only the rebar sets with REB_Use true. Each listed set is labelled with its
        ''' original number i+1, so numbering can skip unused sets. Points are lettered from ASCII
        ''' 65, with set i running from letter i to letter i+1 and the last set closing back to "A".
        ''' With three sets, set 2 runs from "C" to "A". REB_Use, REB, REB_S, REB_N, REB_C and
        ''' REB_Ast must have at least RebarSets.Count entries.
        ''' </summary>
        Public Function GenerateReinforcementTable(ByRef MyI As ProjectInformation) As String(,)
            If RebarSets Is Nothing Then Return Nothing
            If RebarSets.Count = 0 Then Return Nothing

            Dim j1 As Integer = RebarSets.Count - 1
            Dim j As Integer = -1
            For i = 0 To j1
                If REB_Use(i) Then j += 1
            Next
            If j < 0 Then Return Nothing
            ' j is the used count minus one, so an upper bound of j + 2 gives the two heading rows
            ' plus one row per used set.
            Dim Table(7, j + 2) As String

            Dim A As Integer = 65 '"A"
            Table(0, 0) = "Row"
            Table(1, 0) = "Start"
            Table(2, 0) = "End"
            Table(3, 0) = "Rebar"
            Table(4, 0) = "Space" & " (" & MyI.UnitD & ")"
            Table(5, 0) = "Number"
            Table(6, 0) = "Clear"
            Table(7, 0) = "Ast"

            Table(0, 1) = "Number"
            Table(1, 1) = "Point"
            Table(2, 1) = "Point"
            Table(3, 1) = "Size"
            Table(4, 1) = "(" & MyI.UnitD & ")"
            Table(5, 1) = "Bars"
            Table(6, 1) = "(" & MyI.UnitD & ")"
            Table(7, 1) = "(" & MyI.UnitD & "2)"

            ' k starts at 1 and is incremented before each write, so the first used set lands on
            ' row 2.
            Dim k As Integer = 1
            For i = 0 To j1
                If REB_Use(i) Then
                    k += 1
                    Table(0, k) = i + 1
                    Table(1, k) = Chr(A + i)
                    If i < j1 Then
                        Table(2, k) = Chr(A + i + 1)
                    Else
                        Table(2, k) = Chr(A)
                    End If
                    Table(3, k) = REB(i).Name
                    Table(4, k) = REB_S(i)
                    Table(5, k) = REB_N(i)
                    Table(6, k) = REB_C(i)
                    Table(7, k) = REB_Ast(i)
                End If
            Next

            Return Table
        End Function

        ''' <summary>
        ''' Collects the smallest and largest DZ from the first p-y result at each active stress
        ''' point of each pile. Both values start at 0, so the minimum never exceeds 0 and the
        ''' maximum is never below 0. For example, if all DZ values are 0.002, the result is (0,
        ''' 0.002).
        ''' </summary>
        Public Sub ReturnMixMaxPileSettlement(ByRef DZmin As Double, ByRef DZmax As Double)
            Dim j As Integer
            DZmin = 0
            DZmax = 0
            For i = 0 To Piles.Count - 1
                For j = 0 To Piles(i).MyPile.MyPile.IsActive.GetUpperBound(0)
                    If Piles(i).MyPile.IsActive(j) Then
                        DZmin = Math.Min(MyResults.PileRES(i).StressPoints(j).PYpileRES(0).DZ, DZmin)
                        DZmax = Math.Max(MyResults.PileRES(i).StressPoints(j).PYpileRES(0).DZ, DZmax)
                    End If
                Next
            Next i
        End Sub

        ''' <summary>
        ''' Updates the wave pressure limits based on the current stage.
        ''' </summary>
        ''' <param name="ST">The stage object containing environmental conditions.</param>
        ''' <param name="DS">The design section object containing the design variables.</param>
        Public Sub SetWavePressures(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef ST As Stage, ByRef DS As DesignSection)

            ' Writes stage MyN into every line's uWave array. A horizontal line gets one value,
            ' read from the left or right profile at its elevation depending on which side of the
            ' wall's mid-x its midpoint lies. It is zeroed at the profile's first elevation, and
            ' it is replaced by a ramp between the base values across the base when it lies at or
            ' below y(0). For example, x(0)=2 and B=8 give a mid-x of 6, so a line from 3 to 5
            ' (midpoint 4) reads the left profile.
            Dim uWaveL As Double 'MAX General SeaSide Base Net Wave Pressure --MAX ALONG ALL GWT Layers
            Dim uWaveR As Double  'MIN General LandSide Base Net Wave Pressure --MAX ALONG ALL GWT Layers
            Dim Wall_X As Double
            Dim i As Integer
            Dim j As Integer = MyW.GetNd()
            For i = j To 0 Step -1
                If Not MyW.uWaveL(i, MyN) = 0 Then
                    uWaveL = MyW.uWaveL(i, MyN)
                    Exit For
                End If
            Next i
            For i = j To 0 Step -1
                If Not MyW.uWaveR(i, MyN) = 0 Then
                    uWaveR = MyW.uWaveR(i, MyN)
                    Exit For
                End If
            Next i

            'Get original wave pressure limit acting at base
            uWaveL = MyW.pu_wave_baseL(MyN)
            ' The base-level left and right values set here are the end values of the base ramps
            ' below.
            uWaveR = MyW.pu_wave_baseR(MyN)

            'Get x mid-point of wall
            Wall_X = x(0) + (B / 2)

            For Each MyL In RL
                If MyL.xp Is Nothing = False Then
                    ' The pressure array bound also indexes xp, yp and the flags, so those arrays
                    ' must have at least as many points.
                    j = MyL.uWave.GetUpperBound(0)
                    Dim xAvg = 0.5 * (MyL.xp(0) + MyL.xp(j))
                    ' Horizontality is tested by exact equality of the end elevations.
                    If MyL.yp(0) = MyL.yp(j) Then
                        Dim MyuWave As Double
                        If xAvg < Wall_X Then
                            MyuWave = MyW.FindValAtEL(MyN, MyW.uWaveL, MyL.yp(0))
                        Else
                            MyuWave = MyW.FindValAtEL(MyN, MyW.uWaveR, MyL.yp(0))
                        End If
                        ' Comparing to 3 decimals makes a line at the first profile elevation get
                        ' zero pressure, even when it differs from that elevation by round-off.
                        If System.Math.Round(MyL.yp(0), 3) = System.Math.Round(MyW.RES.EL(0), 3) Then MyuWave = 0
                        For i = 0 To j
                            MyL.uWave(i, MyN) = MyuWave
                        Next i
                        ' Base lines at or below y(0) discard the profile value and ramp from the
                        ' left base value at x(0) to the right base value at x(0)+B.
                        If System.Math.Round(MyL.yp(0), 3) <= System.Math.Round(y(0), 3) Then
                            Dim XL1 = x(0)
                            Dim XR1 = XL1 + B
                            For i = 0 To j
                                'No seaside; Interpolate linearly
                                MyL.uWave(i, MyN) = Find_VALinBetweenX(MyL.xp(i), XL1, uWaveL, XR1, uWaveR)
                            Next i
                        End If
                    Else
                        ' For non-horizontal lines IsAtBot must exist, because it is read without
                        ' a null check.
                        If MyL.IsAtBot(0) Then 'Is base platform
                            Dim XL1 = x(0)
                            ' For a base platform line the ramp ends at xp(0), not at x(0)+B.
                            Dim XR1 = MyL.xp(0)
                            For i = 0 To j
                                'No seaside; Interpolate linearly
                                MyL.uWave(i, MyN) = Find_VALinBetweenX(MyL.xp(i), XL1, uWaveL, XR1, uWaveR)
                            Next i
                        ElseIf MyL.xDir(0) > 0 Then
                            ' Lines facing +x read the left profile point by point at each point's
                            ' own elevation; all other lines read the right profile.
                            For i = 0 To j
                                MyL.uWave(i, MyN) = MyW.FindValAtEL(MyN, MyW.uWaveL, MyL.yp(i))
                            Next i
                        Else
                            For i = 0 To j
                                MyL.uWave(i, MyN) = MyW.FindValAtEL(MyN, MyW.uWaveR, MyL.yp(i))
                            Next i
                        End If
                    End If
                End If
            Next MyL

            ' The side factors multiply the values just written, so this call must follow the
            ' writes above, and a repeat call would compound them.
            AdjustWavePressuresForNovVerticalSides(MyW, MyN, ST, DS)

        End Sub

        ''' <summary>
        ''' Only BrokenTopOption 1 changes anything. With it, each side is scaled when its profile
        ''' has a nonzero entry by FindMaxAbsWavePressure, with the right side done before the left.
        ''' Any other option leaves the pressures as SetWavePressures wrote them.
        ''' </summary>
        Public Sub AdjustWavePressuresForNovVerticalSides(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef ST As Stage, ByRef DS As DesignSection)
            ' The literal 0 passed as the ByRef elevation receives the found elevation, and that
            ' value is discarded.
            Dim MaxuWavePressureL As Double = FindMaxAbsWavePressure(MyW, MyN, 0, MyW.uWaveL) 'MAX General SeaSide Base Net Wave Pressure --MAX ALONG ALL GWT Layers
            Dim MaxuWavePressureR As Double = FindMaxAbsWavePressure(MyW, MyN, 0, MyW.uWaveR) 'MIN General LandSide Base Net Wave Pressure --MAX ALONG ALL GWT Layers
            Dim BrokenTopOption As Integer = ST.WaveSettings.BrokenTopOption
            Select Case BrokenTopOption
                Case 1
                    If Not MaxuWavePressureR = 0 Then AdjustWavePressuresForNonVerticalWallRightSide(MyW, DS, MyN, ST)
                    If Not MaxuWavePressureL = 0 Then AdjustWavePressuresForNonVerticalWallLeftSide(MyW, DS, MyN, ST)
            End Select
        End Sub


        ''' <summary>
        ''' Scales seaward-facing right-side pressures by factors from the stage wave settings. The
        ''' break line's last point gives the depth T - testyp below the water level at that x, and
        ''' that depth feeds the vertical-face factor.
        ''' </summary>
        Public Sub AdjustWavePressuresForNonVerticalWallRightSide(ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef ST As Stage)
            'run through the uWaveR lines and * by the ratio (total pressure/vertical pressure) to find pressures which act on the vertical line.
            Dim PTestRight1 As Int32 = FindBrearingFacePTright(MyN)
            ' An index of 0 is treated the same as "not found" on this side.
            If PTestRight1 > 0 Then
                Dim iPTright = RL(PTestRight1).xp.GetUpperBound(0)
                Dim testxp = RL(PTestRight1).xp(iPTright)
                Dim testyp = RL(PTestRight1).yp(iPTright)
                Dim T = Water_EL(MyN, testxp, DS, 0, DS.Staging(0).S(MyN))
                ' If the break point lies above the water level, the depth is negative and all
                ' pressures are left unchanged.
                If (T - testyp) < 0 Then
                    'don*t do a thing
                Else
                    Dim Wall_X = x(0) + (B / 2) ' Find the mid point of the caison 
                    Dim Hinc = ST.WaveSettings.Return_Hinc(ST.MyXML, DS.ProjectInfo) ' Return the Hinc for the current stage - Is this the right stage?

                    Dim Lamda_Lv = ST.WaveSettings.ReturnWaveLength(ST.WaveSettings.WaveLengthMethod, DS.ProjectInfo, ST.MyXML)

                    Dim Lamda_Lv_GODA = ST.WaveSettings.Lamda_Lv_GODA(T - testyp, Hinc, Lamda_Lv, ST.MyXML)
                    For Each LN In RL ' Check from the first to the last line - May be a Bottom point which intersects
                        Dim j = LN.uWave.GetUpperBound(0)
                        ' Lines whose two end pressures are both zero are skipped, even if
                        ' interior points are nonzero.
                        If Not (LN.uWave(0, MyN) = 0 And LN.uWave(j, MyN) = 0) Then
                            Dim xAvg = 0.5 * (LN.xp(0) + LN.xp(j))
                            'Horizontal Line
                            If LN.yp(0) = LN.yp(j) Then 'Horizontal line
                                ' Only horizontal lines on or right of the wall's mid-x take the
                                ' right-side factor.
                                If xAvg >= Wall_X Then
                                    MultiplyWavePressures(LN, MyN, Lamda_Lv_GODA)
                                End If
                                'Vertical Line
                            ElseIf System.Math.Round(LN.xp(0), 4) = System.Math.Round(LN.xp(j), 4) Then 'Vertical line
                                If LN.xDir(0) < 0 Then MultiplyWavePressures(LN, MyN, Lamda_Lv_GODA)
                                'Sloping Line, acts along the +ve normal
                            ElseIf LN.xDir(0) < 0 Then
                                ' This simplifies to 2π - an(0), which mirrors a right-facing
                                ' line's angle. For example, an(0)=5π/3 gives π/3, so |sin| is
                                ' about 0.866.
                                Dim SlopeAngle = (Math.PI / 2) - (LN.an(0) - (Math.PI * 1.5))
                                Dim mult_by = ST.WaveSettings.Lamda_SL_GODA(SlopeAngle, Hinc, Lamda_Lv, ST.MyXML) * Math.Abs(Math.Sin(SlopeAngle))
                                MultiplyWavePressures(LN, MyN, mult_by)
                            End If
                        End If
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' The mirror of the right-side adjustment. Here index 0 is accepted, horizontal lines left
        ''' of mid-x are scaled, and vertical or sloping lines with xDir(0) &gt; 0 are scaled, with
        ''' the slope angle taken as an(0) directly.
        ''' </summary>
        Public Sub AdjustWavePressuresForNonVerticalWallLeftSide(ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef ST As Stage)
            'run through the uWaveL lines and * by the ratio (total pressure/vertical pressure)to find pressures act on the vertical line.
            Dim PTestLeft1 As Int32 = FindBrearingFacePTLeft(MyN)
            If PTestLeft1 >= 0 Then
                Dim iPTleft = RL(PTestLeft1).xp.GetUpperBound(0)
                Dim testxp = RL(PTestLeft1).xp(iPTleft)
                Dim testyp = RL(PTestLeft1).yp(iPTleft)
                Dim T = Water_EL(MyN, testxp, DS, 0, DS.Staging(0).S(MyN))
                If (T - testyp) < 0 Then
                    'don*t do a thing
                Else
                    Dim Wall_X = x(0) + (B / 2)
                    Dim Hinc = ST.WaveSettings.Return_Hinc(ST.MyXML, DS.ProjectInfo)
                    Dim Lamda_Lv = ST.WaveSettings.ReturnWaveLength(ST.WaveSettings.WaveLengthMethod, DS.ProjectInfo, ST.MyXML)
                    Dim Lamda_Lv_GODA = ST.WaveSettings.Lamda_Lv_GODA(T - testyp, Hinc, Lamda_Lv, ST.MyXML)
                    For Each LN In RL ' Check from the first to the last line - May be a Bottom point which intersects
                        Dim j = LN.uWave.GetUpperBound(0)
                        If Not (LN.uWave(0, MyN) = 0 And LN.uWave(j, MyN) = 0) Then
                            Dim xAvg = 0.5 * (LN.xp(0) + LN.xp(j))
                            'Horizontal Line
                            If LN.yp(0) = LN.yp(j) Then ' Horizontal Line
                                If xAvg < Wall_X Then
                                    MultiplyWavePressures(LN, MyN, Lamda_Lv_GODA)
                                End If
                                'Vertical Line
                            ElseIf System.Math.Round(LN.xp(0), 4) = System.Math.Round(LN.xp(j), 4) Then ' Vertical line
                                If LN.xDir(0) > 0 Then MultiplyWavePressures(LN, MyN, Lamda_Lv_GODA)
                                'Sloping Line, acts along the +ve normal
                            ElseIf LN.xDir(0) > 0 Then
                                Dim SlopeAngle = LN.an(0)
                                Dim mult_by = ST.WaveSettings.Lamda_SL_GODA(SlopeAngle, Hinc, Lamda_Lv, ST.MyXML) * Math.Abs(Math.Sin(SlopeAngle))
                                MultiplyWavePressures(LN, MyN, mult_by)
                            End If
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Multiplies every point of stage column MyN in place. Repeat calls compound: two factors
        ''' of 0.8 give 0.64 overall.
        ''' </summary>
        Public Sub MultiplyWavePressures(ByRef r As RT_Line, ByRef MyN As Integer, ByRef mm As Double)
            For k = 0 To r.uWave.GetUpperBound(0)
                r.uWave(k, MyN) *= mm
            Next
        End Sub

        ''' <summary>
        ''' Wave pressure acting across the normal to the start of the wall sea side vertical face 
        ''' </summary>
        ''' <param name="MyN">Stage number (index)</param>
        ''' <returns>Index of line on right side of the wall corresponding to break in slope between seafside curcular arc and vertical line</returns>
        Public Function FindBrearingFacePTright(ByRef MyN As Integer) As Int32
            ' Scans RL from the last line back and returns the first line whose start angle is
            ' neither horizontal nor vertical (both |cos| and |sin| nonzero at 3 decimals). It
            ' gives -1 if it first meets an axis-aligned line that starts more than 0.5 above y(0)
            ' with xDir(0) > 0, or if it finds nothing.
            Dim VertLineXlimit As Double = y(0)
            For i = RL.GetUpperBound(0) To 0 Step -1  'From the last to the first line
                ' Rounding sets the tolerance. An angle of 0.001 rad keeps |sin| = 0.001 and
                ' counts as sloped, while 0.0004 rad rounds to 0 and counts as horizontal.
                If Not Math.Round(Math.Abs(Math.Cos(RL(i).an(0))), 3) = 0 And Not Math.Round(Math.Abs(Math.Sin(RL(i).an(0))), 3) = 0 Then
                    Return i
                Else
                    If RL(i).yp(0) > VertLineXlimit + 0.5 And RL(i).xDir(0) > 0 Then
                        Return -1
                    End If
                End If
            Next i
            Return -1
        End Function

        ''' <summary>
        ''' Returns index of wave pressure line between seafside rounded bottom corner curve and vertical face on seaside of wall 
        ''' </summary>
        ''' <param name="MyN">Stage number (index)</param>
        ''' <returns>Index of line on left side of the wall corresponding to break in slope between seafside curved arc and vertical line</returns>
        Public Function FindBrearingFacePTLeft(ByRef MyN As Integer) As Int32
            ' Same test as the right-side search, but scanning forward from the first line, so it
            ' finds the sloped line nearest the start of RL.
            Dim VertLineXlimit As Double = y(0)
            For i = 0 To RL.GetUpperBound(0) 'From the first to last line
                If Not Math.Round(Math.Abs(Math.Cos(RL(i).an(0))), 3) = 0 And Not Math.Round(Math.Abs(Math.Sin(RL(i).an(0))), 3) = 0 Then
                    Return i
                Else
                    If RL(i).yp(0) > VertLineXlimit + 0.5 And RL(i).xDir(0) > 0 Then
                        Return -1
                    End If
                End If
            Next i
            Return -1
        End Function

        ''' <summary>
        ''' Scans the stage column down from index GetNd and returns the first nonzero value,
        ''' writing its elevation into EL. If every entry is zero it returns 0 and leaves EL
        ''' unchanged.
        ''' </summary>
        Public Function FindBaseWavePressure(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef EL As Double, ByRef u1(,) As Double) As Double
            Dim uWaveLMax As Double
            For i = MyW.GetNd() To 0 Step -1
                If Not u1(i, MyN) = 0 Then
                    EL = MyW.RES.EL(i)
                    uWaveLMax = u1(i, MyN)
                    Return uWaveLMax
                End If
            Next i
            Return 0
        End Function

        ''' <summary>
        ''' Since uMax starts at 0, this returns the absolute value of the first nonzero entry found
        ''' scanning down from GetNd, and sets EL to its elevation. For example, {4, -7, 0} gives 7
        ''' from index 1. All zeros give 0. Callers only test the result against zero.
        ''' </summary>
        Public Function FindMaxAbsWavePressure(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef EL As Double, ByRef u1(,) As Double) As Double
            Dim uMax As Double
            For i = MyW.GetNd() To 0 Step -1
                If Math.Abs(u1(i, MyN)) <> uMax Then
                    EL = MyW.RES.EL(i)
                    uMax = System.Math.Max(Math.Abs(u1(i, MyN)), uMax)
                    Return uMax
                End If
            Next i
            Return uMax
        End Function

        ''' <summary>
        ''' Generates a list of segmental units that form the cantilever RC cylindrical caisson
        ''' </summary>
        ''' <param name="blck1">Template segment that when cloned out 'n' times forms the caisson.</param>
        Public Sub AutoGenBlockList(ByRef blck1 As SegmentalBlock, Optional ByVal ForceHeight As Boolean = False)
            'Number of CSBs
            Dim n As Int32 = H / blck1.h
            ' Assigning H / h to Int32 rounds to the nearest value, with halves to even, so one
            ' block is added when that falls short. For example, H=10 and h=3 give 3.33, which
            ' rounds to 3; 9 < 10, so 4 blocks. H=10 and h=4 give 2.5, which rounds to 2; 8 < 10,
            ' so 3 blocks.
            If blck1.h * n < H Then n += 1
            Dim block As New SegmentalBlock
            Dim blck2 As SegmentalBlock
            Dim blck3 As SegmentalBlock

            'Save
            blck2 = blck1.Clone
            ' The requested height is kept because H is overwritten below with the stacked height,
            ' which can exceed it.
            Dim HMax = H
            Blocks.Clear()
            ' Each block is a separate clone, so later edits to one block's height do not affect
            ' the template or the other blocks.
            For i = 1 To n
                blck3 = New SegmentalBlock
                blck3 = blck1.Clone
                Blocks.Add(blck3)
            Next

            H = 0
            For Each blk In Blocks
                H += blk.h
            Next

            ' When forced, the overshoot is cut from the last block only. For example, 3 blocks of
            ' 4 for H=10 stack to 12, so the last block becomes 2. A block left with negative
            ' height is removed, and H is then re-summed.
            If ForceHeight = True Then
                If H > HMax Then 'Adjust height
                    n = Blocks.Count - 1
                    Blocks(n).h += -(H - HMax)
                    If Blocks(n).h < 0 Then Blocks.RemoveAt(n)
                    H = 0
                    For Each blk In Blocks
                        H += blk.h
                    Next
                End If
            End If

            ' The wall width follows the first block, so at least one block must remain.
            B = Blocks(0).b

        End Sub

    End Class

End Module
