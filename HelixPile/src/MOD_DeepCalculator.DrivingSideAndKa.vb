Imports HelixPile.modMain
Imports HelixPile.MODsoils

Partial Module MOD_DeepCalculator
           ''' <summary>
           ''' Turns the rise in active pressure from Wres1 to Wres2 at stage MyN into surcharges on
           ''' MyW. With AddSurcharges the amounts are added to QpresI and QpresJ, otherwise they
           ''' replace them. Nodes whose spring on the chosen side is inactive keep their previous
           ''' value. Example: Sa going from 10 to 14 gives +4 on the left and -4 on the right,
           ''' while 14 to 10 gives 0.
           ''' </summary>
           Public Sub SetSurchargesFromSaDifference(ByRef Wres1 As MOD_WallResults.WallResults, ByRef Wres2 As MOD_WallResults.WallResults, ByRef DR_SIDE As Integer, ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal AddSurcharges As Boolean)

        ' And update Qres with the difference
        If AddSurcharges Then
            ' A DR_SIDE of 0 is handled like -1, using the left springs.
            If DR_SIDE <= 0 Then
                For j As Integer = 0 To Wres1.GetNd
                    If Wres1.SpLI(j).IsActive(MyN) Then MyW.QpresI(j, MyN) += Math.Max(Wres2.SpLI(j).Sa(MyN) - Wres1.SpLI(j).Sa(MyN), 0)
                    If Wres1.SpLJ(j).IsActive(MyN) Then MyW.QpresJ(j, MyN) += Math.Max(Wres2.SpLJ(j).Sa(MyN) - Wres1.SpLJ(j).Sa(MyN), 0)

                Next
            Else
                For j As Integer = 0 To Wres1.GetNd
                    If Wres1.SpRI(j).IsActive(MyN) Then MyW.QpresI(j, MyN) += -Math.Max(Wres2.SpRI(j).Sa(MyN) - Wres1.SpRI(j).Sa(MyN), 0)
                    If Wres1.SpRJ(j).IsActive(MyN) Then MyW.QpresJ(j, MyN) += -Math.Max(Wres2.SpRJ(j).Sa(MyN) - Wres1.SpRJ(j).Sa(MyN), 0)

                Next

            End If

        Else
            If DR_SIDE <= 0 Then
                For j As Integer = 0 To Wres1.GetNd
                    If Wres1.SpLI(j).IsActive(MyN) Then MyW.QpresI(j, MyN) = Math.Max(Wres2.SpLI(j).Sa(MyN) - Wres1.SpLI(j).Sa(MyN), 0)
                    If Wres1.SpLJ(j).IsActive(MyN) Then MyW.QpresJ(j, MyN) = Math.Max(Wres2.SpLJ(j).Sa(MyN) - Wres1.SpLJ(j).Sa(MyN), 0)


                Next
            Else
                For j As Integer = 0 To Wres1.GetNd
                    If Wres1.SpRI(j).IsActive(MyN) Then MyW.QpresI(j, MyN) = -Math.Max(Wres2.SpRI(j).Sa(MyN) - Wres1.SpRI(j).Sa(MyN), 0)
                    If Wres1.SpRJ(j).IsActive(MyN) Then MyW.QpresJ(j, MyN) = -Math.Max(Wres2.SpRJ(j).Sa(MyN) - Wres1.SpRJ(j).Sa(MyN), 0)

                Next
            End If
        End If

    End Sub
    Public Sub SetSurchargesFromSaDifferenceWithSmoothing(ByRef Wres1 As MOD_WallResults.WallResults, ByRef Wres2 As MOD_WallResults.WallResults, ByRef DR_SIDE As Integer, ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal AddSurcharges As Boolean, ByRef MyU As Integer)
        ' And update Qres with the difference after smoothing over the excavation width (Note Qpres.sa is empty!)

        Dim NX As Integer = Wres1.GetNd
        Dim MyQI(NX) As Double, MyQJ(NX) As Double, MyELs(NX) As Double
        For k As Integer = 0 To NX
            MyELs(k) = Wres1.RES.EL(k)
        Next


        ' Differences keep their sign here and are clipped only after smoothing and averaging, so
        ' negative values can pull neighbouring positive ones down before the clip. Right-side
        ' values are negated so that a rise in Sa becomes a negative load.
        If DR_SIDE <= 0 Then
            For j As Integer = 0 To NX
                If Wres1.SpLI(j).IsActive(MyN) Then MyQI(j) += Wres2.SpLI(j).Sa(MyN) - Wres1.SpLI(j).Sa(MyN)
                If Wres1.SpLJ(j).IsActive(MyN) Then MyQJ(j) += Wres2.SpLJ(j).Sa(MyN) - Wres1.SpLJ(j).Sa(MyN)

            Next
        Else
            For j As Integer = 0 To Wres1.GetNd
                If Wres1.SpRI(j).IsActive(MyN) Then MyQI(j) += -(Wres2.SpRI(j).Sa(MyN) - Wres1.SpRI(j).Sa(MyN))
                If Wres1.SpRJ(j).IsActive(MyN) Then MyQJ(j) += -(Wres2.SpRJ(j).Sa(MyN) - Wres1.SpRJ(j).Sa(MyN))

            Next

        End If

        ' DIff comes from the node count, MyU and the elevation span between the end nodes. The
        ' same window is used for both QI and QJ.
        Dim DIff As Integer = GetDivSize(NX, MyU, Math.Abs(MyELs(0) - MyELs(NX)))

        'Smooth separately
        SmoothFunctionAverage(MyELs, MyQI, DIff)
        RemoveNoise(MyELs, MyQI, 3)
        RemoveNoise(MyELs, MyQI, 3)
        RemoveNoise(MyELs, MyQI, 3)
        SmoothFunctionAverage(MyELs, MyQJ, DIff)
        RemoveNoise(MyELs, MyQJ, 3)
        RemoveNoise(MyELs, MyQJ, 3)
        RemoveNoise(MyELs, MyQJ, 3)
        'And average Qi and Qj

        For i As Integer = 1 To NX
            ' Index 0 is left out of the averaging, so QI(0) and QJ(0) keep their separately
            ' smoothed values. Example: QI = 2 and QJ = 4 both become 3.
            If MyQJ(i) <> MyQI(i) Then
                MyQJ(i) = 0.5 * (MyQJ(i) + MyQI(i))
                MyQI(i) = MyQJ(i)
            End If
        Next

        'Now fix sign

        If DR_SIDE <= 0 Then
            ' Clipping comes after the I/J averaging, so on the left a mean of 2 and -4 gives -1,
            ' which is then set to 0. The left side keeps only non-negative loads and the right
            ' side only non-positive ones.
            For i As Integer = 0 To NX
                MyQI(i) = Math.Max(MyQI(i), 0.0)
                MyQJ(i) = Math.Max(MyQJ(i), 0.0)
            Next
        Else
            For i As Integer = 0 To NX
                MyQI(i) = Math.Min(MyQI(i), 0.0)
                MyQJ(i) = Math.Min(MyQJ(i), 0.0)
            Next
        End If

        ' And update Qres with the difference
        If AddSurcharges Then
            If DR_SIDE <= 0 Then
                For j As Integer = 0 To Wres1.GetNd
                    ' The values are already signed for their side, so they are added without the
                    ' negation used in the unsmoothed routine.
                    If Wres1.SpLI(j).IsActive(MyN) Then MyW.QpresI(j, MyN) += MyQI(j)
                    If Wres1.SpLJ(j).IsActive(MyN) Then MyW.QpresJ(j, MyN) += MyQJ(j)

                Next
            Else
                For j As Integer = 0 To Wres1.GetNd
                    If Wres1.SpRI(j).IsActive(MyN) Then MyW.QpresI(j, MyN) += MyQI(j)
                    If Wres1.SpRJ(j).IsActive(MyN) Then MyW.QpresJ(j, MyN) += MyQJ(j)

                Next

            End If

        Else
            If DR_SIDE <= 0 Then
                For j As Integer = 0 To Wres1.GetNd
                    If Wres1.SpLI(j).IsActive(MyN) Then MyW.QpresI(j, MyN) = MyQI(j)
                    If Wres1.SpLJ(j).IsActive(MyN) Then MyW.QpresJ(j, MyN) = MyQJ(j)


                Next
            Else
                For j As Integer = 0 To Wres1.GetNd
                    If Wres1.SpRI(j).IsActive(MyN) Then MyW.QpresI(j, MyN) = MyQI(j)
                    If Wres1.SpRJ(j).IsActive(MyN) Then MyW.QpresJ(j, MyN) = MyQJ(j)

                Next


            End If


        End If

    End Sub

    Public Function DrivingSideBasic(ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByRef MyN As Integer) As Integer

        ' see drivingside documentation
        Dim DR_SIDE As Integer = DrivingSideBasic(DS.Staging(Windex).S(MyN))
        ' The surface-based value is passed into PARATIE_DrivingSide, and its result is returned
        ' unchanged.
        DR_SIDE = PARATIE_DrivingSide(Windex, DS, DR_SIDE)
        Return DR_SIDE

    End Function
    ''' <summary>
    ''' Compares the last point of SurfaceL with the first point of SurfaceR. Left higher gives -1,
    ''' left lower gives 1, equal gives 0.
    ''' </summary>
    Public Function DrivingSideBasic(ByRef ST As MOD_StageClass.Stage) As Integer
        Dim DR_SIDE As Integer = 0
        If ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y > ST.SurfaceR(0).Y Then
            ' The left side surface is higher than the right side surface
            DR_SIDE = -1
        ElseIf ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y < ST.SurfaceR(0).Y Then
            ' The left side surface is lower than the right side surface
            DR_SIDE = 1
        End If
        Return DR_SIDE
    End Function
    ''' <summary>
    ''' Returns -1 when the left side drives, 1 when the right side drives, and 0 when no rule
    ''' decides. The checks run in order and the first that decides wins: PARATIE_DrivingSide,
    ''' surface levels at the wall, equal water levels with a right wall, water levels against
    ''' WallBottomActive, and finally the stage scan.
    ''' </summary>
    Public Function DrivingSide(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef myST As MOD_StageClass.Stage, ByRef MySTF As MOD_StageClass.Stage, ByRef GWT As MODwater.GroundWaterStageData, ByRef MyB As MOD_BoringClass.Boring, ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean, ByRef Winst As MOD_WallResults.WallInstance, ByRef p3 As MOD_3D_Project.Project3D_Deep) As Integer

        ' This procedure determines which side is the "driving side"
        ' Driving side is a section where Ka is maximum and Ko minimum
        ' DR_SIDE=-1 !!!!!
        ' DR_SIDE = 0 both sides are driving (BOUNDARY CONDITION)
        ' DR_SIDE = +1!!!!
        Dim DR_SIDE As Integer = 0, Nx As Integer
        Dim muI As Integer, EL As Double
        Dim T1 As Double, T2 As Double
        Dim j As Integer, stepb As Integer
        Nx = myST.SurfaceL.GetUpperBound(0)
        Try

            'Scan the whole excavation and count the different prevailing direction
            'The sense of the driving side is defined by the "majority" of stages
            DR_SIDE = PARATIE_DrivingSide(Windex, DS, DR_SIDE)
            If DR_SIDE <> 0 Then
                'Exit from here
            ElseIf myST.SurfaceL(Nx).Y <> myST.SurfaceR(0).Y Then
                ' The left side surface is higher than the right side surface
                If myST.SurfaceL(Nx).Y > myST.SurfaceR(0).Y Then
                    DR_SIDE = -1
                Else
                    DR_SIDE = 1
                End If
            ElseIf myST.SurfaceL(Nx).Y = myST.SurfaceR(0).Y Then
                ' Water levels count as equal when they agree after rounding to one decimal, e.g.
                ' 5.04 and 4.96 both give 5.0.
                If DS.UseRightWall AndAlso Math.Round(myST.Water.Z, 1) = Math.Round(myST.Water.Zexc, 1) Then
                    'dont use the water unless both sides have different levels
                    Select Case Windex
                        ' This case can only set -1. It compares the left top of staging 0 with
                        ' the right surface of staging 1.
                        Case 0 'WINDEX=0--> typically , the windex1 (callers=1) only fire during unrestrained, and windex2=restrained (callers=2)

                            EL = DS.Staging(1).S(MyN).SurfaceR(0).Y
                            If DS.Staging(0).S(MyN).SurfaceL(DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).Y > EL Then DR_SIDE = -1
                        ' This case can only set 1, and only when the staging 0 left top lies
                        ' below both other surfaces.
                        Case 1
                            EL = DS.Staging(0).S(MyN).SurfaceL(DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).Y

                            'We use the rule: If the excavated side is lower than the other side then the excavated side is the driving side
                            If EL < DS.Staging(0).S(MyN).SurfaceR(0).Y And EL < myST.SurfaceL(Nx).Y Then
                                DR_SIDE = 1
                            End If
                    End Select
                ElseIf Not myST.Water.UseCustomSurface AndAlso myST.Water.Z > myST.Water.Zexc AndAlso myST.Water.Z > myST.WallBottomActive Then

                    ' The left side water table is higher than the right side water table and the left water level is higher than the maximum depth
                    ' For consistency purposes, this case is treated like if
                    ' the left side surface is higher than the right side surface
                    DR_SIDE = -1
                ElseIf Not myST.Water.UseCustomSurface AndAlso myST.Water.Z < myST.Water.Zexc AndAlso myST.Water.Zexc > myST.WallBottomActive Then

                    ' The left side water table is lower than the right side water table and the left exc water level is lower than the maximum depth
                    ' For consistency purposes, this case is treated like if
                    ' the left side surface is lower than the right side surface
                    DR_SIDE = 1
                Else
                    'The GWT are the same on both sides or are higher than the excavation depth
                    j = MyN
                    If Windex = 0 And MyN < DS.GetNumberOfStages Then
                        ' Later stages are scanned in order, and the first one that decides leaves
                        ' through Exit Try to the Return. If none decides, DR_SIDE stays 0.
                        For j = MyN + 1 To DS.GetNumberOfStages

                            Nx = DS.Staging(0).S(j).SurfaceL.GetUpperBound(0)
                            If DS.Staging(0).S(j).SurfaceL(Nx).Y > DS.Staging(0).S(j).SurfaceR(0).Y Then
                                ' The left side surface is higher than the right side surface
                                DR_SIDE = -1
                                Exit Try
                            ElseIf DS.Staging(0).S(j).SurfaceL(Nx).Y < DS.Staging(0).S(j).SurfaceR(0).Y Then
                                ' The left side surface is lower than the right side surface
                                DR_SIDE = 1
                                Exit Try
                            Else
                                ' The left and right side surfaces are the same
                                ' Check the GWT
                                T1 = AverageStageSurfaceEL(DS.Staging(0).S(j).SurfaceL)
                                T2 = AverageStageSurfaceEL(DS.Staging(0).S(j).SurfaceR)
                                If DS.Staging(0).S(j).WaveSettings.DesignMethod > 0 Then
                                    stepb = DS.Staging(0).S(j).WaveSettings.WaterTypeDirectionLeft(DS.Staging(0).S(j))
                                    muI = DS.Staging(0).S(j).WaveSettings.WaterTypeDirectionRight(DS.Staging(0).S(j))
                                    ' The left test is made first, so a stage meeting both tests
                                    ' counts as left driving.
                                    If stepb > 0 Or muI < 0 Then
                                        'LEFT SIDE
                                        'this stage has a wet side on the right side, so surely is not a dominating stage
                                        DR_SIDE = -1
                                        Exit Try
                                    ElseIf stepb < 0 Or muI > 1 Then
                                        'RIGHT SIDE
                                        'this stage has a wet side on the right side
                                        DR_SIDE = 1
                                        Exit Try
                                    End If
                                End If
                                If T1 > T2 Then
                                    ' The left side GWT is higher than the right side GWT
                                    DR_SIDE = -1
                                    Exit Try
                                ElseIf T1 < T2 Then
                                    ' The left side water table is lower than the right side water table
                                    DR_SIDE = 1
                                    Exit Try
                                End If
                            End If

                        Next j
                    ElseIf Windex = 1 And MyN < DS.GetNumberOfStages Then
                        Nx = DS.Staging(1).S(j).SurfaceL.GetUpperBound(0)
                        If DS.Staging(1).S(j).SurfaceL(Nx).Y > DS.Staging(1).S(j).SurfaceR(0).Y Then
                            ' The left side surface is higher than the right side surface
                            DR_SIDE = -1
                            Exit Try
                        ElseIf DS.Staging(1).S(j).SurfaceL(Nx).Y < DS.Staging(1).S(j).SurfaceR(0).Y Then
                            ' The left side surface is lower than the right side surface
                            DR_SIDE = 1
                            Exit Try
                        Else
                            ' The left and right side surfaces are the same
                            ' Check the GWT
                            T1 = AverageStageSurfaceEL(DS.Staging(1).S(j).SurfaceL)
                            T2 = AverageStageSurfaceEL(DS.Staging(1).S(j).SurfaceR)
                            If DS.Staging(1).S(j).WaveSettings.DesignMethod > 0 Then
                                stepb = DS.Staging(1).S(j).WaveSettings.WaterTypeDirectionLeft(DS.Staging(1).S(j))
                                muI = DS.Staging(1).S(j).WaveSettings.WaterTypeDirectionRight(DS.Staging(1).S(j))
                                If stepb > 0 Or muI < 0 Then
                                    'LEFT SIDE
                                    'this stage has a wet side on the right side, so surely is not a dominating stage
                                    DR_SIDE = -1
                                    Exit Try
                                ElseIf stepb < 0 Or muI > 1 Then
                                    'RIGHT SIDE
                                    'this stage has a wet side on the right side
                                    DR_SIDE = 1
                                    Exit Try
                                End If
                            End If
                            If T1 > T2 Then
                                ' The left side GWT is higher than the right side GWT
                                DR_SIDE = -1
                            ElseIf T1 < T2 Then
                                ' The left side water table is lower than the right side water table
                                DR_SIDE = 1
                            End If
                        End If

                    Else
                        ' Beyond the last stage, or for any other staging index, the default is
                        ' -1, and equal averages leave it at -1.
                        DR_SIDE = -1
                        ' The left and right side surfaces are the same
                        ' Check the GWT
                        T1 = AverageStageSurfaceEL(DS.Staging(Windex).S(j).SurfaceL)
                        T2 = AverageStageSurfaceEL(DS.Staging(Windex).S(j).SurfaceR)
                        If DS.Staging(Windex).S(j).WaveSettings.DesignMethod > 0 Then
                            stepb = DS.Staging(Windex).S(j).WaveSettings.WaterTypeDirectionLeft(DS.Staging(Windex).S(j))
                            muI = DS.Staging(Windex).S(j).WaveSettings.WaterTypeDirectionRight(DS.Staging(Windex).S(j))
                            If stepb > 0 Or muI < 0 Then
                                'LEFT SIDE
                                'this stage has a wet side on the right side, so surely is not a dominating stage
                                DR_SIDE = -1
                                Exit Try
                            ElseIf stepb < 0 Or muI > 1 Then
                                'RIGHT SIDE
                                'this stage has a wet side on the right side
                                DR_SIDE = 1
                                Exit Try
                            End If
                        End If
                        If T1 > T2 Then
                            ' The left side GWT is higher than the right side GWT
                            DR_SIDE = -1
                            Exit Try
                        ElseIf T1 < T2 Then
                            ' The left side water table is lower than the right side water table
                            DR_SIDE = 1

                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception in the checks above falls back to comparing the current stage's
            ' surfaces at the wall.
            Nx = myST.SurfaceL.GetUpperBound(0)
            If myST.SurfaceL(Nx).Y > myST.SurfaceR(0).Y Then
                DR_SIDE = -1
            ElseIf myST.SurfaceL(Nx).Y < myST.SurfaceR(0).Y Then
                DR_SIDE = 1
            Else
                DR_SIDE = 0
            End If

        End Try

        Return DR_SIDE

    End Function

    Public Function AverageStageSurfaceEL(ByRef S() As MODgraphs.Dpoint) As Double
        ' Because of On Error Resume Next, a Nothing array returns 0: the failed reads are skipped
        ' and 0 is divided by 1. An empty array returns NaN from 0/0. Example: elevations 10, 12
        ' and 14 give 12.
        On Error Resume Next
        Dim NX As Integer
        NX = S.GetUpperBound(0)
        For i As Integer = 0 To NX
            AverageStageSurfaceEL += S(i).Y
        Next
        AverageStageSurfaceEL /= (1 + NX)
    End Function


    Public Sub Drive_Ka(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal MySide As Integer)

        ' A MySide of 0, or any value other than -1 and 1, changes nothing.
        If MySide = -1 Then
            For i As Integer = 0 To MyW.Nd
                ' CInt of True is -1 in Visual Basic, so the product is -Sa for an active spring
                ' and 0 for an inactive one. Abs restores the magnitude, giving R = |Sa| or 0.
                MyW.SpLI(i).R(MyN) = Math.Abs(MyW.SpLI(i).Sa(MyN) * CInt(MyW.SpLI(i).IsActive(MyN)))
                MyW.SpLJ(i).R(MyN) = Math.Abs(MyW.SpLJ(i).Sa(MyN) * CInt(MyW.SpLJ(i).IsActive(MyN)))
            Next
            ' Set after the loop so the J end of the last node carries no load even when it is
            ' active.
            MyW.SpLJ(MyW.Nd).R(MyN) = 0

        End If

        If MySide = 1 Then
            For i As Integer = 0 To MyW.Nd
                MyW.SpRI(i).R(MyN) = Math.Abs(MyW.SpRI(i).Sa(MyN) * CInt(MyW.SpRI(i).IsActive(MyN)))
                MyW.SpRJ(i).R(MyN) = Math.Abs(MyW.SpRJ(i).Sa(MyN) * CInt(MyW.SpRJ(i).IsActive(MyN)))


            Next
            MyW.SpRJ(MyW.Nd).R(MyN) = 0
        End If

    End Sub
    Public Sub Drive_Ka(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal MySide As Integer, ByRef Itop As Integer, ByRef Ibot As Integer)

        If MySide = -1 Then
            Dim i = Itop
            MyW.SpLJ(i).R(MyN) = Math.Abs(MyW.SpLJ(i).Sa(MyN) * CInt(MyW.SpLJ(i).IsActive(MyN)))
            For i = Itop + 1 To Ibot - 1
                MyW.SpLI(i).R(MyN) = Math.Abs(MyW.SpLI(i).Sa(MyN) * CInt(MyW.SpLI(i).IsActive(MyN)))
                MyW.SpLJ(i).R(MyN) = Math.Abs(MyW.SpLJ(i).Sa(MyN) * CInt(MyW.SpLJ(i).IsActive(MyN)))
            Next

            i = Ibot
            MyW.SpLI(i).R(MyN) = Math.Abs(MyW.SpLI(i).Sa(MyN) * CInt(MyW.SpLI(i).IsActive(MyN)))

            If MyW.RES.EL.GetUpperBound(0) = Ibot Then

                MyW.SpLJ(MyW.Nd).R(MyN) = 0
            End If

        End If

        If MySide = 1 Then
            Dim i = Itop
            MyW.SpRJ(i).R(MyN) = Math.Abs(MyW.SpRJ(i).Sa(MyN) * CInt(MyW.SpRJ(i).IsActive(MyN)))
            For i = Itop + 1 To Ibot - 1
                MyW.SpRI(i).R(MyN) = Math.Abs(MyW.SpRI(i).Sa(MyN) * CInt(MyW.SpRI(i).IsActive(MyN)))
                MyW.SpRJ(i).R(MyN) = Math.Abs(MyW.SpRJ(i).Sa(MyN) * CInt(MyW.SpRJ(i).IsActive(MyN)))
            Next

            i = Ibot
            MyW.SpRI(i).R(MyN) = Math.Abs(MyW.SpRI(i).Sa(MyN) * CInt(MyW.SpRI(i).IsActive(MyN)))

            If MyW.RES.EL.GetUpperBound(0) = Ibot Then
                MyW.SpRJ(MyW.Nd).R(MyN) = 0
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same as Drive_Ka but uses the at-rest value So instead of Sa.
    ''' </summary>
    Public Sub Drive_Ko(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal MySide As Integer)
        If MySide = -1 Then
            For i = 0 To MyW.Nd
                MyW.SpLI(i).R(MyN) = Math.Abs(MyW.SpLI(i).So(MyN) * CInt(MyW.SpLI(i).IsActive(MyN)))
                MyW.SpLJ(i).R(MyN) = Math.Abs(MyW.SpLJ(i).So(MyN) * CInt(MyW.SpLJ(i).IsActive(MyN)))

            Next
            MyW.SpLJ(MyW.Nd).R(MyN) = 0

        End If

        If MySide = 1 Then
            For i = 0 To MyW.Nd
                MyW.SpRI(i).R(MyN) = Math.Abs(MyW.SpRI(i).So(MyN) * CInt(MyW.SpRI(i).IsActive(MyN)))
                MyW.SpRJ(i).R(MyN) = Math.Abs(MyW.SpRJ(i).So(MyN) * CInt(MyW.SpRJ(i).IsActive(MyN)))

            Next
            MyW.SpRJ(MyW.Nd).R(MyN) = 0

        End If

    End Sub
    Public Sub Drive_KaKo(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal MySide As Integer, ByRef RAT_KaKo As Double)

        If MySide = -1 Then

            For i = 0 To MyW.Nd
                ' Interpolates between active and at-rest: RAT_KaKo 0 gives Sa and 1 gives So.
                ' Example: Sa 10, So 16 and RAT 0.5 give 13.
                MyW.SpLI(i).R(MyN) = Math.Abs((MyW.SpLI(i).Sa(MyN) + RAT_KaKo * (MyW.SpLI(i).So(MyN) - MyW.SpLI(i).Sa(MyN))) * CInt(MyW.SpLI(i).IsActive(MyN)))
                MyW.SpLJ(i).R(MyN) = Math.Abs((MyW.SpLJ(i).Sa(MyN) + RAT_KaKo * (MyW.SpLJ(i).So(MyN) - MyW.SpLJ(i).Sa(MyN))) * CInt(MyW.SpLJ(i).IsActive(MyN)))


            Next
            MyW.SpLJ(MyW.Nd).R(MyN) = 0

        End If

        If MySide = 1 Then

            For i = 0 To MyW.Nd
                MyW.SpRI(i).R(MyN) = Math.Abs((MyW.SpRI(i).Sa(MyN) + RAT_KaKo * (MyW.SpRI(i).So(MyN) - MyW.SpRI(i).Sa(MyN))) * CInt(MyW.SpRI(i).IsActive(MyN)))
                MyW.SpRJ(i).R(MyN) = Math.Abs((MyW.SpRJ(i).Sa(MyN) + RAT_KaKo * (MyW.SpRJ(i).So(MyN) - MyW.SpRJ(i).Sa(MyN))) * CInt(MyW.SpRJ(i).IsActive(MyN)))


            Next
            MyW.SpRJ(MyW.Nd).R(MyN) = 0
        End If

    End Sub
    ''' <summary>
    ''' Scales the R values already set, so it must follow Drive_Ka, Drive_Ko or Drive_KaKo. Abs
    ''' keeps the result non-negative even for a negative LF. Example: LF 1.2 turns R = 10 into 12.
    ''' </summary>
    Public Sub Drive_KaMult(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal MySide As Integer, ByRef LF As Double)
        ' Load Factor Setting:
        ' 1.Multiplayer
        ' 2.Load Factor

        If MySide = -1 Then
            For i = 0 To MyW.Nd
                MyW.SpLI(i).R(MyN) = Math.Abs(LF * MyW.SpLI(i).R(MyN))
                MyW.SpLJ(i).R(MyN) = Math.Abs(LF * MyW.SpLJ(i).R(MyN))
            Next
            MyW.SpLJ(MyW.Nd).R(MyN) = 0
        End If

        If MySide = 1 Then
            For i = 0 To MyW.Nd
                MyW.SpRI(i).R(MyN) = Math.Abs(LF * MyW.SpRI(i).R(MyN))
                MyW.SpRJ(i).R(MyN) = Math.Abs(LF * MyW.SpRJ(i).R(MyN))
            Next
            MyW.SpRJ(MyW.Nd).R(MyN) = 0

        End If

    End Sub

End Module
