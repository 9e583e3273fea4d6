' Works out a single load factor for one load acting on a slope sliding surface, with one function
' per load kind: strip surcharge, footing, building and uniform area surcharge. Each function
' follows the same sequence. It takes a base pair of factors (1.0 by default, or values from the
' soil code case). A selected load combination may then force the load to be ignored, given the
' first factor, or given the second factor. Otherwise a geometric test against the check point
' (Xcheck, Zcheck) and the side sign DR_Side picks one of the pair. The result may be divided by
' StandardFactor, and a trace of every choice is appended to the caller's EchoString.
Imports System.Math

Partial Module MOD_SlopeStabl

Partial Public Class SlidingSurface

    ''' <summary>
    ''' Side sign for the sliding surface. The functions below take their own DR_Side parameter of
    ''' the same name, which hides this field inside them; in each of them &lt;= 0 and &gt; 0 lead
    ''' to opposite branches.
    ''' </summary>
    Public DR_Side As Integer

    '=====================
    ' surcharge
    '====================

    '-------------------------------------------------------------------------------
    '  Determine load factor, strip surcharge load
    '-------------------------------------------------------------------------------
    Public Function LoadFactorSlope_StripSurcharge(ByRef MyN1 As Integer,
                                                   ByRef MyL As Surcharge,
                                                   ByRef MyIndex As Integer,
                                                   ByRef UseSoilCode As Boolean,
                                                   ByRef DS As DesignSection,
                                                   ByRef tempUserCode As General_SoilCode,
                                                   ByRef SoilCase1 As Integer,
                                                   ByRef EchoString As String,
                                                   ByRef DR_Side As Integer,
                                                   ByRef UseStandardFactorB As Boolean,
                                                   ByRef StandardFactor As Double,
                                                   ByRef Xcheck As Double,
                                                   ByRef Zcheck As Double) As Double

        ' Value1 is the first factor of the pair and LF_pile_unfavor the second; every branch
        ' below sets the returned LF_pile_favor to one of these two, or to 0 when the load is
        ' ignored.
        Dim Value1 As Double = 1.0#
        Dim MyComment, LoadString As String
        Dim MyLoadClass As Integer = -1
        Dim LF_pile_unfavor As Double = 1.0#
        Dim LF_pile_favor As Double = 1.0#

        Dim tempValue As Double

        ' Clamps the stage number to the last stage the load has data for, so a later stage reuses
        ' the last stored values. It is not clamped from below, so MyN1 must be non-negative or
        ' the array reads below fail outside the Try.
        Dim InfinityIndex As Integer = System.Math.Min(MyN1, MyL.Q.Count - 1)

        ' The text describing the load type is only used in the trace messages, not in any factor
        ' choice.
        LoadString = LoadType.LoadType_Describe(MyL.Type)
        ' to be used on areadata, surcharge data etc, where item.LoadFaktor is used

        If Not OptionIgnoreParatieCommentsB Then
            ' The trace lists both end points of the strip, each with elevation, x and the qx and
            ' qz intensities for the clamped stage. It is built only when Paratie comments are not
            ' suppressed, and the same rule holds for every message in this function.
            MyComment &=
                "* Stage: " & MyN1 &
                ", examine surcharge load " & MyIndex &
                " 1st point at Elev. " & Math.Round(MyL.z(0, InfinityIndex), 3) &
                ", x= " & Math.Round(MyL.x(0), 3) &
                ", qx = " & Math.Round(MyL.Qx(0, InfinityIndex), 3) &
                ", qz= " & Math.Round(MyL.Qz(0, InfinityIndex), 3) & vbNewLine
            MyComment &=
                "*                                   2nd point at Elev. " &
                Math.Round(MyL.z(1, InfinityIndex), 3) &
                ", x= " & Math.Round(MyL.x(1), 3) &
                ", qx = " & Math.Round(MyL.Qx(1, InfinityIndex), 3) &
                ", qz= " & Math.Round(MyL.Qz(1, InfinityIndex), 3) & vbNewLine
        End If

        Value1 = 1.0#
        ' With a soil code, the load type and the chosen soil case are passed together with Value1
        ' and LF_pile_unfavor, and the later branches choose between these two variables. Without
        ' a soil code, both stay at 1.0, so every non-ignored outcome gives 1.0 before
        ' standardizing.
        If UseSoilCode Then
            SetSoilCaseLoadFactors(MyL.Type, tempUserCode.S(SoilCase1), Value1, LF_pile_unfavor, False, False)
        Else
            ' use normal procedure
        End If

        ' Default result if neither the load combination nor the automatic test changes it.
        LF_pile_favor = Value1

        ' A combination is consulted only when it is enabled and its index is non-negative; a
        ' negative index goes straight to the automatic procedure.
        If DS.UseLoadCombination And DS.LoadCombinationIndex >= 0 Then
            ' check if index exists
            Try
                ' Any exception here, for example a missing combination array or a surcharge index
                ' past the end of SurchargeFactors, lands in the Catch. It is logged there and
                ' control then falls through to the automatic procedure.
                Dim Temp = LoadCombinations.GetUpperBound(0)
                MyLoadClass = DS.LoadCombinationIndex
                ' An index above the upper bound is logged and no Behave code is read; execution
                ' then continues into the automatic procedure below.
                If MyLoadClass > temp Then
                    If Not OptionIgnoreParatieCommentsB Then
                        MyComment &= "* Load combination " & DS.LoadCombinationIndex & " does not exist, combinations available are " & temp & vbNewLine
                        MyComment &= "* Normal load factors used, with automatic selection." & vbNewLine
                    End If
                Else
                    ' Behave codes: -1 ignores the load (factor 0), 0 forces Value1, 1 forces
                    ' LF_pile_unfavor, and each of these jumps past the automatic procedure. Code
                    ' 2, like any other value, falls through to it.
                    Select Case LoadCombinations(MyLoadClass).SurchargeFactors(MyIndex).Behave
                        Case -1
                            LF_pile_favor = 0.0#
                            If Not OptionIgnoreParatieCommentsB Then
                                MyComment &= "*Load is ignored in load combination " & MyLoadClass & ". LF= " & LF_pile_favor & vbNewLine
                            End If
                            GoTo line222
                        Case 0
                            LF_pile_favor = Value1
                            If Not OptionIgnoreParatieCommentsB Then
                                MyComment &= "* Load is treated as unfavorable" & LoadString & " in load combination " & MyLoadClass & ". LF= " & LF_pile_favor & vbNewLine
                            End If
                            GoTo line222
                        Case 1
                            LF_pile_favor = LF_pile_unfavor
                            If Not OptionIgnoreParatieCommentsB Then
                                MyComment &= "* Load is treated as favorable " & LoadString & " in load combination " & MyLoadClass & ". LF= " & LF_pile_favor & vbNewLine
                            End If
                            GoTo line222
                        Case 2
                            If Not OptionIgnoreParatieCommentsB Then
                                MyComment &= "* Load is treated automatically in load combination " & MyLoadClass & "." & vbNewLine
                            End If
                    End Select
                End If
            Catch ex As Exception
                If Not OptionIgnoreParatieCommentsB Then
                    MyComment &= "* Load combination " & DS.LoadCombinationIndex & " does not exist." & vbNewLine
                    MyComment &= "* Normal load factors used, with automatic selection." & vbNewLine
                End If

            End Try

        End If

line111:

        ' Loads placed on the wall are judged only by the sum of the horizontal intensities at the
        ' two points. For example, qx values of 3 and -5 sum to -2, which counts as pushing to the
        ' left.
        If MyL.IsOnWall Then
            ' wall load
            tempValue = MyL.Qx(0, InfinityIndex) + MyL.Qx(1, InfinityIndex)
            ' The sign test differs by side. A sum of exactly 0 gets Value1 on both sides, because
            ' the left-side test uses >= 0 while the right-side test needs a sum > 0 to pick
            ' LF_pile_unfavor.
            If DR_Side <= 0 Then
                '   on left side
                '   A negative Wx is in the direction of increasing x. 
                '   Increasing Wx values to the right of the wall, must be treated unfavorable
                If tempValue >= 0.0# Then
                    ' pushing to the right, treat unfavorable
                    LF_pile_favor = Value1
                    If Not OptionIgnoreParatieCommentsB Then
                        MyComment &= "* Auto Procedure: Excavation on the right, load is pushing to the right. Load is treated as unfavorable" & LoadString & " LF=" & LF_pile_favor & vbNewLine
                    End If
                Else
                    ' pushing to the left, treat favorable
                    LF_pile_favor = LF_pile_unfavor
                    If Not OptionIgnoreParatieCommentsB Then
                        MyComment &= "* Auto Procedure: Excavation on the right, load is pushing to the left. Load is treated as favorable" & LoadString & " LF=" & LF_pile_favor & vbNewLine
                    End If
                End If
            Else
                '   on right side.
                '   A positive Wx is in the direction of increasing x. 
                '   Increasing Wx values to right of wall, are favorable.
                If tempValue > 0.0# Then
                    ' treat favorable
                    LF_pile_favor = LF_pile_unfavor
                    If Not OptionIgnoreParatieCommentsB Then
                        MyComment &= "* Auto Procedure: Excavation on the left, load is pushing to the left. Load is treated as favorable" & LoadString & " LF=" & LF_pile_favor & vbNewLine
                    End If
                Else
                    ' treat unfavorable
                    LF_pile_favor = Value1
                    If Not OptionIgnoreParatieCommentsB Then
                        MyComment &= "* Auto Procedure: Excavation on the left, load is pushing to the right. Load is treated as unfavorable" & LoadString & " LF=" & LF_pile_favor & vbNewLine
                    End If
                End If
            End If
        Else
            ' is not onwall
            ' find center of surcharge load
            Dim X_Line As Double
            Dim Z_Line As Double
            Dim Wx As Double = 0.0#
            Dim Wz As Double = 0.0#
            Dim R_Slope As Double
            ' load is distributed on two points
            ' find Z and X position of center of load
            X_Line = (MyL.x(0) + MyL.x(1)) / 2
            Z_Line = (MyL.z(0, InfinityIndex) + MyL.z(1, InfinityIndex)) / 2
            Wx = (MyL.Qx(0, InfinityIndex) + MyL.Qx(1, InfinityIndex)) / 2
            Wz = (MyL.Qz(0, InfinityIndex) + MyL.Qz(1, InfinityIndex)) / 2
            '   R_slope < 0, the point is to the left of the slope.
            '   R_slope > 0, the point is to the right of the slope.
            ' To check if point is pushing outwards when right of slope, multiply result with dr_side.

            ' *** for direct resistance
            R_Slope = (Xcheck - X_Line) * Wz + (Zcheck - Z_Line) * Wx
            R_Slope = R_Slope * DR_Side
            ' A result of exactly 0 picks Value1. This happens, for example, when both mean
            ' intensities are zero or the load sits at the check point. DR_Side = 0 also always
            ' gives 0 here.
            If R_Slope <= 0.0# Then
                '   the point is pushing outwards on the ground behind wall
                LF_pile_favor = Value1
            Else
                ' straightout unfavorable
                LF_pile_favor = LF_pile_unfavor
            End If
        End If

line222:

        ' Standardizing divides whichever factor was chosen, including the 0 of an ignored load.
        ' For example, 1.35 / 1.35 = 1. A StandardFactor of 0 follows floating-point division and
        ' gives Infinity, or NaN for 0/0.
        If UseStandardFactorB Then
            tempValue = LF_pile_favor
            LF_pile_favor = tempValue / StandardFactor
            If Not OptionIgnoreParatieCommentsB Then
                MyComment &= "* Load factors standardized by LF= LFbase / LFstandard = " &
                    Math.Round(tempValue, 3) & "/" &
                    Math.Round(StandardFactor, 3) & "= " &
                    Math.Round(LF_pile_favor, 3) & vbNewLine
            End If
        End If

        If Not OptionIgnoreParatieCommentsB Then
            MyComment &= "***** END determination of load factors for strip surcharge load " & MyIndex & vbNewLine & vbNewLine
        End If

        ' EchoString is passed ByRef, so the trace accumulates in the caller's string across
        ' calls; it is the only parameter this function writes.
        EchoString &= MyComment

        Return LF_pile_favor

    End Function

    '-------------------------------------------------------------------------------
    '  Determine load factor, footing load
    '-------------------------------------------------------------------------------
    Public Function LoadFactorSlope_Footing(ByRef MyN1 As Integer, ByRef MyL As Footing,
                                            ByRef MyIndex As Integer,
                                            ByRef DS As DesignSection,
                                            ByRef UseSoilCode As Boolean,
                                            ByRef tempUserCode As General_SoilCode,
                                            ByRef SoilCase1 As Integer,
                                            ByRef EchoString As String,
                                            ByRef DR_Side As Integer,
                                            ByRef UseStandardFactorB As Boolean,
                                            ByRef StandardFactor As Double,
                                            ByRef Xcheck As Double,
                                            ByRef Zcheck As Double) As Double

        ' Same factor pair as the strip surcharge: Value1 and LF_pile_unfavor, with LF_pile_favor
        ' as the result. Unlike the strip surcharge, this function writes its trace whatever the
        ' comment option is set to.
        Dim Value1 As Double = 1.0#
        Dim MyComment As String
        Dim MyLoadClass As Integer = -1
        Dim LF_pile_unfavor As Double = 1.0#
        Dim LF_pile_favor As Double = 1.0#
        Dim NoValid As Integer
        Dim tempValue As Double

        ' The stage is clamped to the last index of the footing's IsActive array, and the load P
        ' is then read at that index. A negative MyN1 is not guarded.
        Dim InfinityIndex As Integer = System.Math.Min(MyN1, MyL.IsActive.GetUpperBound(0))

        MyComment &= vbNewLine
        MyComment &= "* Stage: " & MyN1 & ", examine footing " & MyIndex & ", name:" & MyL.Name &
            " at Elev. " & Math.Round(MyL.z, 3) &
            ", x = " & Math.Round(MyL.x, 3) &
            ", y = " & Math.Round(MyL.y, 3) &
            ", P= " & Math.Round(MyL.P(InfinityIndex), 3) & vbNewLine

        Value1 = 1.0#

        ' A footing always takes the permanent-load pair from the soil case: F_LP as Value1 and
        ' F_LPfavor as LF_pile_unfavor.
        If UseSoilCode Then
            Value1 = tempUserCode.S(SoilCase1).F_LP
            LF_pile_unfavor = tempUserCode.S(SoilCase1).F_LPfavor
        Else
            ' use normal procedure
            Value1 = 1.0#
        End If

        LF_pile_favor = Value1

        ' The combination lookup mirrors the strip surcharge, but reads FootingFactors with the
        ' footing index.
        If DS.UseLoadCombination And DS.LoadCombinationIndex >= 0 Then
            ' check if index exists
            Try
                Dim Temp = LoadCombinations.GetUpperBound(0)
                MyLoadClass = DS.LoadCombinationIndex
                ' Here a missing combination jumps explicitly to the automatic procedure, skipping
                ' the Behave lookup.
                If MyLoadClass > temp Then
                    MyComment &= "* Load combination " & DS.LoadCombinationIndex & " does not exist, combinations available are " & temp & vbNewLine
                    MyComment &= "* Normal load factors used, with automatic selection." & vbNewLine
                    GoTo line1111
                End If

                ' Behave -1, 0 and 1 fix the factor and skip the automatic test. Code 2, or any
                ' unlisted code, reaches line1111. An out-of-range footing index throws, which is
                ' logged in the Catch and then also reaches the automatic test.
                NoValid = LoadCombinations(MyLoadClass).FootingFactors(MyIndex).Behave
                Select Case NoValid
                    Case -1
                        LF_pile_favor = 0.0#
                        MyComment &= "*Footing load is ignored in load combination " & MyLoadClass & ". LF= " & LF_pile_favor & vbNewLine
                        GoTo line1112
                    Case 0
                        LF_pile_favor = Value1
                        MyComment &= "* Footing load is treated as unfavorable in load combination " & MyLoadClass & ". LF= " & LF_pile_favor & vbNewLine
                        GoTo line1112
                    Case 1
                        LF_pile_favor = LF_pile_unfavor
                        MyComment &= "* Footing load is treated as favorable  in load combination " & MyLoadClass & ". LF= " & LF_pile_favor & vbNewLine
                        GoTo line1112
                    Case 2
                        MyComment &= "* Footing load is treated automatically in load combination " & MyLoadClass & "." & vbNewLine
                End Select

            Catch ex As Exception
                MyComment &= "* Load combination " & DS.LoadCombinationIndex & " does not exist." & vbNewLine
                MyComment &= "* Normal load factors used, with automatic selection." & vbNewLine
            End Try
        End If
        ' automatic load factor

line1111:

        Dim R_Slope As Double
        ' The footing is reduced to its horizontal offset from the check point, scaled by its
        ' vertical load. Only the sign matters: Xcheck=0, x=-3, P=100 gives 300. With DR_Side=1
        ' that is 300 and LF_pile_unfavor is chosen; with DR_Side=-1 it is -300 and Value1 is
        ' chosen.
        tempValue = (Xcheck - MyL.x) * MyL.P(InfinityIndex)
        R_Slope = tempValue * DR_Side
        ' Zero, from P = 0, from a footing exactly at Xcheck, or from DR_Side = 0, selects Value1.
        If R_Slope <= 0.0# Then
            '   the point is pushing outwards on the ground behind wall
            LF_pile_favor = Value1
        Else
            ' straightout unfavorable
            LF_pile_favor = LF_pile_unfavor
        End If

line1112:
        ' Same standardization as for the strip surcharge: the chosen factor, including 0, is
        ' divided by StandardFactor.
        If UseStandardFactorB Then
            tempValue = LF_pile_favor
            LF_pile_favor /= StandardFactor
            MyComment &= "* Load factors standardized by LF= LFbase / LFstandard = " &
                    Math.Round(tempValue, 3) & "/" &
                    Math.Round(StandardFactor, 3) & "= " &
                    Math.Round(LF_pile_favor, 3) & vbNewLine
        End If

        MyComment &= "***** END determination of load factors for line load " & MyIndex & vbNewLine & vbNewLine

        ' The accumulated trace goes to the caller's EchoString, which is the only parameter
        ' written.
        EchoString &= MyComment

        Return LF_pile_favor

    End Function
    '-------------------------------------------------------------------------------
    '  load factor, building load
    '-------------------------------------------------------------------------------
    Public Function LoadFactorSlope_Building(ByRef MyN1 As Integer, ByRef MyL As Building,
                                             ByRef MyIndex As Integer,
                                             ByRef DS As DesignSection,
                                             ByRef UseSoilCode As Boolean,
                                             ByRef tempUserCode As General_SoilCode,
                                             ByRef SoilCase1 As Integer,
                                             ByRef EchoString As String,
                                             ByRef DR_Side As Integer,
                                             ByRef UseStandardFactorB As Boolean,
                                             ByRef StandardFactor As Double,
                                             ByRef Xcheck As Double) As Double

        ' Same factor variables as the other functions. The building is always treated as a
        ' permanent load, which is why LoadString is fixed below.
        Dim Value1 As Double = 1.0#
        Dim MyComment As String
        Dim MyLoadClass As Integer = -1
        Dim LF_pile_unfavor As Double = 1.0#
        Dim LF_pile_favor As Double = 1.0#
        Dim NoValid As Integer
        Dim tempValue As Double

        ' The clamped stage index is only computed here. Unlike the footing function, no value in
        ' this function reads it.
        Dim InfinityIndex As Integer = System.Math.Min(MyN1, MyL.IsActive.GetUpperBound(0))
        MyComment &= vbNewLine
        MyComment &= "* Stage: " & MyN1 & ", Examine building" & MyIndex & ", name:" & MyL.Name & vbNewLine

        Dim GetUpper As Integer
        Dim FirstX As Double
        Dim LoadString As String = " permanent load"

        Value1 = 1.0#
        ' A building uses the permanent-load pair F_LP and F_LPfavor from the soil case, or 1.0
        ' for both without a soil code.
        If UseSoilCode Then
            Value1 = tempUserCode.S(SoilCase1).F_LP
            LF_pile_unfavor = tempUserCode.S(SoilCase1).F_LPfavor
        Else
            ' use normal procedure
            Value1 = 1.0#
        End If
        LF_pile_favor = Value1

        ' The combination lookup reads BuildingFactors with this building's index and uses the
        ' same Behave codes as the other load kinds.
        If DS.UseLoadCombination And DS.LoadCombinationIndex >= 0 Then
            ' check if index exists
            Try
                GetUpper = LoadCombinations.GetUpperBound(0)
                MyLoadClass = DS.LoadCombinationIndex
                ' An index beyond the combinations array is logged, and control goes straight to
                ' the automatic side test.
                If MyLoadClass > GetUpper Then
                    MyComment &= "* Load combination " & DS.LoadCombinationIndex & " does not exist, combinations available are " & GetUpper & vbNewLine
                    MyComment &= "* Normal load factors used, with automatic selection." & vbNewLine
                    GoTo line1111
                End If

                ' Codes -1, 0 and 1 end at line1112 with 0, Value1 or LF_pile_unfavor. Other
                ' codes, and any exception from a bad index, fall through to the side test.
                NoValid = LoadCombinations(MyLoadClass).BuildingFactors(MyIndex).Behave
                Select Case NoValid
                    Case -1
                        LF_pile_favor = 0.0#
                        MyComment &= "*Building load is ignored in load combination " & MyLoadClass & ". LF= " & LF_pile_favor & vbNewLine
                        GoTo line1112
                    Case 0
                        LF_pile_favor = Value1
                        MyComment &= "* Building load is treated as unfavorable in load combination " & MyLoadClass & ". LF= " & LF_pile_favor & vbNewLine
                        GoTo line1112
                    Case 1
                        LF_pile_favor = LF_pile_unfavor
                        MyComment &= "* Building load is treated as favorable  in load combination " & MyLoadClass & ". LF= " & LF_pile_favor & vbNewLine
                        GoTo line1112
                    Case 2
                        MyComment &= "* Building load is treated automatically in load combination " & MyLoadClass & "." & vbNewLine
                End Select

            Catch ex As Exception
                MyComment &= "* Load combination " & DS.LoadCombinationIndex & " does not exist." & vbNewLine
                MyComment &= "* Normal load factors used, with automatic selection." & vbNewLine
            End Try
        End If
        ' automatic load factor

line1111:
        ' The automatic test uses only the building's X0 against Xcheck. The vertical position and
        ' any load magnitude play no part.
        FirstX = Xcheck

        ' For DR_Side <= 0, a building at or left of the check point gets Value1 and one to the
        ' right gets LF_pile_unfavor. For DR_Side > 0 the choice is mirrored. X0 equal to Xcheck
        ' counts as left in both cases, so with X0=Xcheck=2 and DR_Side=1 the result is
        ' LF_pile_unfavor.
        If DR_Side <= 0 Then
            '   excavation on the right
            If MyL.X0 <= FirstX Then
                ' building on the left, treat unfavorable
                LF_pile_favor = Value1
                MyComment &= "* Auto Procedure: Excavation on the right, building is on left side. Load is treated as unfavorable" & LoadString & " LF=" & LF_pile_favor & vbNewLine
            Else
                ' building on the right, treat favorable
                LF_pile_favor = LF_pile_unfavor
                MyComment &= "* Auto Procedure: Excavation on the right, building is on right. Load is treated as favorable" & LoadString & " LF=" & LF_pile_favor & vbNewLine
            End If
        Else
            '   excavation on the left
            If MyL.X0 <= FirstX Then
                ' building on the left, treat favorable
                LF_pile_favor = LF_pile_unfavor
                MyComment &= "* Auto Procedure: Excavation on the left, building is on left side. Load is treated as favorable" & LoadString & " LF=" & LF_pile_favor & vbNewLine
            Else
                ' building on the right, treat unfavorable
                LF_pile_favor = Value1
                MyComment &= "* Auto Procedure: Excavation on the left, building is on right side. Load is treated as unfavorable" & LoadString & " LF=" & LF_pile_favor & vbNewLine
            End If
        End If

line1112:
        ' Standardization divides the chosen factor by StandardFactor and logs the before and
        ' after values rounded to three decimals.
        If UseStandardFactorB Then
            tempValue = LF_pile_favor
            LF_pile_favor /= StandardFactor
            MyComment &= "* Load factors standardized by LF= LFbase / LFstandard = " &
                    Math.Round(tempValue, 3) & "/" &
                    Math.Round(StandardFactor, 3) & "= " &
                    Math.Round(LF_pile_favor, 3) & vbNewLine
        End If

        MyComment &= "***** END determination of load factors for line load " & MyIndex & vbNewLine & vbNewLine

        ' The building trace is appended to the caller's EchoString; no other argument is changed.
        EchoString &= MyComment

        Return LF_pile_favor

    End Function

    '-------------------------------------------------------------------------------
    '  load factor, uniform area surcharge load
    '-------------------------------------------------------------------------------
    Public Function LoadFactorSlope_UniformAreaSurcharge(ByRef MyN1 As Integer,
                                                         ByRef MyL As UniformAreaSurcharge,
                                                         ByRef MyIndex As Integer,
                                                         ByRef DS As DesignSection,
                                                         ByRef UseSoilCode As Boolean,
                                                         ByRef tempUserCode As General_SoilCode,
                                                         ByRef SoilCase1 As Integer,
                                                         ByRef EchoString As String,
                                                         ByRef DR_Side As Integer,
                                                         ByRef UseStandardFactorB As Boolean,
                                                         ByRef StandardFactor As Double,
                                                         ByRef Xcheck As Double) As Double

        ' Same variables as the other functions. Here LoadString also depends on whether the area
        ' load is permanent, and that choice drives the soil-code factors.
        Dim Value1 As Double = 1.0#
        Dim MyComment As String
        Dim MyLoadClass As Integer = -1
        Dim LF_pile_unfavor As Double = 1.0#
        Dim LF_pile_favor As Double = 1.0#
        Dim NoValid As Integer
        Dim tempValue As Double

        ' The stage is clamped to the last IsActive index, and the elevation and qZ in the trace
        ' are read at that index.
        Dim InfinityIndex As Integer = System.Math.Min(MyN1, MyL.IsActive.GetUpperBound(0))
        Dim GetUpper As Integer
        Dim FirstX As Double
        Dim LoadString As String
        If MyL.IsPerm Then
            LoadString = " permanent load"
        Else
            LoadString = " variable load"
        End If

        MyComment &= vbNewLine
        MyComment &= "* Stage: " & MyN1 & ", Examine uniform area surcharge " & MyIndex &
            " at Elev. " & Math.Round(MyL.Z(InfinityIndex), 3) &
            ", q= " & Math.Round(MyL.qZ(InfinityIndex), 3) & vbNewLine

        Value1 = 1.0#
        ' A variable area load takes F_LV and F_LVfavor from the soil case, and a permanent one
        ' takes F_LP and F_LPfavor. Without a soil code both factors stay 1.0.
        If UseSoilCode Then
            If Not MyL.IsPerm Then
                Value1 = tempUserCode.S(SoilCase1).F_LV
                LF_pile_unfavor = tempUserCode.S(SoilCase1).F_LVfavor
            Else
                Value1 = tempUserCode.S(SoilCase1).F_LP
                LF_pile_unfavor = tempUserCode.S(SoilCase1).F_LPfavor
            End If
        Else
            ' use normal procedure
            Value1 = 1.0#
        End If
        LF_pile_favor = Value1

        ' The combination lookup reads AreaLoads with this load's index; the Behave codes are
        ' handled as for the other loads.
        If DS.UseLoadCombination And DS.LoadCombinationIndex >= 0 Then
            ' check if index exists
            Try
                GetUpper = LoadCombinations.GetUpperBound(0)
                MyLoadClass = DS.LoadCombinationIndex
                ' A missing combination is logged, and control jumps to the automatic side test.
                If MyLoadClass > GetUpper Then
                    MyComment &= "* Load combination " & DS.LoadCombinationIndex & " does not exist, combinations available are " & GetUpper & vbNewLine
                    MyComment &= "* Normal load factors used, with automatic selection." & vbNewLine
                    GoTo line1111
                End If

                ' Codes -1, 0 and 1 fix the factor and skip the side test. Code 2, unlisted codes
                ' and a bad AreaLoads index all end in the side test.
                NoValid = LoadCombinations(MyLoadClass).AreaLoads(MyIndex).Behave
                Select Case NoValid
                    Case -1
                        LF_pile_favor = 0.0#
                        MyComment &= "*Load is ignored in load combination " & MyLoadClass & ". LF= " & LF_pile_favor & vbNewLine
                        GoTo line1112
                    Case 0
                        LF_pile_favor = Value1
                        MyComment &= "* Load is treated as unfavorable" & LoadString & " in load combination " & MyLoadClass & ". LF= " & LF_pile_favor & vbNewLine
                        GoTo line1112
                    Case 1
                        LF_pile_favor = LF_pile_unfavor
                        MyComment &= "* Load is treated as favorable " & LoadString & " in load combination " & MyLoadClass & ". LF= " & LF_pile_favor & vbNewLine
                        GoTo line1112
                    Case 2
                        MyComment &= "* Load is treated automatically in load combination " & MyLoadClass & "." & vbNewLine
                End Select

            Catch ex As Exception
                MyComment &= "* Load combination " & DS.LoadCombinationIndex & " does not exist." & vbNewLine
                MyComment &= "* Normal load factors used, with automatic selection." & vbNewLine
            End Try
        End If
        ' automatic load factor

line1111:

        ' Only the first x coordinate, X(0), of the area load is compared with Xcheck. An area
        ' that starts left of the check point counts as left, however far it extends.
        FirstX = Xcheck

        ' The rule matches the building test. For DR_Side <= 0, left or equal gives Value1 and
        ' right gives LF_pile_unfavor; for DR_Side > 0 the choice is mirrored. For example,
        ' X(0)=-1, Xcheck=0, DR_Side=-1 gives Value1.
        If DR_Side <= 0 Then
            '   excavation on the right
            If MyL.X(0) <= FirstX Then
                ' area load on the left, treat unfavorable
                LF_pile_favor = Value1
                MyComment &= "* Auto Procedure: Excavation on the right, area load is on left side. Load is treated as unfavorable" & LoadString & " LF=" & LF_pile_favor & vbNewLine
            Else
                ' area load on the right, treat favorable
                LF_pile_favor = LF_pile_unfavor
                MyComment &= "* Auto Procedure: Excavation on the right, area load is on right. Load is treated as favorable" & LoadString & " LF=" & LF_pile_favor & vbNewLine
            End If
        Else
            '   excavation on the left
            If MyL.X(0) <= FirstX Then
                ' area load on the left, treat favorable
                LF_pile_favor = LF_pile_unfavor
                MyComment &= "* Auto Procedure: Excavation on the left, area load is on left side. Load is treated as favorable" & LoadString & " LF=" & LF_pile_favor & vbNewLine
            Else
                ' area load on the right, treat unfavorable
                LF_pile_favor = Value1
                MyComment &= "* Auto Procedure: Excavation on the left, area load is on right side. Load is treated as unfavorable" & LoadString & " LF=" & LF_pile_favor & vbNewLine
            End If
        End If

line1112:
        ' The chosen factor is divided by StandardFactor, so an ignored load stays 0 and a factor
        ' equal to the standard becomes 1.
        If UseStandardFactorB Then
            tempValue = LF_pile_favor
            LF_pile_favor /= StandardFactor
            MyComment &= "* Load factors standardized by LF= LFbase / LFstandard = " &
                    Math.Round(tempValue, 3) & "/" &
                    Math.Round(StandardFactor, 3) & "= " &
                    Math.Round(LF_pile_favor, 3) & vbNewLine
        End If

        MyComment &= "***** END determination of load factors for line load " & MyIndex & vbNewLine & vbNewLine

        ' The trace for this area load is appended to the caller's EchoString, and the factor is
        ' returned.
        EchoString &= MyComment

        Return LF_pile_favor

    End Function

End Class


End Module
