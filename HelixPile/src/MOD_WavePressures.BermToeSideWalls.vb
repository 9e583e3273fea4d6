' Works out berm geometry in front of a wall for wave analysis from a stage's surface polylines,
' and applies wave overtopping, side pressures and base uplift to a wall's results for one stage.
' The toe and height/width methods treat a side value of 0 or less as left and a positive value as
' right, while the top-width methods test for exactly -1. The height/width functions return an
' elevation and report the width, toe position and top berm width through ByRef arguments. They
' call ReturnToeLocationX for the toe and Return_BermWidthTop for the level top. Overloads taking
' MyN and xFT measure from that x on SurfaceL, while the shorter overloads measure from the stage
' surface ends. CalculateWavePressuresSideWalls writes into index MyN of the WallResults arrays
' and logs its steps to MyXML.
Imports System.Xml.Serialization


Partial Module MOD_WavePressures



    Partial Public Class WaveAnalysisSettings

        ''' <summary>
        ''' Measures the level berm top next to xFT on SurfaceL. Walking outward from xFT, it finds
        ''' the first vertex lower than the surface at xFT and returns the distance from xFT to the
        ''' vertex just inside it, or the whole run to the outer end if no vertex is lower. Example:
        ''' vertices (0,0),(5,0),(10,3),(20,3), xFT=15, left side: i=2 at Y=3 is not lower, i=1 at
        ''' Y=0 is, so the result is 15-10=5.
        ''' </summary>
        Public Function Return_BermWidthTop(ByRef MyN As Integer, ByRef ST As Stage, ByRef MySide As Integer, ByRef xFT As Double) As Double

            Select Case MySide
                Case Is = -1

                    Dim MaxBound As Integer = ST.SurfaceL.GetUpperBound(0)
                    Dim ELtoe As Double = Y_SurfaceNoWalls(MyN, xFT, ST)
                    Dim MyReturn As Double = xFT - ST.SurfaceL(0).X

                    For i = ST.SurfaceL.GetUpperBound(0) - 1 To 0 Step -1

                        If ST.SurfaceL(i).X < xFT Then
                            If ST.SurfaceL(i).Y < ELtoe Then
                                ' Math.Min caps at xFT, so a lower vertex just outside xFT gives
                                ' zero width rather than a negative one.
                                MyReturn = xFT - Math.Min(ST.SurfaceL(i + 1).X, xFT)
                                Exit For
                            End If
                        End If

                    Next i

                    Return MyReturn

                ' Any side other than -1, including 0, measures to the right along SurfaceL,
                ' testing only vertices 1 to MaxBound-1.
                Case Else

                    Dim MaxBound As Integer = ST.SurfaceL.GetUpperBound(0)
                    Dim ELtoe As Double = Y_SurfaceNoWalls(MyN, xFT, ST)
                    Dim MyReturn As Double = ST.SurfaceL(MaxBound).X - xFT

                    For i = 1 To MaxBound - 1

                        If ST.SurfaceL(i).X > xFT Then
                            If ST.SurfaceL(i).Y < ELtoe Then
                                ' Math.Max mirrors the cap on the left branch, so the result is
                                ' never negative.
                                MyReturn = Math.Max(xFT, ST.SurfaceL(i - 1).X) - xFT
                                Exit For
                            End If
                        End If

                    Next i

                    Return MyReturn

            End Select

        End Function
        ''' <summary>
        ''' Stage-wide variant. The reference elevation is the last SurfaceL vertex on the left or
        ''' the first SurfaceR vertex on the right. The width runs from that vertex to the one just
        ''' before the first lower vertex, or spans the whole polyline when none is lower.
        ''' </summary>
        Public Function Return_BermWidthTop(ByRef ST As Stage, ByRef MySide As Integer) As Double
            Select Case MySide
                Case Is = -1

                    Dim MaxBound As Integer = ST.SurfaceL.GetUpperBound(0)
                    Dim ELtoe As Double = ST.SurfaceL(MaxBound).Y
                    Dim MyReturn As Double = ST.SurfaceL(MaxBound).X - ST.SurfaceL(0).X

                    For i = ST.SurfaceL.GetUpperBound(0) - 1 To 0 Step -1

                        If ST.SurfaceL(i).Y < ELtoe Then
                            MyReturn = ST.SurfaceL(MaxBound).X - ST.SurfaceL(i + 1).X
                            Exit For
                        End If

                    Next i

                    Return MyReturn

                Case Else

                    Dim MaxBound As Integer = ST.SurfaceR.GetUpperBound(0)
                    Dim ELtoe As Double = ST.SurfaceR(0).Y
                    Dim MyReturn As Double = ST.SurfaceR(MaxBound).X - ST.SurfaceR(0).X

                    For i = 1 To ST.SurfaceR.GetUpperBound(0)

                        If ST.SurfaceR(i).Y < ELtoe Then
                            MyReturn = ST.SurfaceR(i - 1).X - ST.SurfaceR(0).X
                            Exit For
                        End If

                    Next i

                    Return MyReturn

            End Select
        End Function
        ''' <summary>
        ''' Returns the berm height below the surface at xFT and sets Width, Xtoe and TopBermWidth.
        ''' The result of SingleStageSurfaceAlpha picks one of three cases: uphill with zero slope,
        ''' uphill, or not uphill.
        ''' </summary>
        Public Function Return_BermHeightAndBaseWidth(ByRef ST As Stage, ByRef MySide As Integer, ByRef Width As Double, ByRef Xtoe As Double, ByRef TopBermWidth As Double, ByRef MyI As ProjectInformation, ByRef MyN As Integer, ByRef xFT As Double) As Double
            'receive dist and return EL
            TopBermWidth = 0
            'horizontal
            Dim Uphill As Boolean
            Dim Uplift As Double
            ' Uplift is passed to SingleStageSurfaceAlpha, and its value rounded to two decimals
            ' decides the flat case below.
            If MySide <= 0 Then Uphill = SingleStageSurfaceAlpha(Uplift, ST, True) Else Uphill = SingleStageSurfaceAlpha(Uplift, ST, False)

            ' A slope that rounds to 0.00, e.g. 0.004, counts as flat: height 0, toe at xFT, and
            ' Width the full run from xFT to the outer end.
            If Uphill And Math.Round(Uplift, 2) = 0 Then
                If MySide <= 0 Then Width = xFT - ST.SurfaceL(0).X Else Width = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X - xFT
                Xtoe = xFT
                Return 0
            End If


            Dim ELftSurface As Double = Y_SurfaceNoWalls(MyN, xFT, ST)
            Dim ELtoe As Double
            Xtoe = xFT


            ' Uphill case: the height is measured down to the outer end vertex of SurfaceL, and
            ' TopBermWidth stays 0.
            If Uphill Then
                If MySide <= 0 Then

                    Width = Xtoe - ST.SurfaceL(0).X
                    Return ELftSurface - ST.SurfaceL(0).Y
                Else

                    Width = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X - Xtoe
                    Return ELftSurface - ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
                End If
            Else

                ' Not uphill: ReturnToeLocationX searches between the outer end and xFT and also
                ' supplies ELtoe, which the returned height depends on.
                Xtoe = ReturnToeLocationX(ST, MySide, ELtoe, MyI, xFT)
                If MySide <= 0 Then
                    Width = xFT - Xtoe
                Else
                    Width = Xtoe - xFT
                End If

                ' The top width is taken on the same side, and the returned height is clamped at
                ' 0, so a toe above the surface at xFT gives no berm.
                TopBermWidth = Return_BermWidthTop(MyN, ST, MySide, xFT)

                'downhill
                Return Math.Max(ELftSurface - ELtoe, 0)

            End If


        End Function
        ''' <summary>
        ''' Stage-wide overload that measures from the surface ends given by GetSurfaceELleft,
        ''' GetSurfaceELright, GetRightLimitEL and GetRightXLimit instead of from a chosen x, using
        ''' the same three cases as the overload above.
        ''' </summary>
        Public Function Return_BermHeightAndBaseWidth(ByRef ST As Stage, ByRef MySide As Integer, ByRef Width As Double, ByRef Xtoe As Double, ByRef TopBermWidth As Double, ByRef MyI As ProjectInformation) As Double
            'receive dist and return EL
            TopBermWidth = 0
            'horizontal
            Dim Uphill As Boolean

            Dim Uplift As Double
            If MySide <= 0 Then Uphill = SingleStageSurfaceAlpha(Uplift, ST, True) Else Uphill = SingleStageSurfaceAlpha(Uplift, ST, False)

            If Uphill And Math.Round(Uplift, 2) = 0 Then
                If MySide <= 0 Then
                    Width = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X - ST.SurfaceL(0).X
                    Xtoe = ST.SurfaceL(0).X
                Else
                    Xtoe = ST.GetRightXLimit()
                    Width = Xtoe - ST.SurfaceR(0).X
                End If

                Return 0
            End If


            If Uphill Then
                If MySide <= 0 Then

                    Xtoe = ST.SurfaceL(0).X
                    Width = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X - ST.SurfaceL(0).X
                    Return ST.GetSurfaceELleft - ST.SurfaceL(0).Y

                Else


                    Xtoe = ST.GetRightXLimit()
                    Width = Xtoe - ST.SurfaceR(0).X
                    Return ST.GetRightLimitEL - ST.SurfaceR(0).Y
                End If
            Else
                Dim ELtoe As Double
                ' The four-argument toe search scans the full SurfaceL or SurfaceR rather than a
                ' list cut at xFT.
                Xtoe = ReturnToeLocationX(ST, MySide, ELtoe, MyI)

                'downhill
                Dim ELft As Double
                If MySide <= 0 Then
                    ELft = ST.GetSurfaceELleft
                    Width = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X - Xtoe
                Else
                    ELft = ST.GetSurfaceELright
                    Width = Xtoe - ST.SurfaceR(0).X
                End If


                TopBermWidth = Return_BermWidthTop(ST, MySide)


                ' Clamped at zero as in the overload above.
                Return Math.Max(ELft - ELtoe, 0)

            End If


        End Function
        ''' <summary>
        ''' Walks the surface from its outer end inward and moves the toe to each vertex no more
        ''' than dih above the last accepted toe. A higher vertex is skipped, but later lower
        ''' vertices can still be taken. Example with dih=0.5 and elevations 2, 2.3, 1.5, 3: the toe
        ''' moves to 2.3, then to 1.5, skips 3, and yTOE ends at 1.5.
        ''' </summary>
        Public Function ReturnToeLocationX(ByRef ST As Stage, ByRef MySide As Integer, ByRef yTOE As Double, ByRef MyI As ProjectInformation) As Double
            'receive EL and return location
            'location of TOE as the most lower searching from SurfaceLeft/Right to PILE center line
            Dim MyReturn As Double, MyEL As Double
            Dim dih As Double = 0.5
            ' dih is the tolerated rise: 0.5 by default, 1 when UnitSystem is 1.
            If MyI.UnitSystem = 1 Then dih = 1

            If MySide <= 0 Then

                MyEL = ST.SurfaceL(0).Y
                MyReturn = ST.SurfaceL(0).X
                For i = 1 To ST.SurfaceL.GetUpperBound(0)
                    If ST.SurfaceL(i).Y <= MyEL + dih Then MyReturn = ST.SurfaceL(i).X : MyEL = ST.SurfaceL(i).Y
                Next

            Else
                ' The right side starts at the stage right limit and scans SurfaceR from its
                ' second-to-last vertex down to the first.
                MyEL = ST.GetRightLimitEL
                MyReturn = ST.GetRightXLimit()
                For i = ST.SurfaceR.GetUpperBound(0) - 1 To 0 Step -1
                    If ST.SurfaceR(i).Y <= MyEL + dih Then MyReturn = ST.SurfaceR(i).X : MyEL = ST.SurfaceR(i).Y
                Next
            End If
            yTOE = MyEL
            Return MyReturn
        End Function
        ''' <summary>
        ''' Same scan as above, but over a list holding only the SurfaceL vertices on the chosen
        ''' side of xFT plus the surface point at xFT, so the toe stays between the outer end and
        ''' xFT.
        ''' </summary>
        Public Function ReturnToeLocationX(ByRef ST As Stage, ByRef MySide As Integer, ByRef yTOE As Double, ByRef MyI As ProjectInformation, ByRef xFT As Double) As Double
            'receive EL and return location
            'location of TOE as the most lower searching from SurfaceLeft/Right to PILE center line
            Dim MyReturn As Double, MyEL As Double
            Dim dih As Double = 0.5
            If MyI.UnitSystem = 1 Then dih = 1


            Dim MyList As New List(Of Dpoint)
            Dim ELtoe As Double = Y_SurfaceNoWalls(xFT, ST)
            If MySide <= 0 Then
                For i = 0 To ST.SurfaceL.GetUpperBound(0)
                    If ST.SurfaceL(i).X < xFT Then MyList.Add(ST.SurfaceL(i))
                Next
                ' The point at xFT goes last on the left and first on the right, making it the
                ' final candidate in either scan direction.
                MyList.Add(New Dpoint With {.X = xFT, .Y = ELtoe})
            Else
                MyList.Add(New Dpoint With {.X = xFT, .Y = ELtoe})
                For i = 0 To ST.SurfaceL.GetUpperBound(0)
                    If ST.SurfaceL(i).X > xFT Then MyList.Add(ST.SurfaceL(i))
                Next
            End If


            ' The left side scans the list forward from its outer end; the right side scans it
            ' backward from its last entry.
            Dim MyBound As Integer = MyList.Count - 1

            If MySide <= 0 Then

                MyEL = MyList(0).Y
                MyReturn = MyList(0).X
                For i = 1 To MyBound
                    If MyList(i).Y <= MyEL + dih Then MyReturn = MyList(i).X : MyEL = MyList(i).Y
                Next

            Else
                MyEL = MyList(MyBound).Y
                MyReturn = MyList(MyBound).X
                For i = MyBound - 1 To 0 Step -1
                    If MyList(i).Y <= MyEL + dih Then MyReturn = MyList(i).X : MyEL = MyList(i).Y
                Next
            End If
            yTOE = MyEL
            Return MyReturn
        End Function
        ''' <summary>
        ''' Returns the wave direction in radians as a boxed Double, turned by pi when the wave
        ''' comes from side 2. CalculateWavePressuresSideWalls repeats the same computation inline.
        ''' </summary>
        Public Shared Function GetFlowDirection(ByRef ST As Stage) As Object
            Dim FlowRAD As Double = RAD(ST.WaveSettings.AngleWaveDEG)
            Select Case ST.WaveSettings.Side
                Case 2
                    FlowRAD += Math.PI
            End Select
            Return FlowRAD
        End Function
        ''' <summary>
        ''' Computes overtopping and wave pressures on a wall for stage MyN. Order: surface and
        ''' water levels at the wall x, the wave-to-wall angle, the loaded side, overtopping flow,
        ''' side pressures and base uplift, then optional load factoring.
        ''' </summary>
        Public Sub CalculateWavePressuresSideWalls(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyXML As MyXML_Result, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep, AmplifyWavePressures As Boolean, ByRef tempUserCode As General_SoilCode, UseStandardFactor As Boolean, StandardFactor As Double)

            If Not EnableQuayModule Then Exit Sub

            Dim ST As Stage = DS.Stages(MyN)
            Dim ELleft As Double = Y_SurfaceNoWalls(Wres.RES.x, ST)
            Dim ELright As Double = ELleft
            ' Both sides share one ground elevation, so nothing is done when the wall top is at or
            ' below it.
            If Wres.RES.Top <= Math.Min(ELright, ELleft) Then Exit Sub

            ' WaveHeight is 0 and ELwall equals ELleft, so each side test below reduces to the
            ' water level being above the ground.
            Dim WaveHeight As Double = 0
            Dim WLleft As Double = Y_water(MyN, ST.Water, Wres.RES.x, Wres.RES.x)
            Dim WLright As Double = WLleft

            MyXML.Add_SimpleText("Examine wave pressures for stage " & ST.Name)
            MyXML.Add_SimpleEqual("EL", "wL", CStr(Math.Round(WLleft, 3)), DS.ProjectInfo.UnitL & " water level of left side")
            MyXML.Add_SimpleEqual("EL", "wR", CStr(Math.Round(WLright, 3)), DS.ProjectInfo.UnitL & " water level of right side")

            Dim ELwall As Double = ELleft
            Dim FlowRAD As Double = RAD(ST.WaveSettings.AngleWaveDEG)
            Select Case ST.WaveSettings.Side
                Case 2
                    FlowRAD += Math.PI
            End Select

            ' Cosine of the angle between the wave direction and the wall x axis; its sign picks
            ' the loaded side.
            Dim CosAngle As Double = Math.Cos(FlowRAD - Wres.RES.xAxisRAD)
            ' Waves within about 5.7 degrees of perpendicular to the axis (|cos| at most 0.1 after
            ' rounding to 3 places) are ignored.
            If Math.Abs(Math.Round(CosAngle, 3)) <= 0.1 Then Exit Sub

            Dim WaveLeft As Boolean, WaveRight As Boolean
            ' A positive cosine can flag only the left side and any other value only the right, so
            ' a single call flags at most one side.
            If CosAngle > 0 Then
                If WLleft + WaveHeight > ELleft Then
                    WaveLeft = True
                ElseIf WLleft > ELwall Then
                    WaveLeft = True
                End If
            Else
                If WLright + WaveHeight > ELright Then
                    WaveRight = True
                ElseIf WLright > ELwall Then
                    WaveRight = True
                End If
            End If

            Dim WLover As Double, ELover As Double
            Dim OverSide As Integer
            ' Overtopping uses the flagged side's water and ground levels; if no side is flagged,
            ' WLover and ELover stay 0 with OverSide 1. Any exception from OvertopFlowRate is
            ' stored as a rate of -1 instead of stopping the pressure calculation.
            Try
                OverSide = 1
                If WaveLeft And Not WaveRight Then
                    WLover = WLleft
                    ELover = ELleft
                    OverSide = -1
                End If
                If Not WaveLeft And WaveRight Then
                    WLover = WLright
                    ELover = ELright
                    OverSide = 1
                End If
                If WaveLeft And WaveRight Then
                    If WaterTypeDirectionLeft(ST) > 0 Then
                        WLover = WLleft
                        ELover = ELleft
                        OverSide = -1
                    Else
                        WLover = WLright
                        ELover = ELright
                        OverSide = 1
                    End If
                End If
                Wres.q_overtop(MyN) = OvertopFlowRate(MyN, DS, Wres, WLover, ELover, MyXML, OverSide, Wres.overTopEQ(MyN), P3)
            Catch ex As Exception
                Wres.q_overtop(MyN) = -1
            End Try

            ' Incidence angle folded into 0 to pi/2, e.g. a cosine of -0.866 gives about 0.524 rad
            ' (30 degrees).
            Dim AngleRAD As Double = Math.Acos(Math.Abs(CosAngle))

            Dim EL1L As Double, EL2L As Double, EL3L As Double, P1L As Double, P2L As Double
            Dim Pneg1L As Double, ELneg2L As Double, Pneg2L As Double
            Dim puBaseHighL As Double, puBaseLowL As Double
            If WaveLeft Then
                Dim WaveTypeL As Integer = 1
                If CosAngle < 0 Then WaveTypeL = -1
                If WaveTypeL <> 0 Then
                    ' The side flag -1 selects the left side; the elevations, pressures and
                    ' uplifts passed here are the ones applied below.
                    GenerateWavePressureBaseValues(MyN, DS, Wres, WLleft, ELleft, MyXML, -1, EL1L, EL2L, EL3L, P1L, P2L, Pneg1L, ELneg2L, DesignMethod, Pneg2L, puBaseHighL, puBaseLowL, P3, AngleRAD)
                    Select Case WaveTypeL
                        Case 1
                            If MyXML IsNot Nothing Then
                                MyXML.Add_SimpleText("Apply high wave pressures on left side")
                            End If
                            ApplyWavePressuresLeft(MyN, Wres, EL1L, EL2L, EL3L, P1L, P2L)
                            Wres.pu_wave_baseL(MyN) = puBaseHighL
                        Case -1
                            If MyXML IsNot Nothing Then
                                MyXML.Add_SimpleText("Apply retreating wave pressures on left side")
                            End If
                            ' Retreating pressures act from the water level down with negated
                            ' magnitudes, and the low base uplift is negated too unless
                            ' LowWaveBaseAssumeUplift is set.
                            ApplyWavePressuresLeft(MyN, Wres, WLleft, ELneg2L, EL3L, -Pneg1L, -Pneg2L)
                            If Not LowWaveBaseAssumeUplift Then puBaseLowL *= -1
                            Wres.pu_wave_baseL(MyN) = puBaseLowL
                    End Select
                End If
            End If

            Dim EL1R As Double, EL2R As Double, EL3R As Double, P1R As Double, P2R As Double
            Dim Pneg1R As Double, ELneg2R As Double, Pneg2R As Double
            Dim puBaseHighR As Double, puBaseLowR As Double
            If WaveRight Then
                ' The right side's wave type comes from WaterTypeDirectionRight; a value of 0
                ' skips the right side.
                Dim WaveTypeR As Integer = WaterTypeDirectionRight(ST)
                If WaveTypeR <> 0 Then
                    GenerateWavePressureBaseValues(MyN, DS, Wres, WLright, ELright, MyXML, 1, EL1R, EL2R, EL3R, P1R, P2R, Pneg1R, ELneg2R, DesignMethod, Pneg2R, puBaseHighR, puBaseLowR, P3, AngleRAD)
                    Select Case WaveTypeR
                        Case 1
                            If MyXML IsNot Nothing Then
                                MyXML.Add_SimpleText("Apply high wave pressures on right side")
                            End If
                            ApplyWavePressuresRight(MyN, Wres, EL1R, EL2R, EL3R, P1R, P2R)
                            Wres.pu_wave_baseR(MyN) = puBaseHighR
                        Case -1
                            If MyXML IsNot Nothing Then
                                MyXML.Add_SimpleText("Apply retreating wave pressures on right side")
                            End If
                            ApplyWavePressuresRight(MyN, Wres, WLright, ELneg2R, EL3R, -Pneg1R, -Pneg2R)
                            If Not LowWaveBaseAssumeUplift Then puBaseLowR *= -1
                            Wres.pu_wave_baseR(MyN) = puBaseLowR
                    End Select
                End If
            End If

            If AmplifyWavePressures Then
                ' The factor comes from the first soil-code entry and serves for both favorable
                ' and unfavorable pressures. With UseStandardFactor both are divided by
                ' StandardFactor, e.g. 1.5 / 1.5 gives 1.0.
                Dim LFunfavorable As Double = tempUserCode.S(0).ReturnWaveFactorUnfavorable(False, True)
                Dim LFfavorable As Double = LFunfavorable
                If UseStandardFactor Then
                    LFunfavorable *= 1 / StandardFactor
                    LFfavorable *= 1 / StandardFactor
                End If
                If MyXML IsNot Nothing Then
                    MyXML.Add_SimpleEqual("LF", "wave.pressures", CStr(Math.Round(LFunfavorable, 3)), " multiplier for waver pressures")
                End If
                AmplifyStageWavePressures(LFunfavorable, LFfavorable, Wres, MyN)
            End If

        End Sub
    End Class

End Module
