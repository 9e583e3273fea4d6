Option Strict Off
Option Explicit On

Imports System.Math
Imports HelixPile.MODprojectInfo

Partial Module MOD_DeepCalculator

#Region "CALC TOTAL PRESSURES"
    ''' <summary>
    ''' Fills wi and wj for nodes 0 to MyW.Nd of load case MyN with the pressure on one side.
    ''' My_Side = -1 selects the left side and any other value the right. Left values come from
    ''' SpLI/SpLJ plus the positive part of the surcharge, right values from SpRI/SpRJ plus the size
    ''' of its negative part. Both arrays must reach index MyW.Nd, and every entry in that range is
    ''' overwritten.
    ''' </summary>
    Public Sub Place_SidePresRES_Effective(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults,
                                 ByRef wi() As Double, ByRef wj() As Double, ByVal ELpass As Double, My_Side As Integer, DR_Side As Integer,
                                 WaterFDR As Double, WaterFRES As Double,
                                 UseNetWaterPressureMethodB As Boolean)
        'This subroutine calculates the TOTAL PRESSURE FOR LEFT OR RIGHT SIDE

        Dim SIact As Double, SJact As Double
        Dim SIpass As Double, SJpass As Double
        Dim SIwater As Double, SJwater As Double
        Dim Q_OTHER_I As Double, Q_OTHER_J As Double

        Dim i As Integer
        Dim MyWaterF As Double, FOTHER_side As Double

        ' A DR_Side of zero or below counts as drive on the left, giving the left water WaterFDR
        ' and the other side WaterFRES; a positive DR_Side swaps them, so the driving side's water
        ' always gets WaterFDR in the total method.
        If DR_Side <= 0 Then
            MyWaterF = WaterFDR
            FOTHER_side = WaterFRES
        Else
            MyWaterF = WaterFRES
            FOTHER_side = WaterFDR
        End If

        For i = 0 To MyW.Nd
            If My_Side = -1 Then

                'LEFT SIDE PRESSURES
                Select Case MyW.RES.EL(i)
                    Case Is > ELpass
                        SIact = MyW.S
                        SJact = MyW.S
                        SIpass = MyW.S
                        SJpass = MyW.S
                        SIwater = MyW.S
                        SJwater = MyW.S
                        Q_OTHER_I = MyW.S
                        Q_OTHER_J = MyW.S
                    ' Case ELpass is an exact Double comparison, so only a node whose elevation
                    ' equals ELpass exactly gets the split; every other node falls into one of the
                    ' strict cases.
                    Case ELpass
                        SIact = MyW.S
                        SJact = MyW.Spass
                        SIpass = MyW.S
                        SJpass = MyW.Sact
                        SIwater = MyW.S
                        SJwater = MyW.Swater
                        Q_OTHER_I = MyW.S
                        Q_OTHER_J = MyW.Sact
                    Case Is < ELpass
                        SIact = MyW.Spass
                        SJact = MyW.Spass
                        SIpass = MyW.Sact
                        SJpass = MyW.Sact
                        SIwater = MyW.Swater
                        SJwater = MyW.Swater
                        Q_OTHER_I = MyW.Sact
                        Q_OTHER_J = MyW.Sact
                End Select

                'CALCULATE TOTAL SOIL PRESSURE
                wi(i) = SIact * MyW.SpLI(i).R(MyN) + Q_OTHER_I * Max(MyW.QpresI(i, MyN), 0)
                ' On the left only the positive part of QpresI/QpresJ counts; a negative surcharge
                ' adds nothing here and is picked up by the right-side branch instead.
                wj(i) = SJact * MyW.SpLJ(i).R(MyN) + Q_OTHER_J * Max(MyW.QpresJ(i, MyN), 0)

                'CALCULATE TOTAL WATER PRESSURE (for left wall hinge/bollard and anchor)
                If UseNetWaterPressureMethodB = False Then 'if we use the total method we just need simply to add the left hydrostatic pressures.
                    ' Total method: the whole left water pressure is added, scaled by the
                    ' drive-side factor; e.g. WpresL 20 with WaterFDR 1.1 under left drive adds 22
                    ' times the water factor.
                    wi(i) += SIwater * (MyWaterF * MyW.WpresL(i, MyN))
                    wj(i) += SJwater * (MyWaterF * MyW.WpresL(i, MyN))
                Else
                    'if we use the net pressure method we need to include the water differential pressures
                    Dim MyTOTALpw As Double
                    ' Net method: only the excess of left over right water pressure loads the left
                    ' side. Under left drive a positive excess is scaled by WaterFDR, under right
                    ' drive by WaterFRES, and a negative excess is clipped to zero. Example:
                    ' WpresL 30, WpresR 10, DR_Side -1, WaterFDR 1.2 gives (30-10)*1.2 = 24; at
                    ' the same node the right branch gets 10-30 = -20, clipped to 0.
                    MyTOTALpw = MyW.WpresL(i, MyN) - MyW.WpresR(i, MyN)
                    If DR_Side <= 0 Then
                        If MyTOTALpw > 0 Then
                            MyTOTALpw = MyTOTALpw * WaterFDR
                        ElseIf MyTOTALpw < 0 Then
                            MyTOTALpw = 0
                        End If
                    Else
                        If MyTOTALpw < 0 Then
                            MyTOTALpw = 0
                        ElseIf MyTOTALpw > 0 Then
                            MyTOTALpw = MyTOTALpw * WaterFRES
                        End If
                    End If
                    wi(i) += SIwater * (MyTOTALpw)
                    wj(i) += SJwater * (MyTOTALpw)
                End If

            Else

                'RIGHT SIDE PRESSURES
                Select Case MyW.RES.EL(i)
                    ' Right-side factor sets follow the left ones here: below ELpass R (through
                    ' SIpass) uses Spass and water Swater, and at exactly ELpass only the J value
                    ' switches.
                    Case Is > ELpass
                        SIact = MyW.S
                        SJact = MyW.S
                        SIpass = MyW.S
                        SJpass = MyW.S
                        SIwater = MyW.S
                        SJwater = MyW.S
                        Q_OTHER_I = MyW.S
                        Q_OTHER_J = MyW.S
                    Case ELpass
                        SIact = MyW.S
                        SJact = MyW.Sact
                        SIpass = MyW.S
                        SJpass = MyW.Spass
                        SIwater = MyW.S
                        SJwater = MyW.Swater
                        Q_OTHER_I = MyW.S
                        Q_OTHER_J = MyW.Sact
                    Case Is < ELpass
                        SIact = MyW.Sact
                        SJact = MyW.Sact
                        SIpass = MyW.Spass
                        SJpass = MyW.Spass
                        SIwater = MyW.Swater
                        SJwater = MyW.Swater
                        Q_OTHER_I = MyW.Sact
                        Q_OTHER_J = MyW.Sact
                End Select


                'CALCULATE TOTAL SOIL PRESSURE
                wi(i) = Q_OTHER_I * Abs(Min(MyW.QpresI(i, MyN), 0)) + Abs((MyW.SpRI(i).R(MyN) * SIpass))
                wj(i) = Q_OTHER_J * Abs(Min(MyW.QpresJ(i, MyN), 0)) + Abs((MyW.SpRJ(i).R(MyN) * SJpass))


                'CALCULATE TOTAL WATER PRESSURE (right wall tip, right side pier)
                If UseNetWaterPressureMethodB = False Then 'if we use the total method we just need simply to add the WR values.
                    ' The right side's total water uses FOTHER_side, which is WaterFRES under left
                    ' drive and WaterFDR under right drive.
                    wi(i) += SIwater * (FOTHER_side * MyW.WpresR(i, MyN))
                    wj(i) += SJwater * (FOTHER_side * MyW.WpresR(i, MyN))
                Else
                    'if we use the net pressure method we need to include the water differential pressures
                    Dim MyTOTALpw As Double
                    ' Mirror of the left net rule: right minus left. A positive excess is scaled
                    ' by WaterFDR when the right side drives (DR_Side > 0) and by WaterFRES
                    ' otherwise, and a negative excess is dropped.
                    MyTOTALpw = MyW.WpresR(i, MyN) - MyW.WpresL(i, MyN)
                    If DR_Side > 0 Then 'if it is a right side drive, the +pw is a net driving force and must be multiplied by the factor red developed behind the wall
                        If MyTOTALpw > 0 Then
                            MyTOTALpw = MyTOTALpw * WaterFDR
                        ElseIf MyTOTALpw < 0 Then
                            MyTOTALpw = 0
                        End If
                    Else
                        If MyTOTALpw < 0 Then
                            MyTOTALpw = 0
                        ElseIf MyTOTALpw > 0 Then
                            MyTOTALpw = MyTOTALpw * WaterFRES
                        End If
                    End If
                    wi(i) += SIwater * (MyTOTALpw)
                    wj(i) += SJwater * (MyTOTALpw)
                End If

            End If
        Next i


    End Sub
    ''' <summary>
    ''' Same contract as Place_SidePresRES_Effective, with these differences. Any My_Side of zero or
    ''' below is the left side. Positive EQI/EQJ values are added on the left and the size of
    ''' negative ones on the right, next to the surcharge. An end's water factor is zeroed where its
    ''' soil result is active with SoilType 1. In the total water method both sides use the single
    ''' factor chosen from DR_Side. Below ELpass, R is scaled by Sact on both sides, where the
    ''' effective routine uses Spass.
    ''' </summary>
    Public Sub Place_SidePres_Total(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults,
                                     ByRef wi() As Double, ByRef wj() As Double, ByVal ELpass As Double, My_Side As Integer, DR_Side As Integer,
                                     WaterFDR As Double, WaterFRES As Double,
                                     UseNetWaterPressureMethodB As Boolean)
        'This subroutine calculates the TOTAL PRESSURE FOR LEFT OR RIGHT SIDE

        Dim SIact As Double
        Dim SJact As Double
        Dim SIpass As Double
        Dim SJpass As Double
        Dim SIwater As Double
        Dim SJwater As Double
        Dim Q_OTHER_I As Double
        Dim Q_OTHER_J As Double
        Dim i As Integer
        Dim MyTOTALpw As Double, MywaterF As Double

        ' Only one water factor is chosen here: WaterFDR for DR_Side <= 0, WaterFRES otherwise; it
        ' scales WpresL on the left and WpresR on the right in the total method.
        If DR_Side <= 0 Then
            MywaterF = WaterFDR
        Else
            MywaterF = WaterFRES
        End If

        For i = 0 To MyW.Nd
            If My_Side <= 0 Then 'SIDE = LEFT SIDE
                'SOIL PRESSURES
                Select Case MyW.RES.EL(i)
                    Case Is > ELpass
                        SIact = MyW.S
                        SJact = MyW.S
                        SIpass = MyW.S
                        SJpass = MyW.S
                        SIwater = MyW.S
                        SJwater = MyW.S
                        Q_OTHER_I = MyW.S
                        Q_OTHER_J = MyW.S
                    Case ELpass
                        SIact = MyW.S
                        SJact = MyW.Sact
                        SIpass = MyW.S
                        SJpass = MyW.Spass
                        SIwater = MyW.S
                        SJwater = MyW.Swater
                        Q_OTHER_I = MyW.S
                        Q_OTHER_J = MyW.Sact
                    Case Is < ELpass
                        SIact = MyW.Sact
                        SJact = MyW.Sact
                        SIpass = MyW.Spass
                        SJpass = MyW.Spass
                        SIwater = MyW.Swater
                        SJwater = MyW.Swater
                        Q_OTHER_I = MyW.Sact
                        Q_OTHER_J = MyW.Sact
                End Select

                'WATER PRESSURES FOR SOIL INSIDE FREE PORES MUST BE EXCLUDED
                If MyW.SpLI(i).IsActive(MyN) = True Then
                    ' An end whose left soil result is active with SoilType 1 gets a water factor
                    ' of zero, so neither water method adds pressure there; an inactive result
                    ' keeps the factor from the Select.
                    If MyW.SpLI(i).SoilType(MyN) = 1 Then SIwater = 0
                End If
                If MyW.SpLJ(i).IsActive(MyN) = True Then
                    If MyW.SpLJ(i).SoilType(MyN) = 1 Then SJwater = 0
                End If

                'CALCULATE TOTAL SOIL PRESSURE
                wi(i) = SIact * MyW.SpLI(i).R(MyN) + Q_OTHER_I * (Max(MyW.QpresI(i, MyN), 0) + Max(MyW.EQI(i, MyN), 0))
                ' Surcharge and EQ terms are each clipped to their positive parts and share the
                ' Q_OTHER factor; e.g. QpresI 4 and EQI -3 contribute 4*Q_OTHER_I.
                wj(i) = SJact * MyW.SpLJ(i).R(MyN) + Q_OTHER_J * (Max(MyW.QpresJ(i, MyN), 0) + Max(MyW.EQJ(i, MyN), 0))

                'CALCULATE TOTAL WATER PRESSURE (for left wall hinge/bollard and anchor)
                If UseNetWaterPressureMethodB = False Then 'if we use the total method we need to take out the RES values to isolate the active and pass only.
                    wi(i) = wi(i) + SIwater * (MywaterF * MyW.WpresL(i, MyN))
                    wj(i) = wj(i) + SJwater * (MywaterF * MyW.WpresL(i, MyN))
                Else
                    ' Net rule as in the effective routine: only a positive left-minus-right
                    ' excess counts, scaled by WaterFDR under left drive or WaterFRES under right
                    ' drive.
                    MyTOTALpw = MyW.WpresL(i, MyN) - MyW.WpresR(i, MyN)
                    If DR_Side <= 0 Then 'if it is a left side drive, the +pw is a net driving force and must be multiplied by the factor red developed behind the wall
                        If MyTOTALpw > 0 Then
                            MyTOTALpw = MyTOTALpw * WaterFDR
                        ElseIf MyTOTALpw < 0 Then
                            MyTOTALpw = 0
                        End If
                    Else
                        If MyTOTALpw < 0 Then
                            MyTOTALpw = 0
                        ElseIf MyTOTALpw > 0 Then
                            MyTOTALpw = MyTOTALpw * WaterFRES
                        End If
                    End If
                    wi(i) = wi(i) + SIwater * (MyTOTALpw)
                    wj(i) = wj(i) + SJwater * (MyTOTALpw)
                End If
            Else ' SIDE = 1 i.e. right side
                'SOIL PRESSURES
                Select Case MyW.RES.EL(i)
                    ' The right side here scales R by Sact below ELpass (through SIpass), the same
                    ' factor the left side of this routine uses.
                    Case Is > ELpass
                        SIact = MyW.S
                        SJact = MyW.S
                        SIpass = MyW.S
                        SJpass = MyW.S
                        SIwater = MyW.S
                        SJwater = MyW.S
                        Q_OTHER_I = MyW.S
                        Q_OTHER_J = MyW.S
                    Case ELpass
                        SIact = MyW.S
                        SJact = MyW.Spass
                        SIpass = MyW.S
                        SJpass = MyW.Sact
                        SIwater = MyW.S
                        SJwater = MyW.Swater
                        Q_OTHER_I = MyW.S
                        Q_OTHER_J = MyW.Sact
                    Case Is < ELpass
                        SIact = MyW.Spass
                        SJact = MyW.Spass
                        SIpass = MyW.Sact
                        SJpass = MyW.Sact
                        SIwater = MyW.Swater
                        SJwater = MyW.Swater
                        Q_OTHER_I = MyW.Sact
                        Q_OTHER_J = MyW.Sact
                End Select
                'CALCULATE TOTAL SOIL PRESSURE
                wi(i) = Q_OTHER_I * (Abs(Min(MyW.QpresI(i, MyN), 0)) + Max(-MyW.EQI(i, MyN), 0)) + Abs(MyW.SpRI(i).R(MyN)) * SIpass
                ' The right side takes the size of negative QpresI and of negative EQI (the Max of
                ' the negated value), so positive values add nothing. The absolute value covers R
                ' alone, so the term keeps the sign of SIpass; e.g. QpresI -2, EQI -3, R -10 with
                ' factors of 1 give 2 + 3 + 10 = 15.
                wj(i) = Q_OTHER_J * (Abs(Min(MyW.QpresJ(i, MyN), 0)) + Max(-MyW.EQJ(i, MyN), 0)) + Abs(MyW.SpRJ(i).R(MyN)) * SJpass

                'WATER PRESSURES FOR SOIL INSIDE FREE PORES MUST BE EXCLUDED
                If MyW.SpRI(i).IsActive(MyN) = True Then
                    ' This test runs after the soil terms but only changes SIwater/SJwater, so its
                    ' position relative to the soil lines does not change the result.
                    If MyW.SpRI(i).SoilType(MyN) = 1 Then SIwater = 0
                End If
                If MyW.SpRJ(i).IsActive(MyN) = True Then
                    If MyW.SpRJ(i).SoilType(MyN) = 1 Then SJwater = 0
                End If

                'CALCULATE TOTAL WATER PRESSURE (right wall tip, right side pier)
                If UseNetWaterPressureMethodB = False Then
                    ' Unlike Place_SidePresRES_Effective, the right side in the total method uses
                    ' MywaterF, the same factor as the left, not the other side's factor.
                    wi(i) = wi(i) + SIwater * (MywaterF * MyW.WpresR(i, MyN))
                    wj(i) = wj(i) + SJwater * (MywaterF * MyW.WpresR(i, MyN))
                Else
                    ' Right minus left. A positive excess is scaled by WaterFDR under right drive
                    ' and by WaterFRES otherwise, and a negative excess is clipped to zero.
                    MyTOTALpw = MyW.WpresR(i, MyN) - MyW.WpresL(i, MyN)
                    If DR_Side > 0 Then 'if it is a right side drive, the +pw is a net driving force and must be multiplied by the factor red developed behind the wall
                        If MyTOTALpw > 0 Then
                            MyTOTALpw = MyTOTALpw * WaterFDR
                        ElseIf MyTOTALpw < 0 Then
                            MyTOTALpw = 0
                        End If
                    Else
                        If MyTOTALpw < 0 Then
                            MyTOTALpw = 0
                        ElseIf MyTOTALpw > 0 Then
                            MyTOTALpw = MyTOTALpw * WaterFRES
                        End If
                    End If
                    wi(i) = wi(i) + SIwater * (MyTOTALpw)
                    wj(i) = wj(i) + SJwater * (MyTOTALpw)
                End If

            End If
        Next i

    End Sub

    ''' <summary>
    ''' Matches Place_SidePresRES_Effective in its factor sets, its My_Side = -1 test, its surcharge
    ''' handling and its water factors (MyWaterF on the left, FOTHER_side on the right). It adds the
    ''' free-pore rule: an end whose soil result is active with SoilType 1 gets no water pressure.
    ''' No EQ terms are included.
    ''' </summary>
    Public Sub Place_SidePresRES_TOTAL(ByVal MyN As Integer,
                                   ByRef MyW As MOD_WallResults.WallResults,
                                   ByRef wi() As Double,
                                   ByRef wj() As Double,
                                   ByVal ELpass As Double,
                                   My_Side As Integer,
                                   DR_Side As Integer,
                                   WaterFDR As Double,
                                   WaterFRES As Double,
                                   UseNetWaterPressureMethodB As Boolean)
        'This subroutine calculates the TOTAL PRESSURE FOR LEFT OR RIGHT SIDE

        Dim SIact As Double, SJact As Double
        Dim SIpass As Double, SJpass As Double
        Dim SIwater As Double, SJwater As Double
        Dim Q_OTHER_I As Double, Q_OTHER_J As Double

        Dim i As Integer
        Dim MyWaterF As Double, FOTHER_side As Double

        If DR_Side <= 0 Then
            MyWaterF = WaterFDR
            FOTHER_side = WaterFRES
        Else
            MyWaterF = WaterFRES
            FOTHER_side = WaterFDR
        End If

        For i = 0 To MyW.Nd
            If My_Side = -1 Then

                'LEFT SIDE PRESSURES
                Select Case MyW.RES.EL(i)
                    Case Is > ELpass
                        SIact = MyW.S
                        SJact = MyW.S
                        SIpass = MyW.S
                        SJpass = MyW.S
                        SIwater = MyW.S
                        SJwater = MyW.S
                        Q_OTHER_I = MyW.S
                        Q_OTHER_J = MyW.S
                    Case ELpass
                        SIact = MyW.S
                        SJact = MyW.Spass
                        SIpass = MyW.S
                        SJpass = MyW.Sact
                        SIwater = MyW.S
                        SJwater = MyW.Swater
                        Q_OTHER_I = MyW.S
                        Q_OTHER_J = MyW.Sact
                    Case Is < ELpass
                        SIact = MyW.Spass
                        SJact = MyW.Spass
                        SIpass = MyW.Sact
                        SJpass = MyW.Sact
                        SIwater = MyW.Swater
                        SJwater = MyW.Swater
                        Q_OTHER_I = MyW.Sact
                        Q_OTHER_J = MyW.Sact
                End Select

                'CALCULATE TOTAL SOIL PRESSURE
                wi(i) = SIact * MyW.SpLI(i).R(MyN) + Q_OTHER_I * Max(MyW.QpresI(i, MyN), 0)
                wj(i) = SJact * MyW.SpLJ(i).R(MyN) + Q_OTHER_J * Max(MyW.QpresJ(i, MyN), 0)

                'WATER PRESSURES FOR SOIL INSIDE FREE PORES MUST BE EXCLUDED
                If MyW.SpLI(i).IsActive(MyN) = True Then
                    ' Only the water factors are changed here, so checking after the soil terms
                    ' does not change them.
                    If MyW.SpLI(i).SoilType(MyN) = 1 Then SIwater = 0
                End If
                If MyW.SpLJ(i).IsActive(MyN) = True Then
                    If MyW.SpLJ(i).SoilType(MyN) = 1 Then SJwater = 0
                End If


                'CALCULATE TOTAL WATER PRESSURE (for left wall hinge/bollard and anchor)
                If UseNetWaterPressureMethodB = False Then
                    wi(i) += SIwater * (MyWaterF * MyW.WpresL(i, MyN))
                    wj(i) += SJwater * (MyWaterF * MyW.WpresL(i, MyN))
                Else

                    Dim MyTOTALpw As Double
                    MyTOTALpw = MyW.WpresL(i, MyN) - MyW.WpresR(i, MyN)
                    If DR_Side <= 0 Then
                        If MyTOTALpw > 0 Then
                            MyTOTALpw = MyTOTALpw * WaterFDR
                        ElseIf MyTOTALpw < 0 Then
                            MyTOTALpw = 0
                        End If
                    Else
                        If MyTOTALpw < 0 Then
                            MyTOTALpw = 0
                        ElseIf MyTOTALpw > 0 Then
                            MyTOTALpw = MyTOTALpw * WaterFRES
                        End If
                    End If
                    wi(i) += SIwater * (MyTOTALpw)
                    wj(i) += SJwater * (MyTOTALpw)
                End If

            Else
                'RIGHT SIDE PRESSURES
                Select Case MyW.RES.EL(i)
                    Case Is > ELpass
                        SIact = MyW.S
                        SJact = MyW.S
                        SIpass = MyW.S
                        SJpass = MyW.S
                        SIwater = MyW.S
                        SJwater = MyW.S
                        Q_OTHER_I = MyW.S
                        Q_OTHER_J = MyW.S
                    Case ELpass
                        SIact = MyW.S
                        SJact = MyW.Sact
                        SIpass = MyW.S
                        SJpass = MyW.Spass
                        SIwater = MyW.S
                        SJwater = MyW.Swater
                        Q_OTHER_I = MyW.S
                        Q_OTHER_J = MyW.Sact
                    Case Is < ELpass
                        SIact = MyW.Sact
                        SJact = MyW.Sact
                        SIpass = MyW.Spass
                        SJpass = MyW.Spass
                        SIwater = MyW.Swater
                        SJwater = MyW.Swater
                        Q_OTHER_I = MyW.Sact
                        Q_OTHER_J = MyW.Sact
                End Select


                'CALCULATE TOTAL SOIL PRESSURE
                wi(i) = Q_OTHER_I * Abs(Min(MyW.QpresI(i, MyN), 0)) + Abs((MyW.SpRI(i).R(MyN) * SIpass))
                wj(i) = Q_OTHER_J * Abs(Min(MyW.QpresJ(i, MyN), 0)) + Abs((MyW.SpRJ(i).R(MyN) * SJpass))

                'WATER PRESSURES FOR SOIL INSIDE FREE PORES MUST BE EXCLUDED
                If MyW.SpRI(i).IsActive(MyN) = True Then
                    If MyW.SpRI(i).SoilType(MyN) = 1 Then SIwater = 0
                End If
                If MyW.SpRJ(i).IsActive(MyN) = True Then
                    If MyW.SpRJ(i).SoilType(MyN) = 1 Then SJwater = 0
                End If


                'CALCULATE TOTAL WATER PRESSURE (right wall tip, right side pier)
                If UseNetWaterPressureMethodB = False Then
                    ' The right side's total water uses FOTHER_side here, as in the effective
                    ' routine, so under left drive it is scaled by WaterFRES.
                    wi(i) += SIwater * (FOTHER_side * MyW.WpresR(i, MyN))
                    wj(i) += SJwater * (FOTHER_side * MyW.WpresR(i, MyN))
                Else
                    Dim MyTOTALpw As Double
                    MyTOTALpw = MyW.WpresR(i, MyN) - MyW.WpresL(i, MyN)
                    If DR_Side > 0 Then 'if it is a right side drive, the +pw is a net driving force and must be multiplied by the factor red developed behind the wall
                        If MyTOTALpw > 0 Then
                            MyTOTALpw = MyTOTALpw * WaterFDR
                        ElseIf MyTOTALpw < 0 Then
                            MyTOTALpw = 0
                        End If
                    Else
                        If MyTOTALpw < 0 Then
                            MyTOTALpw = 0
                        ElseIf MyTOTALpw > 0 Then
                            MyTOTALpw = MyTOTALpw * WaterFRES
                        End If
                    End If
                    wi(i) += SIwater * (MyTOTALpw)
                    wj(i) += SJwater * (MyTOTALpw)
                End If

            End If
        Next i

    End Sub

#End Region

#Region "net presures"

    ''' <summary>
    ''' Returns the rotation safety factor |Mresist / Mdrive| for load case MyN. It also sets
    ''' Mdrive, Mresist and the required embedment ReqToe through ByRef. Nodes from i_SP to the
    ''' active wall bottom iBot are summed, and the echo reports the result as moments about the
    ''' elevation of node i_SP. MtopDR is added to the driving moment and the absolute
    ''' AdditionalResistingMoment to the resisting one. Returns 1000 when the driving moment below
    ''' the pivot is zero, and -1 if the Try block throws before FStoe is set.
    ''' </summary>
    Function FS_Toe_MULTI_NETPRESSURES(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage,
                                        ByVal DR_Side As Integer, ByVal i_SP As Integer, ByRef QL() As Double, ByVal Elpass As Double,
                                        ByRef ReqToe As Double, ByRef WaterFDR As Double, ByRef WaterFRES As Double,
                                        ByRef UseNetWaterMethodB As Boolean, ByRef Mdrive As Double, ByRef Mresist As Double, ByRef MtopDR As Double, ByRef tempECHO As String, ByRef MySpaceS As String,
                                        ByRef OptReportXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef UseTotalMethodB As Boolean, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef MyI As ProjectInformation,
                                        Optional ByVal AdditionalResistingMoment As Double = 0) As Double

        ' FStoe starts at -1, so an exception inside the Try block leaves a non-positive result
        ' and the embedment search below is skipped.
        Dim FStoe As Double = -1
        Dim i, iBot, MyC As Integer
        ' All split arrays are sized to the upper bound of RES.EL so any node index is valid; iBot
        ' is then replaced by the node found for ST.WallBottomActive.
        MyC = MyW.RES.EL.GetUpperBound(0)
        iBot = MyC
        Dim WAIact(MyC) As Double, WAIpass(MyC) As Double
        Dim WAJact(MyC) As Double, WAJpass(MyC) As Double
        Dim WARpass(MyC) As Double, WARact(MyC) As Double
        ' iBot bounds the QL split and all moment sums, so QL must hold at least iBot+1 entries.
        iBot = MOD_Walls.Find_iAtEL(MyW, ST.WallBottomActive)
        Dim MactIact As Double, MwPassIact As Double
        Dim TEMPOmomCRITact As Double, TEMPOmom As Double

#Region "calculate net pressures"

        ' Left drive (DR_Side <= 0): positive WI/WJ are driving and negative ones resisting.
        ' Indices before i_SP stay zero, as do QL parts after iBot.
        If DR_Side <= 0 Then
            'part of web 1 from ELtop to ELbot ( Af1 )-------------------------------------------
            For i = i_SP To MyC
                ' Each value lands in exactly one of the two arrays; e.g. WI -7 gives WAIact 0 and
                ' WAIpass -7.
                WAIact(i) = Max(MyW.WI(i, MyN), 0)
                WAJact(i) = Max(MyW.WJ(i, MyN), 0)
                WAIpass(i) = Min(MyW.WI(i, MyN), 0)
                WAJpass(i) = Min(MyW.WJ(i, MyN), 0)
            Next i
            ' QL is split by sign the same way for both drive sides: its negative part goes into
            ' the driving sum and its positive part into the resisting sum.
            For i = 0 To iBot
                WARact(i) = Max(QL(i), 0)
                WARpass(i) = Min(QL(i), 0)
            Next i

            'TOTAL ACTIVE MOMENT
            MactIact = Mbot_about_iTOE(i_SP, iBot, MyW, WARpass, WAIact, WAJact, 0, 1, MyWinst)
            ' Only the magnitudes of the two sums are kept, so neither the last numeric argument
            ' (1 or -1) nor the signs of the split parts can make either moment negative.
            MactIact = Math.Abs(MactIact)
            MwPassIact = Mbot_about_iTOE(i_SP, iBot, MyW, WARact, WAIpass, WAJpass, 0, -1, MyWinst)
            MwPassIact = Math.Abs(MwPassIact)

        Else
            'part of web 1 from ELtop to ELbot ( Af1 )-------------------------------------------
            For i = i_SP To MyC
                ' Right drive (DR_Side > 0) reverses the split: negative WI/WJ are driving and
                ' positive ones resisting, while the moment calls stay the same as for left drive.
                WAIact(i) = Min(MyW.WI(i, MyN), 0) 'REF_force_per_L
                WAJact(i) = Min(MyW.WJ(i, MyN), 0)
                WAIpass(i) = Max(MyW.WI(i, MyN), 0)
                WAJpass(i) = Max(MyW.WJ(i, MyN), 0)
            Next i

            'RIGHT SIDE QL IS RIGHT SOIL PRESSURES REDUCTION RESULTING FROM SOURCE OF PRESURE
            For i = 0 To iBot
                WARact(i) = Max(QL(i), 0)
                WARpass(i) = Min(QL(i), 0)
            Next i

            'TOTAL ACTIVE MOMENT
            MactIact = Mbot_about_iTOE(i_SP, iBot, MyW, WARpass, WAIact, WAJact, 0, 1, MyWinst)
            MactIact = Math.Abs(MactIact)
            MwPassIact = Mbot_about_iTOE(i_SP, iBot, MyW, WARact, WAIpass, WAJpass, 0, -1, MyWinst)
            MwPassIact = Math.Abs(MwPassIact)
        End If

#End Region

        Try
            ' MtopDR is added as given, but AdditionalResistingMoment always as a magnitude; e.g.
            ' MactIact 80, MtopDR 20, MwPassIact 150 and an additional -30 give Mdrive 100,
            ' Mresist 180 and FS 1.8.
            Mdrive = MactIact + MtopDR
            Mresist = MwPassIact + Math.Abs(AdditionalResistingMoment)

            'create a double of driving/resisting moments

            tempECHO &= MySpaceS & "* " & "Calculate wall embedment safety factor based on Driving / Resisting moments from net loading diagram" & vbCrLf
            ' Each echo line is prefixed with MySpaceS; the line labelled Mdrive shows MactIact,
            ' the part below the pivot only.
            tempECHO &= MySpaceS & "* " & "Moments summarized about point (lowest support) at Elevation ELtop = " & Math.Round(MyW.RES.EL(i_SP), 3) & MyI.UnitL & vbCrLf
            tempECHO &= MySpaceS & "* " & "                                      to bottom Elevation ELbottom = " & Math.Round(MyW.RES.EL(iBot), 3) & MyI.UnitL & vbCrLf
            tempECHO &= MySpaceS & "* " & "                           Driving moment below pivot point Mdrive = " & Math.Round(MactIact, 3) & MyI.UnitM & vbCrLf
            tempECHO &= MySpaceS & "* " & "                     Resisting moment about pivot point Mresisting = " & Math.Round(MwPassIact, 3) & MyI.UnitM & vbCrLf
            ' XML entries here are written only when OptReportXML is set, rounded with MyI.RoundM
            ' and labelled with MyI's unit strings.
            If OptReportXML = True Then
                MyXML.Add_SimpleText("Calculate wall embedment safety factor based on driving and resisting moments about pivot point El. " & Math.Round(MyW.RES.EL(i_SP), 3) & MyI.UnitL)
                MyXML.Add_SimpleEqual("Moments examined to base elevation of EL", "bottom", Math.Round(MyW.RES.EL(iBot), 3), MyI.UnitL)
                MyXML.Add_SimpleEqual("M", "dr", Math.Round(MactIact, MyI.RoundM), MyI.UnitM & " (driving moment below pivot point)")
                MyXML.Add_SimpleEqual("M", "res", Math.Round(MwPassIact, MyI.RoundM), MyI.UnitM & " (resisting moment below pivot point)")
                MyXML.Add_SimpleEqual("M", "dr.top", Math.Round(MtopDR, MyI.RoundM), MyI.UnitM & "(moment above pivot point)")
                MyXML.Add_TwoParameterAdd("M", "drive", "M", "dr", "M", "dr.top", Math.Round(Mdrive, MyI.RoundM), MyI.UnitM & " (total driving moment)")
            End If

            ' The zero test is on MactIact, not on the total Mdrive. When it is zero, FStoe
            ' becomes 1000 whether or not the resisting moment is zero, so this stage does not
            ' come out as governing.
            If MactIact <> 0 Then
                FStoe = Math.Abs(Mresist / Mdrive)
                tempECHO &= MySpaceS & "*    " & "Moment based wall embedment safety factor FSrot.net = Mres/Mdr = " & Math.Round(FStoe, 3) & vbCrLf
                If OptReportXML = True Then MyXML.Add_TwoParameterFraction("FS", "rot.net", "M", "res", "M", "drive", Math.Round(FStoe, 3), " (rotational safety factor)")
            ElseIf MactIact = 0 And (MwPassIact <> 0) Then
                FStoe = 1000
                tempECHO &= MySpaceS & "*    " & "Driving moment is zero set safety factor to 1000 so that this stage does not become critical." & vbCrLf
                MyXML.Add_SimpleEqual("Set FS", "rot.net", "1000", " since driving moment is zero")
            Else
                FStoe = 1000
                tempECHO &= MySpaceS & "*    " & "Driving moment is zero and resisting moment is zero. Safety factor cannot be calculated." & vbCrLf
                MyXML.Add_SimpleEqual("Set FS", "rot.net", "1000", " since driving and resisting moments are zero.")
            End If

        Catch ex As Exception
        End Try

        ' The embedment search runs only for a positive FStoe; iBASE(MyN) records the bottom node
        ' used for the moments.
        If FStoe > 0 Then
            MyW.RES.iBASE(MyN) = iBot

            'Determine the ELEVATION OF SAFETY EMBEDMENT BASED ON FStoe=1 from MomentBased Criteria
            For i = MyW.RES.iExc(MyN) To iBot
                ' Only DR_Side = -1 takes this branch, which pairs the positive QL part with the
                ' driving arrays. Any other value, including 0 (left drive above), uses the
                ' pairing of the initial moments.
                If DR_Side = -1 Then
                    MactIact = Mbot_about_iTOE(i_SP, i, MyW, WARact, WAIact, WAJact, 0, -1, MyWinst)
                    MactIact = Math.Abs(MactIact) 'result driving moment about bottom with base out( negative)
                    MwPassIact = Mbot_about_iTOE(i_SP, i, MyW, WARpass, WAIpass, WAJpass, 0, +1, MyWinst)
                    MwPassIact = Math.Abs(MwPassIact)
                Else
                    MactIact = Mbot_about_iTOE(i_SP, i, MyW, WARpass, WAIact, WAJact, 0, +1, MyWinst)
                    MactIact = Math.Abs(MactIact)
                    MwPassIact = Mbot_about_iTOE(i_SP, i, MyW, WARact, WAIpass, WAJpass, 0, -1, MyWinst)
                    MwPassIact = Math.Abs(MwPassIact)
                End If

                Dim TEMPact As Double
                Try
                    ' A zero driving moment gives a ratio of 1000, which always passes the test
                    ' below; e.g. Mres 120 and Mdr 100 give 1.2, so that node is accepted.
                    If MactIact <> 0 Then
                        TEMPact = (MwPassIact / MactIact)
                    ElseIf MactIact = 0 And (MwPassIact <> 0) Then
                        TEMPact = 1000
                    Else
                        TEMPact = 1000
                    End If
                Catch ex As Exception
                End Try
                MyW.RES.MresTOE(i, MyN) = MwPassIact
                MyW.RES.MdrTOE(i, MyN) = MactIact
                If TEMPact >= 1 Then
                    ' Required embedment is the elevation drop from the excavation node to node i;
                    ' e.g. EL(iExc) 10.0 and EL(i) 6.5 give 3.5.
                    ReqToe = MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(i)
                    ' TEMPOmom and TEMPOmomCRITact hold the previous node's driving and resisting
                    ' moments and stay zero until a node fails the test, so the first node checked
                    ' is not refined. Otherwise the target ratio 1, the previous ratio and depth
                    ' and the current ratio and depth go to Find_VALinBetweenX, whose result
                    ' replaces ReqToe.
                    If TEMPOmom <> 0 And i > 0 Then
                        Dim ELexcLast As Double = MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(i - 1)
                        Dim DiffMom As Double = TEMPOmomCRITact / TEMPOmom
                        Dim TempELtoe As Double = Find_VALinBetweenX(1, DiffMom, ELexcLast, TEMPact, ReqToe)
                        ReqToe = TempELtoe
                    End If
                    ' The echo reports the node elevation EL(i), not the refined ReqToe.
                    tempECHO &= MySpaceS & "* " & "Required wall embedment for FSrotation determined iteratively, at Elevation.FS1 = " & Math.Round(MyW.RES.EL(i), 3) & MyI.UnitL & vbCrLf
                    tempECHO &= MySpaceS & "*   " & "Where " & "Moment.res = " & Math.Round(MwPassIact, 3) & MyI.UnitM & ">= Moment.drive = " & Math.Round(MactIact, 3) & MyI.UnitM & vbCrLf
                    If OptReportXML = True Then
                        MyXML.Add_SimpleEqual("EL", "FS.rot=1.0", Math.Round(MyW.RES.EL(i), 3), MyI.UnitL & " (determined by iteration), with:")
                        MyXML.Add_SimpleEqual("M", "dr.FS1", Math.Round(MactIact, MyI.RoundM), MyI.UnitM & " (driving moment below pivot point)")
                        MyXML.Add_SimpleEqual("M", "res.FS1", Math.Round(MwPassIact, MyI.RoundM), MyI.UnitM & " (resisting moment below pivot point)")
                        MyXML.Add_SimpleEqual("L", "toe.FSrot=1.0", Math.Round(ReqToe, 3), MyI.UnitL & " (approximate required wall embedment for FSrotation=1.0)")

                    End If
                    ' Returns the overall FStoe from above; the embedment result reaches the
                    ' caller only through ReqToe and the stored moment arrays.
                    Return FStoe
                Else
                    ' A node below a ratio of 1 becomes the previous point used to refine ReqToe
                    ' at the next node.
                    TEMPOmomCRITact = MwPassIact
                    TEMPOmom = MactIact
                End If
            Next i

            'TEST FailureMODE
            ReqToe = -1
            ' ReqToe of -1 marks that no node from iExc(MyN) to iBot reached a ratio of 1; the XML
            ' note is added only when OptReportXML is set.
            If OptReportXML = True Then MyXML.Add_SimpleText("Required wall embedment for FSrotation=1 not found.")

        End If

        ' Reached either with -1 after an early failure in the Try block, leaving ReqToe and iBASE
        ' untouched, or with the overall FStoe after a search that found no node.
        Return FStoe

    End Function

#End Region

End Module
