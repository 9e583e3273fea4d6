' Copies the analysis state of a sliding surface from one SlidingSurface to another, builds a
' string table of slice results for display, and picks the load factor for a line load. Copy
' duplicates the scalar results and the parallel nail and soil-reinforcement arrays. CopySlices
' and CopySlicesTo duplicate the slice array one SlopeSlice at a time. The two CopySoil… routines
' write a surface's per-nail and per-reinforcement results into the DesignSection objects at stage
' index MyN. LoadFactorSlope_LineLoad starts from soil-code factors, lets a load combination
' override them or falls back to direction rules, and appends a readable trace of its choice to
' the caller's EchoString.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Math
Imports Microsoft.VisualBasic.Interaction
Imports Microsoft.VisualBasic

Imports System.Collections.Generic
Imports System.Windows.Forms.DataVisualization.Charting
Imports MathNet.Numerics.Distributions
Imports Newtonsoft.Json.Linq
Imports System.Security.Cryptography
Imports System.Security.Permissions
Imports System.Runtime.Remoting.Messaging
Imports System.Reflection.Emit
Imports DevExpress.Utils
Imports System.Diagnostics.PerformanceData
Imports MathNet.Numerics
Imports ZedGraph
Imports MathNet.Numerics.Statistics
Imports DevExpress.XtraReports.UI.CrossBand
Imports System.Xml.Serialization
Imports DevExpress.XtraPrinting.Native.WebClientUIControl
Imports System.Drawing.Design
Imports DevExpress.Utils.Gesture
Imports GMap.NET.Internals
Imports DevExpress.Utils.About
Imports DevExpress.Data

Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface


        ''' <summary>
        ''' Copies S1 into S2 member by member. S2 is passed ByRef, so when it is Nothing a new
        ''' SlidingSurface is created here and the caller's variable receives it.
        ''' </summary>
        Public Sub Copy(ByRef S1 As SlidingSurface, ByRef S2 As SlidingSurface)
            Dim UB As Integer
            If S2 Is Nothing Then S2 = New SlidingSurface
            S2.YlimMIN = S1.YlimMIN : S2.YlimMax = S1.YlimMax : S2.FSrot = S1.FSrot : S2.FSrotExists = S1.FSrotExists : S2.FSx = S1.FSx
            S2.Mexternal = S1.Mexternal : S2.MexternalLOADS = S1.MexternalLOADS : S2.MexternalEQK = S1.MexternalEQK : S2.MexternalWalls = S1.MexternalWalls : S2.MexternalSupports = S1.MexternalSupports
            S2.MexternalVerticalEndsDR = S1.MexternalVerticalEndsDR : S2.MexternalVerticalEndsRES = S1.MexternalVerticalEndsRES : S2.SUM_DE = S1.SUM_DE
            S2.R = S1.R : S2.Act_Angle = S1.Act_Angle : S2.Pas_Angle = S1.Pas_Angle : S2.BLK1 = S1.BLK1 : S2.BLK2 = S1.BLK2 : S2.Zcrack = S1.Zcrack
            S2.TypeDescribe = S1.TypeDescribe
            S2.OptionIncludeWaterOnSides = S1.OptionIncludeWaterOnSides : S2.OptionIncludeMomentsOnLoads = S1.OptionIncludeMomentsOnLoads : S2.OptionCalculateExternalMoments = S1.OptionCalculateExternalMoments : S2.SoilNailMobFactor = S1.SoilNailMobFactor
            Try
                ' UB is reset to -1 before the bound is read, so a missing NailForces array, or an
                ' exception caught by the empty Catch, leaves UB at -1 and sends control to the
                ' branch that clears the nail arrays.
                UB = -1
                If S1.NailForces IsNot Nothing Then UB = S1.NailForces.GetUpperBound(0)
            Catch ex As Exception

            End Try
            ' All seven nail arrays take their size from NailForces alone. The source's other nail
            ' arrays must therefore hold at least UB+1 entries, because this loop has no Try and
            ' an index error would leave Copy.
            If UB >= 0 Then
                ReDim S2.NailForcesMOB(0 To UB)
                ReDim S2.NailForces(0 To UB)
                ReDim S2.NailIint(0 To UB)
                ReDim S2.NailXint(0 To UB)
                ReDim S2.NailZint(0 To UB)
                ReDim S2.NailT(0 To UB)
                ' NailTC has five rows per nail (0 to 4), so each nail's column is copied row by
                ' row to keep the destination in the same shape.
                ReDim S2.NailTC(0 To 4, 0 To UB)
                For N = 0 To UB
                    S2.NailForces(N) = S1.NailForces(N)
                    S2.NailForcesMOB(N) = S1.NailForcesMOB(N)
                    S2.NailIint(N) = S1.NailIint(N)
                    S2.NailXint(N) = S1.NailXint(N)
                    S2.NailZint(N) = S1.NailZint(N)
                    S2.NailT(N) = S1.NailT(N)
                    S2.NailTC(0, N) = S1.NailTC(0, N)
                    S2.NailTC(1, N) = S1.NailTC(1, N)
                    S2.NailTC(2, N) = S1.NailTC(2, N)
                    S2.NailTC(3, N) = S1.NailTC(3, N)
                    S2.NailTC(4, N) = S1.NailTC(4, N)
                Next N
            Else
                ' The destination arrays are set to Nothing rather than left alone, so nail
                ' results from an earlier copy into the same S2 cannot survive next to a source
                ' that has no nails.
                S2.NailForces = Nothing
                S2.NailForcesMOB = Nothing
                S2.NailIint = Nothing
                S2.NailXint = Nothing
                S2.NailZint = Nothing
                S2.NailT = Nothing
                S2.NailTC = Nothing
            End If
            Try
                ' This is the same bound-then-copy pattern as for nails, applied to the four
                ' parallel soil-reinforcement arrays, which are all sized by SoilRForces.
                UB = -1
                If S1.SoilRForces IsNot Nothing Then UB = S1.SoilRForces.GetUpperBound(0)
            Catch ex As Exception
                UB = -1
            End Try
            If UB >= 0 Then
                ReDim S2.SoilRForces(0 To UB)
                ReDim S2.SoilRIint(0 To UB)
                ReDim S2.SoilRXint(0 To UB)
                ReDim S2.SoilRZint(0 To UB)
                For N = 0 To UB
                    S2.SoilRForces(N) = S1.SoilRForces(N)
                    S2.SoilRIint(N) = S1.SoilRIint(N)
                    S2.SoilRXint(N) = S1.SoilRXint(N)
                    S2.SoilRZint(N) = S1.SoilRZint(N)
                Next N
            Else
                S2.SoilRForces = Nothing
                S2.SoilRIint = Nothing
                S2.SoilRXint = Nothing
                S2.SoilRZint = Nothing
            End If
            '----------------SOIL NAIL MASS
            Try
                ' When the source has no mass line, the destination keeps its existing SurfaceLine
                ' object but its PT points are cleared. Otherwise a fresh SurfaceLine is built so
                ' the destination does not share the source's instance, and SurfaceLine.Copy fills
                ' it. Any exception here is swallowed.
                If S1.SoilNailMassLine Is Nothing Then
                    If S2.SoilNailMassLine IsNot Nothing Then S2.SoilNailMassLine.PT = Nothing
                Else
                    S2.SoilNailMassLine = New SurfaceLine
                    S1.SoilNailMassLine.Copy(S1.SoilNailMassLine, S2.SoilNailMassLine)
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Copies this surface's slices into S2. Each destination slot gets a new SlopeSlice(N),
        ''' which CopyTo then fills, so the two surfaces hold separate slice objects. An empty
        ''' source array has upper bound -1, which gives an empty destination array, and the loop
        ''' does not run.
        ''' </summary>
        Public Sub CopySlicesTo(ByRef S2 As SlidingSurface)
            Dim UB As Integer
            Try
                UB = Me.Slices.GetUpperBound(0)
                ReDim S2.Slices(0 To UB)
                For N = 0 To UB
                    S2.Slices(N) = New SlopeSlice(N)
                    Me.Slices(N).CopyTo(S2.Slices(N))
                Next

            Catch ex As Exception
                If UB < 0 Then
                    Try : S2.Slices = Nothing : Catch ex2 As Exception : End Try
                End If
            End Try
        End Sub


        ''' <summary>
        ''' This works like CopySlicesTo, except that the source surface is passed explicitly as S1
        ''' instead of being Me.
        ''' </summary>
        Public Sub CopySlices(ByRef S1 As SlidingSurface, ByRef S2 As SlidingSurface)
            Dim UB As Integer
            Try
                UB = S1.Slices.GetUpperBound(0)
                ReDim S2.Slices(0 To UB)
                For N = 0 To UB
                    S2.Slices(N) = New SlopeSlice(N)
                    S1.Slices(N).CopyTo(S2.Slices(N))
                Next

            Catch ex As Exception
                If UB < 0 Then
                    Try : S2.Slices = Nothing : Catch ex2 As Exception : End Try
                End If

            End Try
        End Sub
        ''' <summary>
        ''' Pairs reinforcement N of the design section with entry N of the surface's SoilR arrays
        ''' by position and stores the values in slot MyN of that reinforcement's per-stage arrays.
        ''' An index error stops the remaining writes, and the empty Catch hides it.
        ''' </summary>
        Public Sub CopySoilReinfForceToSoilReinfs(ByRef MyN As Integer, ByRef S As SlidingSurface, ByRef DS As MOD_DesignSection.DesignSection)
            If DS.SoilReinforcements.Count = 0 Then Exit Sub
            Try
                Dim N As Integer
                For N = 0 To DS.SoilReinforcements.Count - 1
                    'for reinf tension:
                    DS.SoilReinforcements(N).Fx(MyN) = S.SoilRForces(N)
                    DS.SoilReinforcements(N).XintShear(MyN) = S.SoilRXint(N)
                    DS.SoilReinforcements(N).ZintShear(MyN) = S.SoilRZint(N)
                    DS.SoilReinforcements(N).IintShear(MyN) = S.SoilRIint(N)
                Next N
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Writes nail results from surface S into slot MyN of each nail in the design section,
        ''' matching nails to array entries by position.
        ''' </summary>
        Public Sub CopySoilNailForceToSoilNails(ByRef MyN As Integer, ByRef S As SlidingSurface, ByRef DS As MOD_DesignSection.DesignSection)
            If DS.SoilNails.Count = 0 Then Exit Sub
            Try
                Dim A2 As Integer = DS.SoilNails.Count - 1
                Dim N As Integer
                ' The axial force Fx is written only when DS.UseFE is False, so an Fx value
                ' already stored at this slot is kept when UseFE is set. The shear, intersection
                ' and Tc values below are written in both cases.
                If Not DS.UseFE Then
                    For N = 0 To A2
                        'for nail tension:
                        DS.SoilNails(N).Fx(MyN) = S.NailForces(N)
                    Next N
                End If
                For N = 0 To A2
                    DS.SoilNails(N).XintShear(MyN) = S.NailXint(N)
                    DS.SoilNails(N).ZintShear(MyN) = S.NailZint(N)
                    DS.SoilNails(N).IintShear(MyN) = S.NailIint(N)
                    DS.SoilNails(N).Tshear(MyN) = S.NailT(N)
                    ' The five Tc rows of each nail take their values from the matching rows of
                    ' the surface's NailTC array for that nail.
                    DS.SoilNails(N).Tc(0, MyN) = S.NailTC(0, N)
                    DS.SoilNails(N).Tc(1, MyN) = S.NailTC(1, N)
                    DS.SoilNails(N).Tc(2, MyN) = S.NailTC(2, N)
                    DS.SoilNails(N).Tc(3, MyN) = S.NailTC(3, N)
                    DS.SoilNails(N).Tc(4, MyN) = S.NailTC(4, N)
                Next N
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Fills TableS(column, row) with slices nn1 through nn2 of SL. Row 0 holds the column
        ''' headings, row 1 the units, and rows 2 onward hold one slice each.
        ''' </summary>
        Public Function GenerateSlopeSliceTable(ByRef TableS(,) As String, ByRef SL As SlidingSurface, ByRef SLP As SlopePoint, _
MyN As Integer, ByRef nn1 As Integer, ByRef nn2 As Integer, ByRef DS As MOD_DesignSection.DesignSection) As Integer
            Dim nc As Integer = 20 'number of columns
            ' Min(20, 21) leaves nc at 20, so the table has columns 0 to 20, which is 21 columns
            ' and matches the headings below.
            nc = Min(nc, 21)
            ' With 10 slices (upper bound 9), nn1 = 3 and nn2 = 7, nr = Min(9, 4) + 2 = 6. Rows 0
            ' to 6 then hold the heading row, the unit row and five slice rows in rows 2 to 6.
            Dim nr As Integer = Min(SL.Slices.GetUpperBound(0), nn2 - nn1) + 2 'number of rows
            ReDim TableS(0 To nc, 0 To nr)
            'column headings
            TableS(0, 0) = "Slice"
            TableS(1, 0) = "x1" : TableS(2, 0) = "ZsL" : TableS(3, 0) = "ZtL"
            TableS(4, 0) = "x2" : TableS(5, 0) = "ZsR" : TableS(6, 0) = "ZtR" : TableS(7, 0) = "DL"
            TableS(8, 0) = "an" : TableS(9, 0) = "Fr" : TableS(10, 0) = "c" : TableS(11, 0) = "Wn"
            TableS(12, 0) = "ubL" : TableS(13, 0) = "ubR" : TableS(14, 0) = "tBase" : TableS(15, 0) = "Nr"
            TableS(16, 0) = "EiL" : TableS(17, 0) = "EiR" : TableS(18, 0) = "TL" : TableS(19, 0) = "TR"
            TableS(20, 0) = "UbF"
            'column units
            TableS(0, 1) = "No."
            ' Columns 8 and 9 show angles that are stored in radians and converted to degrees
            ' further down, so their unit is "deg".
            TableS(8, 1) = "deg" : TableS(9, 1) = "deg"
            For N = 1 To 7
                TableS(N, 1) = DS.ProjectInfo.UnitL
            Next N
            TableS(10, 1) = DS.ProjectInfo.UnitS
            ' Columns 11 to 20 first get force per length. Columns 12 and 13 are then overwritten
            ' with the same unit as column 10 (c), because they hold ubL and ubR.
            For N = 11 To 20
                TableS(N, 1) = DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL
            Next N
            TableS(12, 1) = DS.ProjectInfo.UnitS
            TableS(13, 1) = DS.ProjectInfo.UnitS
            'add one row for each slice
            Dim N1 As Integer = 2
            Dim S As Integer, S2 As Integer
            For S = nn1 To nn2
                S2 += 1
                ' With Option Strict Off, each number is turned into text when it is assigned to
                ' the String cell, so the shown decimal separator follows the current culture.
                TableS(0, N1) = S
                TableS(1, N1) = Round(SL.Slices(S).Xs1, 2)
                TableS(2, N1) = Round(SL.Slices(S).Zs1, 2)
                TableS(3, N1) = Round(SL.Slices(S).ZT1, 2)
                TableS(4, N1) = Round(SL.Slices(S).Xs2, 2)
                TableS(5, N1) = Round(SL.Slices(S).Zs2, 2)
                TableS(6, N1) = Round(SL.Slices(S).ZT2, 2)
                TableS(7, N1) = Round(SL.Slices(S).L, 2)
                ' The angle an is converted from radians to degrees. For example, 0.5236 rad gives
                ' 0.5236 × 180 / π ≈ 30.0, which is then rounded to 2 places.
                TableS(8, N1) = Round((SL.Slices(S).an) * 180 / PI, 2)
                TableS(9, N1) = Round((SL.Slices(S).FR) * 180 / PI, 2)
                TableS(10, N1) = Round(SL.Slices(S).c, 2)
                ' Force and pressure columns are rounded to 1 decimal place, while geometry, angle
                ' and c columns keep 2.
                TableS(11, N1) = Round(SL.Slices(S).Wn, 1)
                TableS(12, N1) = Round(SL.Slices(S).ubL, 1)
                TableS(13, N1) = Round(SL.Slices(S).ubR, 1)
                TableS(14, N1) = Round(SL.Slices(S).tB, 1)
                TableS(15, N1) = Round(SL.Slices(S).N, 1)
                TableS(16, N1) = Round(SL.Slices(S).EiL, 1)
                TableS(17, N1) = Round(SL.Slices(S).EiR, 1)
                TableS(18, N1) = Round(SL.Slices(S).TL, 1)
                TableS(19, N1) = Round(SL.Slices(S).TR, 1)
                TableS(20, N1) = Round(SL.Slices(S).UbF, 1)
                N1 = N1 + 1
            Next S
            ' Column 0 is skipped. Any other cell still empty, such as a unit cell whose unit
            ' string in DS.ProjectInfo is blank, is filled with "N/CC" so that no cell shows as
            ' blank.
            For N1 = 1 To nc
                For N2 = 0 To nr
                    If TableS(N1, N2) = "" Then TableS(N1, N2) = "N/CC"
                Next N2
            Next N1
        End Function
        ''' <summary>
        ''' Returns the load factor for line load MyL at stage MyN1 and appends a trace of how it
        ''' was chosen to EchoString. Xcheck and Zcheck give the reference point for the direction
        ''' tests, and DR_Side gives the excavation side.
        ''' </summary>
        Public Function LoadFactorSlope_LineLoad(ByRef MyN1 As Integer, ByRef MyL As LineLoad, ByRef MyIndex As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef SoilCode_Use As Boolean, _
                                                 ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, _
                                                 ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef Xcheck As Double, ByRef Zcheck As Double) As Double
            Dim StandardFactor1 As Double
            Dim MyEchoString As String = ""
            Dim LoadComboIndex As Integer = -1
            Dim LoadFactorFavorable As Double = 1, LoadFactorUnFavorable As Double = 1, LoadFactor As Double
            Dim NLoadCases As Integer
            Dim AutoSelection As Boolean = True
            ' The stage index is capped at the last stage the load defines. For example, MyN1 = 5
            ' with IsActive upper bound 3 gives ME = 3, so the load's stage-3 values are used.
            Dim [ME] As Integer = Min(MyN1, MyL.IsActive.GetUpperBound(0))
            Dim MyLoadTypeDescribe As String = LoadType.LoadType_Describe(MyL.Type)
            MyEchoString = MyEchoString & vbCrLf
            MyEchoString = MyEchoString & "* Stage: " & MyN1 & ", examine Line load " & MyIndex & " at Elev. " & Round(MyL.Z([ME]), 3) & ", Px = " & Round(MyL.Px([ME]), 3) & _
                ", Pz= " & Round(MyL.Pz([ME]), 3) & vbCrLf
            If SoilCode_Use Then
                ' SetSoilCaseLoadFactors returns both factors through its ByRef arguments. Without
                ' a soil code, the unfavorable factor is 1 and the favorable factor keeps its
                ' starting value of 1, so either choice gives 1.
                SetSoilCaseLoadFactors(MyL.Type, tempUserCode.S(SoilCase1), LoadFactorUnFavorable, LoadFactorFavorable, False, False) 'will return the unfavorable and favorable load factors
            Else
                LoadFactorUnFavorable = 1
            End If
            ' The unfavorable factor is the default, so it stays in force whenever none of the
            ' branches below assigns LoadFactor.
            LoadFactor = LoadFactorUnFavorable
            'Following procedure modifies the factors of LoadCombo if it exists and the load is included:
            If DS.UseLoadCombination And DS.LoadCombinationIndex >= 0 Then
                Try
                    NLoadCases = LoadCombinations.GetUpperBound(0)
                    LoadComboIndex = DS.LoadCombinationIndex
                    If LoadComboIndex > NLoadCases Then
                        MyEchoString = MyEchoString & "* Load combination " & DS.LoadCombinationIndex & " does not exist, combinations available are " & NLoadCases & vbCrLf
                        MyEchoString = MyEchoString & "* Normal load factors used, with automatic selection." & vbCrLf
                    ElseIf LoadCombinations(LoadComboIndex).LineLoadFactors(MyIndex).Behave = -1 Then
                        LoadFactor = 0
                        MyEchoString = MyEchoString & "*Load is ignored in load combination " & LoadComboIndex & ". LF= 0" & vbCrLf
                        AutoSelection = False
                    ElseIf LoadCombinations(LoadComboIndex).LineLoadFactors(MyIndex).Behave = 0 Then
                        LoadFactor = LoadFactorUnFavorable
                        MyEchoString = MyEchoString & "* Load is treated as unfavorable" & MyLoadTypeDescribe & " in load combination " & LoadComboIndex & ". LF= " & LoadFactor & vbCrLf
                        AutoSelection = False
                    ElseIf LoadCombinations(LoadComboIndex).LineLoadFactors(MyIndex).Behave = 1 Then
                        LoadFactor = LoadFactorFavorable
                        MyEchoString = MyEchoString & "* Load is treated as favorable " & MyLoadTypeDescribe & " in load combination " & LoadComboIndex & ". LF= " & LoadFactor & vbCrLf
                        AutoSelection = False
                    ElseIf LoadCombinations(LoadComboIndex).LineLoadFactors(MyIndex).Behave = 2 Then
                        MyEchoString = MyEchoString & "* Load is treated automatically in load combination " & LoadComboIndex & "." & vbCrLf
                    End If
                Catch ex As Exception
                    ' Any exception in this block is reported as a missing combination. This
                    ' includes a MyIndex beyond that combination's LineLoadFactors or an undefined
                    ' LoadCombinations array. The automatic rules then run unless a branch had
                    ' already switched them off.
                    MyEchoString = MyEchoString & "* Load combination " & DS.LoadCombinationIndex & " does not exist." & vbCrLf
                    MyEchoString = MyEchoString & "* Normal load factors used, with automatic selection." & vbCrLf
                End Try
            End If
            If AutoSelection Then
                ' Loads on a wall, or loads with no vertical component, are judged by the sign of
                ' Px relative to the excavation side. A DR_Side of zero or less is treated as
                ' excavation on the right.
                If MyL.IsOnWall OrElse MyL.Pz([ME]) = 0 Then
                    If MyL.IsOnWall Then MyEchoString = MyEchoString & "* load is on wall" & vbCrLf
                    'LOAD POINT OR LINE LOADS ON VERTICAL WALL
                    If DR_Side <= 0 Then
                        'excavation on right
                        If MyL.Px([ME]) >= 0 Then
                            LoadFactor = LoadFactorUnFavorable
                            MyEchoString = MyEchoString & "* Auto Procedure: Excavation on the right, load is pushing to the right. Load is treated as unfavorable" & MyLoadTypeDescribe & " LF=" & LoadFactor & vbCrLf
                        ElseIf MyL.Px([ME]) < 0 Then
                            LoadFactor = LoadFactorFavorable
                            MyEchoString = MyEchoString & "* Auto Procedure: Excavation on the right, load is pushing to the left. Load is treated as favorable" & MyLoadTypeDescribe & " LF=" & LoadFactor & vbCrLf
                        End If
                    Else
                        'excavation on left
                        If MyL.Px([ME]) > 0 Then
                            LoadFactor = LoadFactorFavorable
                            MyEchoString = MyEchoString & "* Auto Procedure: Excavation on the left, load is pushing to the left. Load is treated as favorable" & MyLoadTypeDescribe & " LF=" & LoadFactor & vbCrLf
                        ElseIf MyL.Px([ME]) < 0 Then
                            LoadFactor = LoadFactorUnFavorable
                            MyEchoString = MyEchoString & "* Auto Procedure: Excavation on the left, load is pushing to the right. Load is treated as unfavorable" & MyLoadTypeDescribe & " LF=" & LoadFactor & vbCrLf
                        End If
                    End If
                Else
                    ' A purely vertical load (Px = 0) is judged by its position instead. A load at
                    ' or left of Xcheck counts as unfavorable when the excavation is on the right
                    ' and as favorable when it is on the left, and the reverse holds for a load to
                    ' the right.
                    If MyL.Px([ME]) = 0 Then
                        'line load perpendicular to wall
                        Dim Xch As Double = Xcheck
                        If DR_Side <= 0 Then
                            'excavation on right might involve rotational components - check for behavior on wall direction or rest of slope
                            If MyL.X <= Xch Then
                                LoadFactor = LoadFactorUnFavorable
                                MyEchoString = MyEchoString & "* Auto Procedure: Excavation on the right, load is on left side. Load is treated as unfavorable" & MyLoadTypeDescribe & " LF=" & LoadFactor & vbCrLf
                            Else
                                LoadFactor = LoadFactorFavorable
                                MyEchoString = MyEchoString & "* Auto Procedure: Excavation on the right, load is on right. Load is treated as favorable" & MyLoadTypeDescribe & " LF=" & LoadFactor & vbCrLf
                            End If
                        Else
                            'excavation on left might involve rotational components
                            If MyL.X <= Xch Then
                                LoadFactor = LoadFactorFavorable
                                MyEchoString = MyEchoString & "* Auto Procedure: Excavation on the left, load is on left side. Load is treated as favorable" & MyLoadTypeDescribe & " LF=" & LoadFactor & vbCrLf
                            Else
                                LoadFactor = LoadFactorUnFavorable
                                MyEchoString = MyEchoString & "* Auto Procedure: Excavation on the left, load is on right side. Load is treated as unfavorable" & MyLoadTypeDescribe & " LF=" & LoadFactor & vbCrLf
                            End If
                        End If

                    Else
                        ' The dot product of the vector from the load to the check point and the
                        ' load vector is multiplied by DR_Side, and a value of zero or less counts
                        ' as unfavorable. For example, with Xcheck = 10, Zcheck = 0, X = 4, Z = 2,
                        ' Px = 5 and Pz = -20: 6×5 + (-2)(-20) = 70. DR_Side = 1 then gives
                        ' favorable, DR_Side = -1 gives -70 (unfavorable), and DR_Side = 0 gives 0
                        ' (unfavorable).
                        Dim prodP As Double = (Xcheck - MyL.X) * MyL.Px([ME]) + (Zcheck - MyL.Z([ME])) * MyL.Pz([ME]) 'based on Px and Pz components, considers elevations as well
                        prodP = prodP * DR_Side
                        If prodP <= 0 Then
                            LoadFactor = LoadFactorUnFavorable 'normal load factor for active loads

                        Else
                            LoadFactor = LoadFactorFavorable 'load factor for favorable loads
                        End If
                    End If
                End If
            End If


            ' Dividing by StandardFactor expresses the factor relative to a base factor. For
            ' example, 1.5 / 1.35 ≈ 1.111, and a factor equal to the standard gives exactly 1.
            If UseStandardFactorB Then
                StandardFactor1 = LoadFactor
                LoadFactor = LoadFactor / StandardFactor
                MyEchoString = MyEchoString & "* Load factors standardized by LF= LFbase / LFstandard = " & Round(StandardFactor1, 3) & "/" & Round(StandardFactor, 3) & "= " & Round(LoadFactor, 3) & vbCrLf
            End If

            MyEchoString = MyEchoString & "***** END determination of load factors for line load " & MyIndex & vbCrLf
            MyEchoString = MyEchoString & vbCrLf
            ' The local trace is added to the end of the caller's EchoString, so repeated calls
            ' build up one log in order of the calls.
            EchoString = EchoString & MyEchoString
            LoadFactorSlope_LineLoad = LoadFactor
        End Function
    End Class
End Module
