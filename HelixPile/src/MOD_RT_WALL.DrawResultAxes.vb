' Builds and draws the stacked result axes above a retaining-wall section, and draws dimension
' lines along a wall outline. Draw_MyXaxis_RT_Wall makes one axis for each result group switched
' on in the DrawMyResults flags and records the group kind in AxType. It scans the stage results
' of one wall, or of all walls, for a lower bound W1 and an upper bound S1 per axis, and rounds
' them onto multiples of the major grid. It then fills the matching MyG GraphSetting, sizes its
' horizontal scale to the room on each side of the wall, and calls MODgraphs.DrawXAxis for each
' axis, stacking them upward. RT_Wall_DrawDimensions works independently: it maps outline points
' to the screen with the same Xo/Xmin and Ymax mapping and calls MODgraphs.DrawDimension for
' horizontal or vertical steps long enough to label.
Imports DeepEx
Imports System.Windows.Forms

Partial Module MOD_RT_WALL



    ''' <summary>
    ''' MyN is the column used in every result array and the S() entry checked for active walls.
    ''' Windex chooses the wall whose geometry fixes the screen positions. AxType and MyG are
    ''' resized and filled in place, so the caller reads the axis list and settings back from them.
    ''' CheckALL widens the range scan to all walls.
    ''' </summary>
    Public Sub Draw_MyXaxis_RT_Wall(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByRef MyG() As MODgraphs.GraphSetting, ByVal MyGS As MODgraphs.GraphSetting, ByRef AxType() As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByVal CheckALL As Boolean, ByVal Windex As Integer, ByRef MyInfo As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyFontTitle As Font, ByRef MyFont As Font, Optional ByVal ForceScaleX As Boolean = False, Optional ByRef MyGRB() As MODgraphs.GraphSetting = Nothing)
        Dim Xmin As Double
        Dim Scale As Double
        Dim ScaleX As Double
        Dim U As String
        Dim mm As Integer
        Dim ub As Integer
        Dim W1 As Double
        Dim S1 As Double
        Dim NumRes As Integer
        Dim DrawWaterPressure As Boolean
        Dim DrawVerticalStress As Boolean
        Dim DrawWavePressure As Boolean
        Dim I As Integer
        Dim JJ As Integer
        Dim iw As Integer
        Dim BV As Double
        Dim BVR As Double
        Dim XpS As Double
        U = " "
        ' The names are crossed: Scale holds the horizontal model scale and multiplies x
        ' distances, while ScaleX holds the vertical one and multiplies elevations throughout this
        ' method.
        Scale = MyGS.ScaleX
        ScaleX = MyGS.ScaleY
        Dim fb As New System.Drawing.SolidBrush(Color.Black)
        Dim X3, Y3, XC, Xpr As Integer
        Xmin = MyGS.Xmin
        ' X3 is the screen x of the wall; every axis is later shifted so that its zero value sits
        ' here.
        X3 = Xo + (DS.Staging(Windex).MyWall.X - Xmin) * Scale
        Dim tmax As Double = DS.Staging(Windex).MyWall.Top
        ' A custom axis elevation raises tmax by the stored difference, so the whole stack of axes
        ' moves up with it.
        If DS.UseCustomResultAxisElevation Then
            tmax = tmax + DS.CustomAxisElevationDifference
        End If
        ' Screen y grows downward, so a higher tmax gives a smaller Y3.
        Y3 = Yo + (MyGS.Ymax - tmax) * ScaleX
        ' XC is the right-hand screen limit: the span from the first left surface point to the
        ' right x limit of S(0), offset from Xo. The positive side of each axis must fit between
        ' X3 and XC.
        XC = Xo + (DS.Staging(Windex).S(0).GetRightXLimit - DS.Staging(Windex).S(0).SurfaceL(0).X) * Scale
        If CheckALL Then
            If DS.GetNumberOfWalls > 0 Then
                Dim RR As Integer = Windex
                Select Case RR
                    Case 0
                        ' When all walls are scanned and Windex is 0, the right limit is clipped
                        ' to two thirds of the way from wall 0 to wall 1, so positive values stay
                        ' short of the second wall.
                        XC = System.Math.Min(XC, Xo + (DS.Staging(0).MyWall.X + (DS.Staging(1).MyWall.X - DS.Staging(0).MyWall.X) * 2 / 3 - Xmin) * Scale)
                End Select
            End If
        End If


        ' mm is the highest axis index, and -1 means no axis. Flags 0, 1, 2, 6, 7, 23 and 49 all
        ' share pressure axis 0. Some of them also set the switches later passed to
        ' Set_RT_Wall_ResultScale.
        mm = -1
        If ModMain.DrawMyResults(0) = True Then
            mm = 0
        End If
        If ModMain.DrawMyResults(1) = True Then
            mm = 0
            DrawVerticalStress = True
        End If
        If ModMain.DrawMyResults(2) = True Then
            mm = 0
            DrawVerticalStress = True
        End If
        If ModMain.DrawMyResults(6) = True Then
            mm = 0
            DrawWaterPressure = True
        End If
        If ModMain.DrawMyResults(7) = True Then
            mm = 0
        End If
        If ModMain.DrawMyResults(23) = True Then
            mm = 0
        End If
        If ModMain.DrawMyResults(49) Then
            mm = 0
            DrawWavePressure = True
        End If


        If mm >= 0 Then
            ReDim Preserve AxType(mm)
            AxType(mm) = 0
        End If
        ' Flags 8, 9 and 10 add axis types 1, 2 and 3 (moment, shear, displacement) in that order.
        ' For example, with flags 0, 9 and 28 set, AxType becomes {0, 2, 4}.
        For I = 8 To 10
            If ModMain.DrawMyResults(I) = True And I <> 23 Then
                mm = mm + 1
                ReDim Preserve AxType(mm)
                AxType(mm) = I - 7
            End If
        Next
        ' Flags 28 and 35 share a single axis of type 4.
        If ModMain.DrawMyResults(28) = True Or ModMain.DrawMyResults(35) = True Then
            mm = mm + 1
            ReDim Preserve AxType(mm)
            AxType(mm) = 4
        End If
        ' DoneAx marks axes whose default range, grid and label are already applied. With mm = -1
        ' the array is empty and nothing below runs.
        Dim DoneAx(mm) As Boolean


        For I = 0 To mm
            DoneAx(I) = False
        Next


        ' Primo to Ultimo is an inclusive range of Staging indexes; without CheckALL only wall
        ' Windex is scanned.
        Dim Primo, Ultimo As Integer
        If CheckALL = True Then
            Primo = 0
            Ultimo = DS.GetNumberOfWalls()
        Else
            Primo = Windex
            Ultimo = Windex

        End If
        If mm >= 0 Then

            ' ReDim Preserve keeps existing MyG entries, so any property not assigned below keeps
            ' its earlier value.
            ReDim Preserve MyG(mm)

            ' W1 and S1 carry over through the iw loop. Each active wall widens the range left by
            ' the previous one (already rounded), and the range is reset only after all walls.
            For JJ = 0 To mm

                For iw = Primo To Ultimo


                    ' Walls with no active wall at column MyN are skipped. If none is active,
                    ' MyG(JJ) is left as it was.
                    If DS.Staging(iw).S(MyN).AnyWallIsActive Then


                        Select Case AxType(JJ)
                            Case 0
                                ' Defaults are applied only on the first active wall. They give a
                                ' minimum span so that small results still produce a readable
                                ' axis, and they set the grid spacing and the unit label U.
                                If DoneAx(JJ) = False Then

                                    Select Case MyInfo.UnitSystem
                                        Case 1
                                            W1 = 1
                                            S1 = 1
                                            MyG(JJ).MajorGridX = 1
                                            MyG(JJ).MinorGridX = 0.25
                                            U = "(ksf)"
                                        Case 4
                                            W1 = 1
                                            S1 = 1
                                            MyG(JJ).MajorGridX = 5
                                            MyG(JJ).MinorGridX = 1
                                            U = "(" & MyInfo.UnitS & ")"
                                        Case Else
                                            W1 = 10
                                            S1 = 10
                                            MyG(JJ).MajorGridX = 50
                                            MyG(JJ).MinorGridX = 10
                                            U = "(" & MyInfo.UnitS & ")"
                                    End Select

                                    ' LangNumber 1 selects the Italian label; any other value
                                    ' selects English.
                                    If LangNumber <> 1 Then
                                        U = "Pressures " & U
                                    Else
                                        U = "Pressioni " & U
                                    End If
                                End If
                                NumRes = DS.Staging(iw).Wres.Nd
                                ' Nd is used as an inclusive upper index, so NumRes + 1 rows are
                                ' read.
                                For I = 0 To NumRes

                                    ' For these pressures W1 collects the largest left-side value
                                    ' and S1 the largest right-side value. Both stay positive
                                    ' until W1 is negated further down, so left pressures plot to
                                    ' the left of the wall.
                                    If ModMain.DrawMyResults(0) = True Then

                                        BV = DS.Staging(iw).Wres.SpLI(I).R(MyN)
                                        W1 = System.Math.Max(BV, W1)
                                        BV = DS.Staging(iw).Wres.SpLJ(I).R(MyN)
                                        W1 = System.Math.Max(BV, W1)

                                        BV = DS.Staging(iw).Wres.SpRI(I).R(MyN)
                                        S1 = System.Math.Max(BV, S1)
                                        BV = DS.Staging(iw).Wres.SpRJ(I).R(MyN)
                                        S1 = System.Math.Max(BV, S1)
                                    End If
                                    If ModMain.DrawMyResults(1) = True Then
                                        BV = DS.Staging(iw).Wres.SvTL(I, MyN)
                                        W1 = System.Math.Max(BV, W1)
                                        BV = DS.Staging(iw).Wres.SvTR(I, MyN)
                                        S1 = System.Math.Max(BV, S1)
                                    End If

                                    If ModMain.DrawMyResults(2) = True Then
                                        BV = DS.Staging(iw).Wres.SvL(I, MyN)
                                        W1 = System.Math.Max(BV, W1)
                                        BV = DS.Staging(iw).Wres.SvR(I, MyN)
                                        S1 = System.Math.Max(BV, S1)
                                    End If

                                    If ModMain.DrawMyResults(6) = True Then
                                        BV = DS.Staging(iw).Wres.WpresL(I, MyN)
                                        W1 = System.Math.Max(BV, W1)
                                        BV = DS.Staging(iw).Wres.WpresR(I, MyN)
                                        S1 = System.Math.Max(BV, S1)
                                    End If
                                    If ModMain.DrawMyResults(7) = True Then
                                        Dim QBV, QSV As Double
                                        QBV = DS.Staging(iw).Wres.QpresI(I, MyN)
                                        QSV = DS.Staging(iw).Wres.QpresJ(I, MyN)
                                        W1 = System.Math.Max(System.Math.Abs(-QBV), W1)
                                        W1 = System.Math.Max(System.Math.Abs(-QSV), W1)
                                        S1 = System.Math.Max(QBV, S1)
                                        S1 = System.Math.Max(QSV, S1)
                                    End If
                                    If ModMain.DrawMyResults(23) = True Then
                                        Dim EQBV, EQSV As Double
                                        EQBV = DS.Staging(iw).Wres.EQI(I, MyN)
                                        EQSV = DS.Staging(iw).Wres.EQJ(I, MyN)
                                        W1 = System.Math.Max(System.Math.Abs(-EQBV), W1)
                                        W1 = System.Math.Max(System.Math.Abs(-EQSV), W1)
                                        S1 = System.Math.Max(EQBV, S1)
                                        S1 = System.Math.Max(EQSV, S1)
                                    End If
                                    ' Wave values lower W1 with Min, unlike the other pressures.
                                    ' Both uWaveL and uWaveR feed both bounds.
                                    If ModMain.DrawMyResults(49) = True Then
                                        Dim WVBL, WVBR As Double
                                        WVBL = DS.Staging(iw).Wres.uWaveL(I, MyN)
                                        W1 = System.Math.Min(WVBL, W1)
                                        WVBR = DS.Staging(iw).Wres.uWaveL(I, MyN)
                                        S1 = System.Math.Max(WVBR, S1)

                                        WVBL = DS.Staging(iw).Wres.uWaveR(I, MyN)
                                        W1 = System.Math.Min(WVBL, W1)
                                        WVBR = DS.Staging(iw).Wres.uWaveR(I, MyN)
                                        S1 = System.Math.Max(WVBR, S1)
                                    End If

                                Next
                                ' For an RT wall, XpS comes from Set_RT_Wall_ResultScale using S1
                                ' and the three switches, with its sign dropped. The axis is made
                                ' symmetric with W1 = -S1, and XpS later caps the scale of axis 0.
                                If DS.Staging(iw).MyWall.UseRT_Wall Then
                                    XpS = Set_RT_Wall_ResultScale(MyN, DS.Staging(iw).RT_Wal, DS.Staging(iw).S(MyN), MyGS, MyInfo, S1, DrawWaterPressure, DrawVerticalStress, DrawWavePressure)

                                    XpS = System.Math.Abs(XpS)
                                    W1 = -S1
                                End If

                            Case 1
                                If DoneAx(JJ) = False Then

                                    Select Case MyInfo.UnitSystem
                                        Case 1
                                            W1 = 10
                                            S1 = 10
                                            U = "(k-ft/ft)"
                                            MyG(JJ).MajorGridX = 50
                                            MyG(JJ).MinorGridX = 10
                                        Case 4
                                            W1 = 10
                                            S1 = 2
                                            U = "(" & MyInfo.UnitM & "/" & MyInfo.UnitL & ")"
                                            MyG(JJ).MajorGridX = 10
                                            MyG(JJ).MinorGridX = 2.5
                                        Case Else
                                            W1 = 100
                                            S1 = 25
                                            U = "(" & MyInfo.UnitM & "/" & MyInfo.UnitL & ")"
                                            MyG(JJ).MajorGridX = 50
                                            MyG(JJ).MinorGridX = 10
                                    End Select
                                    If ModMain.LangNumber <> 1 Then
                                        U = "Moment " & U
                                    Else
                                        U = "Momento " & U
                                    End If
                                End If
                                MyG(JJ).UseMinorGridX = True
                                NumRes = DS.Staging(iw).Wres.Nd
                                For I = 0 To NumRes


                                    ' Each node moment is divided by Wres.S and negated, so
                                    ' negative moments plot to the right.
                                    BV = -(DS.Staging(iw).Wres.RES.M(I, MyN) / DS.Staging(iw).Wres.S)

                                    W1 = System.Math.Min(BV, W1)
                                    S1 = System.Math.Max(BV, S1)

                                    ' Capacity curves widen the moment range: MultL is negated for
                                    ' the left bound and MultR widens the right bound. Walls of
                                    ' type RC_WALL_for_BE skip this step.
                                    If ModMain.Show_CapacityM = True AndAlso DS.Staging(iw).RT_Wal.Type <> RT_WAll_Type.RC_WALL_for_BE Then
                                        W1 = System.Math.Min(W1, -DS.Staging(iw).Wres.RES.MultL(I, MyN) / DS.Staging(iw).Wres.S)

                                        S1 = System.Math.Max(BV, S1)

                                        S1 = System.Math.Max(S1, DS.Staging(iw).Wres.RES.MultR(I, MyN) / DS.Staging(iw).Wres.S)
                                    End If

                                Next
                                ' Envelopes widen the range built from the per-node values.
                                If ModMain.Show_Envelopes = True Then
                                    ' MmaxP is negated into the left bound and MmaxN is negated
                                    ' into the right bound.
                                    W1 = System.Math.Min(W1, -DS.Staging(iw).Wres.RES.MmaxP / DS.Staging(iw).Wres.S)
                                    S1 = System.Math.Max(S1, -DS.Staging(iw).Wres.RES.MmaxN / DS.Staging(iw).Wres.S)

                                End If


                            Case 2
                                If DoneAx(JJ) = False Then

                                    Select Case MyInfo.UnitSystem
                                        Case 1
                                            W1 = 10
                                            S1 = 10
                                            U = "(k/ft)"
                                            MyG(JJ).MajorGridX = 10
                                            MyG(JJ).MinorGridX = 5
                                        Case Is >= 2
                                            W1 = 50
                                            S1 = 10
                                            U = "(" & MyInfo.UnitF & "/" & MyInfo.UnitL & ")"
                                            MyG(JJ).MajorGridX = 50
                                            MyG(JJ).MinorGridX = 10
                                    End Select
                                    If ModMain.LangNumber <> 1 Then
                                        U = "Shear " & U
                                    Else
                                        U = "Taglio " & U
                                    End If
                                End If


                                ' Shear uses the per-stage extremes rather than a node loop. Both
                                ' VmaxST and VminST are tested against both bounds.
                                BV = DS.Staging(iw).Wres.RES.VmaxST(MyN) / DS.Staging(iw).Wres.S
                                W1 = System.Math.Min(BV, W1)
                                S1 = System.Math.Max(BV, S1)

                                BVR = DS.Staging(iw).Wres.RES.VminST(MyN) / DS.Staging(iw).Wres.S
                                W1 = System.Math.Min(BVR, W1)
                                S1 = System.Math.Max(BVR, S1)
                                If ModMain.Show_Envelopes = True Then
                                    S1 = System.Math.Max(S1, DS.Staging(iw).Wres.RES.VmaxP / DS.Staging(iw).Wres.S)
                                    W1 = System.Math.Min(W1, DS.Staging(iw).Wres.RES.VmaxN / DS.Staging(iw).Wres.S)
                                End If

                                ' Global envelopes can only widen the range already found.
                                If ModMain.Show_GlobalEnvelopes = True Then
                                    S1 = System.Math.Max(S1, DS.Staging(iw).Wres.RES.VmaxGlobal / DS.Staging(iw).Wres.S)
                                    W1 = System.Math.Min(W1, DS.Staging(iw).Wres.RES.VminGlobal / DS.Staging(iw).Wres.S)
                                End If
                                ' Capacity rows holding NaN are skipped, because Math.Min and
                                ' Math.Max return NaN when given one, which would spoil the bound.
                                If ModMain.Show_CapacityV = True AndAlso DS.Staging(iw).RT_Wal.Type <> RT_WAll_Type.RC_WALL_for_BE Then
                                    ub = DS.Staging(iw).Wres.RES.VultL.GetUpperBound(0)
                                    For I = 0 To ub
                                        If Not Double.IsNaN(DS.Staging(iw).Wres.RES.VultL(I, MyN)) Then
                                            W1 = System.Math.Min(W1, -DS.Staging(iw).Wres.RES.VultL(I, MyN) / DS.Staging(iw).Wres.S)
                                            S1 = System.Math.Max(BV, S1)
                                            S1 = System.Math.Max(S1, DS.Staging(iw).Wres.RES.VultR(I, MyN) / DS.Staging(iw).Wres.S)

                                        End If

                                    Next

                                End If

                            Case 3
                                If DoneAx(JJ) = False Then

                                    Select Case MyInfo.UnitSystem
                                        Case 1
                                            W1 = 1
                                            S1 = 1
                                            U = "(inch)"
                                            MyG(JJ).MajorGridX = 1
                                            MyG(JJ).MinorGridX = 0.25
                                        Case Is >= 2
                                            W1 = 2
                                            S1 = 0.5
                                            U = MyInfo.UnitD
                                            MyG(JJ).MajorGridX = 2
                                            MyG(JJ).MinorGridX = 0.5

                                    End Select
                                End If

                                ' Every row of dx in column MyN is scanned, with no fixed default
                                ' once the first wall is done.
                                ub = DS.Staging(iw).Wres.dx.GetUpperBound(0)
                                For I = 0 To ub
                                    BV = DS.Staging(iw).Wres.dx(I, MyN)
                                    W1 = System.Math.Min(BV, W1)
                                    S1 = System.Math.Max(BV, S1)
                                Next

                                ' Large displacements get a coarser grid, and the second test
                                ' overrides the first: S1 = 45 ends with major 30 and minor 5.
                                If System.Math.Abs(W1) > 10 Or System.Math.Abs(S1) > 10 Then
                                    MyG(JJ).MajorGridX = 10
                                    MyG(JJ).MinorGridX = 1
                                End If
                                If System.Math.Abs(W1) > 30 Or System.Math.Abs(S1) > 30 Then
                                    MyG(JJ).MajorGridX = 30
                                    MyG(JJ).MinorGridX = 5
                                End If

                            Case 4
                                If DoneAx(JJ) = False Then

                                    Select Case MyInfo.UnitSystem
                                        Case 1
                                            W1 = 10
                                            S1 = 10
                                            U = "(k/ft)"
                                            MyG(JJ).MajorGridX = 10
                                            MyG(JJ).MinorGridX = 5
                                        Case Is >= 2
                                            W1 = 50
                                            S1 = 50
                                            U = "(" & MyInfo.UnitF & "/" & MyInfo.UnitL & ")"
                                            MyG(JJ).MajorGridX = 50
                                            MyG(JJ).MinorGridX = 10
                                    End Select
                                    ' When flag 35 is set and ShapeType is 2, the hoop prefix is
                                    ' added in front of the axial one, giving labels such as "Hoop
                                    ' force Axial (" followed by the units.
                                    If ModMain.DrawMyResults(28) = True Then
                                        If ModMain.LangNumber <> 1 Then
                                            U = "Axial " & U
                                        Else
                                            U = "Azione assiale " & U
                                        End If
                                    End If
                                    If ModMain.DrawMyResults(35) = True And DS.ShapeType = 2 Then
                                        If ModMain.LangNumber <> 1 Then
                                            U = "Hoop force " & U
                                        Else
                                            U = "Azione radiale " & U
                                        End If
                                    End If
                                End If

                                ' Axial extremes are divided by Wres.S, while the hoop bounds are
                                ' used as stored.
                                BV = DS.Staging(iw).Wres.RES.PminST(MyN) / DS.Staging(iw).Wres.S
                                W1 = System.Math.Min(BV, W1)

                                BV = DS.Staging(iw).Wres.RES.PmaxST(MyN) / DS.Staging(iw).Wres.S
                                S1 = System.Math.Max(BV, S1)

                                W1 = System.Math.Min(DS.Staging(iw).Wres.RES.HoopMin(MyN), W1)
                                S1 = System.Math.Max(DS.Staging(iw).Wres.RES.HoopMax(MyN), S1)

                                If ModMain.Show_Envelopes = True Then
                                    ' These lines assign rather than widen, so they replace the
                                    ' range gathered so far with the envelope values.
                                    S1 = DS.Staging(iw).Wres.RES.Pmax / DS.Staging(iw).Wres.S
                                    W1 = DS.Staging(iw).Wres.RES.Pmin / DS.Staging(iw).Wres.S
                                    If ModMain.DrawMyResults(35) = True And DS.ShapeType = 2 Then
                                        S1 = System.Math.Max(DS.Staging(iw).Wres.RES.HoopMaxALL, S1)
                                        W1 = System.Math.Min(DS.Staging(iw).Wres.RES.HoopMinAll, W1)
                                    End If
                                End If
                                ' Geotechnical capacities add the last compression row to the
                                ' right bound and the negated first tension row to the left bound.
                                If DS.Staging(iw).S(MyN).AxialGeoIsCalculated Then
                                    S1 = System.Math.Max(S1, DS.Staging(iw).Wres.PaxialCapCompressionGEO(DS.Staging(iw).Wres.PaxialCapCompressionGEO.GetUpperBound(0), MyN) / DS.Staging(iw).Wres.S)
                                    W1 = System.Math.Min(W1, -DS.Staging(iw).Wres.PaxialCapTensionGEO(0, MyN) / DS.Staging(iw).Wres.S)
                                End If

                        End Select

                        ' When both bounds fit inside one minor step, the grid is refined. For
                        ' example, major 50 and minor 10 with W1 = -4 and S1 = 8 become major 10
                        ' and minor 2.5.
                        If System.Math.Abs(W1) <= MyG(JJ).MinorGridX And System.Math.Abs(S1) <= MyG(JJ).MinorGridX Then
                            MyG(JJ).MajorGridX = MyG(JJ).MinorGridX
                            MyG(JJ).MinorGridX *= 0.25
                        End If
                        ' W1 is always the left end of the axis, so it is forced to zero or below.
                        If W1 > 0 Then
                            W1 = -W1
                        End If

                        ' W1 is rounded away from zero to a multiple of the major grid. For
                        ' example, -37 with major 10 gives -40, while -30 stays -30, and 0 stays
                        ' 0.
                        If (-Int(System.Math.Abs(W1 / MyG(JJ).MajorGridX)) * MyG(JJ).MajorGridX) <> W1 Then
                            W1 = -Int(System.Math.Abs(W1 / MyG(JJ).MajorGridX)) * MyG(JJ).MajorGridX - MyG(JJ).MajorGridX
                        Else
                            W1 = -Int(System.Math.Abs(W1 / MyG(JJ).MajorGridX)) * MyG(JJ).MajorGridX
                        End If

                        ' S1 is rounded up to a multiple of the major grid. For example, 123 with
                        ' major 50 gives 150, while 100 stays 100.
                        If (Int(S1 / MyG(JJ).MajorGridX) * MyG(JJ).MajorGridX) <> S1 Then
                            S1 = Int(S1 / MyG(JJ).MajorGridX) * MyG(JJ).MajorGridX + MyG(JJ).MajorGridX
                        Else
                            S1 = Int(S1 / MyG(JJ).MajorGridX) * MyG(JJ).MajorGridX
                        End If

                        ' Both grids are doubled and the ends re-rounded until the axis has at
                        ' most 10 major divisions. For example, W1 = -40, S1 = 150 and major 10
                        ' give 19 divisions; at major 20 the ends become -40 and 160, which is
                        ' exactly 10, so the loop stops.
                        If (S1 - W1) / MyG(JJ).MajorGridX > 10 Then
                            Do While ((S1 - W1) / MyG(JJ).MajorGridX > 10)
                                MyG(JJ).MajorGridX *= 2
                                MyG(JJ).MinorGridX *= 2

                                If (-Int(System.Math.Abs(W1 / MyG(JJ).MajorGridX)) * MyG(JJ).MajorGridX) <> W1 Then
                                    W1 = -Int(System.Math.Abs(W1 / MyG(JJ).MajorGridX)) * MyG(JJ).MajorGridX - MyG(JJ).MajorGridX
                                Else
                                    W1 = -Int(System.Math.Abs(W1 / MyG(JJ).MajorGridX)) * MyG(JJ).MajorGridX
                                End If

                                If (Int(S1 / MyG(JJ).MajorGridX) * MyG(JJ).MajorGridX) <> S1 Then
                                    S1 = Int(S1 / MyG(JJ).MajorGridX) * MyG(JJ).MajorGridX + MyG(JJ).MajorGridX
                                Else
                                    S1 = Int(S1 / MyG(JJ).MajorGridX) * MyG(JJ).MajorGridX
                                End If
                            Loop
                        End If


                        MyG(JJ).Xmax = S1
                        MyG(JJ).Xmin = W1
                        ' The Y grid and title are set only for unit systems 1 and 2; other
                        ' systems keep what MyG(JJ) already held.
                        Select Case MyInfo.UnitSystem
                            Case 1
                                MyG(JJ).MajorGridY = 10
                                MyG(JJ).MinorGridY = 2
                                MyG(JJ).Ytitle = "Z(ft)"
                            Case 2
                                MyG(JJ).MajorGridY = 2
                                MyG(JJ).MinorGridY = 0.5
                                MyG(JJ).Ytitle = "Z(m)"
                        End Select

                        ' New pens are created on every pass through the wall loop.
                        MyG(JJ).XaxisPen = New System.Drawing.Pen(Color.Black)
                        MyG(JJ).XaxisPen.Width = 1

                        MyG(JJ).UseAutoScale = False

                        MyG(JJ).MajorGridPenX = New System.Drawing.Pen(Color.DarkGray)
                        MyG(JJ).MajorGridPenX.Width = 1
                        MyG(JJ).MajorGridPenY = New System.Drawing.Pen(Color.LightGray)
                        MyG(JJ).MajorGridPenY.Width = 1
                        MyG(JJ).MinorGridPenX = New System.Drawing.Pen(Color.LightGray)
                        MyG(JJ).MinorGridPenX.Width = 1
                        MyG(JJ).MinorGridPenY = New System.Drawing.Pen(Color.DarkGray)
                        MyG(JJ).MinorGridPenY.Width = 1
                        MyG(JJ).LegendLocate = 3
                        MyG(JJ).ShowLegend = True
                        MyG(JJ).TickSizeX = 8
                        MyG(JJ).TickSizeY = 10

                        MyG(JJ).UseMajorGridX = True
                        MyG(JJ).UseMajorGridY = True
                        MyG(JJ).UseMajorTickX = True
                        MyG(JJ).UseMajorTickY = True

                        ' This overrides the UseMinorGridX set on the moment axis, so no axis
                        ' leaves this method with X minor grid lines; minor ticks stay on X only.
                        MyG(JJ).UseMinorGridX = False
                        MyG(JJ).UseMinorGridY = False
                        MyG(JJ).UseMinorTickX = True
                        MyG(JJ).UseMinorTickY = False


                        MyG(JJ).Xtitle = U

                        ' The vertical scale and Y limits are copied from the section graph, so
                        ' the axis elevations line up with the drawing.
                        MyG(JJ).ScaleY = ScaleX
                        MyG(JJ).UseAutoScale = False

                        MyG(JJ).ReverseX = False
                        MyG(JJ).Ymax = MyGS.Ymax
                        MyG(JJ).Ymin = MyGS.Ymin


                        Try
                            ' Xpr is the screen x of the first left surface point of wall Windex.
                            ' BV is the pixels per unit available left of the wall and BVR the
                            ' pixels per unit available right of it.
                            Xpr = Xo + (DS.Staging(Windex).S(MyN).SurfaceL(0).X - Xmin) * MyGS.ScaleX


                            ' Dividing by a zero bound gives infinity here rather than an
                            ' exception when the pixel span is positive, so the other side then
                            ' sets the scale.
                            BV = (X3 - Xpr) / System.Math.Abs(W1)
                            BVR = System.Math.Abs(XC - X3) / System.Math.Abs(S1)
                        Catch ex As Exception
                            ' If the geometry lookup throws, both sides fall back to 10 pixels per
                            ' unit.
                            BV = 10
                            BVR = 10
                        End Try

                        ' The tighter side wins, with a 25 percent margin. For example, 300 px
                        ' over |W1| = 40 gives 7.5, and 200 px over S1 = 160 gives 1.25, so ScaleX
                        ' is 0.9375.
                        MyG(JJ).ScaleX = System.Math.Min(BV, BVR) * 0.75
                        ' The pressure axis is additionally capped by XpS from the RT wall result
                        ' scale.
                        If AxType(JJ) = 0 Then
                            MyG(JJ).ScaleX = System.Math.Min(MyG(JJ).ScaleX, XpS)
                        End If
                        ' Marking the axis done stops later walls from resetting its defaults, so
                        ' their results only widen the range.
                        DoneAx(JJ) = True
                    End If
                Next iw
                ' Bounds are cleared so the next axis starts from its own defaults.
                W1 = 0
                S1 = 0
            Next

        End If

        ' A forced scale copies ScaleX from MyGRB for each axis, so MyGRB must hold at least mm +
        ' 1 entries.
        If ForceScaleX Then
            For I = 0 To mm
                MyG(I).ScaleX = MyGRB(I).ScaleX
            Next
        End If

        ' When dimensions are shown, the axes move 50 px higher to leave room for the dimension
        ' lines.
        If Show_Dimensions Then
            Y3 = Y3 - 50
        End If
        Y3 = Y3 - 20

        For I = 0 To mm

            ' Xpr is the screen position of Xmin, chosen so that the axis zero lands on X3. For
            ' example, X3 = 400, Xmin = -40 and ScaleX = 0.9375 put the axis start at about 362.
            Xpr = X3 - System.Math.Abs(MyG(I).Xmin) * MyG(I).ScaleX
            MODgraphs.DrawXAxis(g, Xpr, Y3, MyG(I), MyFontTitle, MyFont)
            ' Each further axis is drawn 50 px above the previous one, in AxType order.
            Y3 = Y3 - 50
        Next

        fb.Dispose()

    End Sub
    ''' <summary>
    ''' Draws red dimension annotations along the outline held in R.x and R.y, which are read with
    ''' the same index bounds. The screen mapping comes from Xo, Zo and the Xmin, Ymax and scales of
    ''' MyG. As above, Scale maps x and ScaleX maps elevation.
    ''' </summary>
    Public Sub RT_Wall_DrawDimensions(ByRef g As Graphics, ByRef MyF As Font, ByRef MyG As MODgraphs.GraphSetting, ByRef R As RT_Wall, ByRef Xo As Integer, ByRef Zo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyFont As Font)
        Dim x1, x2, y1, y2 As Integer
        Dim fb As New System.Drawing.SolidBrush(Color.Black)
        Dim Pn As New System.Drawing.Pen(Color.Black)
        Dim i As Integer
        Dim s As String
        Dim Scale, ScaleX, dimension As Double
        Dim nd As Integer
        Scale = MyG.ScaleX
        ScaleX = MyG.ScaleY

        ' The bounding box of all outline points fixes where the four dimension lines run.
        nd = R.x.GetUpperBound(0)
        Dim MaxX As Double = R.x(0)
        Dim MinX As Double = R.x(0)
        Dim MaxZ As Double = R.y(0)
        Dim MinZ As Double = R.y(0)
        For i = 1 To nd
            MinX = System.Math.Min(MinX, R.x(i))
            MaxX = System.Math.Max(MaxX, R.x(i))

            MinZ = System.Math.Min(MinZ, R.y(i))
            MaxZ = System.Math.Max(MaxZ, R.y(i))

        Next
        Dim z1, z2 As Double
        Dim x1p, x2p As Double
        Dim DimLeft, DimTop As Double

        Dim DimRight, DimBottom As Double


        ' z1 is the screen y of the lowest point and z2 that of the highest, since lower
        ' elevations map to larger screen y.
        z1 = Zo + (MyG.Ymax - MinZ) * ScaleX
        z2 = Zo + (MyG.Ymax - MaxZ) * ScaleX
        x1p = Xo + (MinX - MyG.Xmin) * Scale
        x2p = Xo + (MaxX - MyG.Xmin) * Scale
        ' The dimension lines sit 20 px outside the bounding box on each side.
        DimLeft = x1p - 20
        DimRight = x2p + 20
        DimBottom = z1 + 20
        DimTop = z2 - 20
        ' Only consecutive pairs are measured, so no dimension is drawn between the last point and
        ' the first. Coordinates are compared after rounding to 3 decimals, so tiny differences do
        ' not count as a step.
        For i = 0 To nd - 1

            If System.Math.Round(R.x(i), 3) <> System.Math.Round(R.x(i + 1), 3) Then
                'ho x diverse orizzontale
                'origine delle x a Xo
                If R.y(i + 1) > R.y(0) Then
                    ' Horizontal steps whose end lies above the first point are dimensioned on the
                    ' top line with the ends swapped and -1 passed; all others go on the bottom
                    ' line with 0.
                    x1 = Xo + (R.x(i) - MyG.Xmin) * Scale
                    x2 = Xo + (R.x(i + 1) - MyG.Xmin) * Scale
                    dimension = System.Math.Abs(R.x(i) - R.x(i + 1))
                    ' Steps shorter than 15 px on screen get no label. The text is the length
                    ' rounded to 2 decimals followed by UnitL, so 1.2345 becomes "1.23 " followed
                    ' by the unit.
                    If System.Math.Abs(x1 - x2) > 15 Then
                        s = System.Math.Round(dimension, 2) & " " & MyI.UnitL
                        MODgraphs.DrawDimension(g, x2, DimTop, x1, DimTop, 10, -1, s, Color.Red, MyFont)
                    End If

                Else
                    x1 = Xo + (R.x(i) - MyG.Xmin) * Scale
                    x2 = Xo + (R.x(i + 1) - MyG.Xmin) * Scale
                    dimension = System.Math.Abs(R.x(i) - R.x(i + 1))
                    If System.Math.Abs(x1 - x2) > 15 Then
                        s = System.Math.Round(dimension, 2) & " " & MyI.UnitL
                        MODgraphs.DrawDimension(g, x1, DimBottom, x2, DimBottom, 10, 0, s, Color.Red, MyFont)
                    End If

                End If

            End If

            ' Vertical steps are dimensioned on the left line when the outline rises and on the
            ' right line when it falls, under the same 15 px rule.
            If System.Math.Round(R.y(i), 3) <> System.Math.Round(R.y(i + 1), 3) Then
                'ho y diverse verticale

                If R.y(i + 1) > R.y(i) Then
                    'origine delle y a Detratto Zo
                    y1 = Zo + (MyG.Ymax - R.y(i)) * ScaleX
                    y2 = Zo + (MyG.Ymax - R.y(i + 1)) * ScaleX
                    If System.Math.Abs(y1 - y2) > 15 Then
                        dimension = System.Math.Abs(R.y(i) - R.y(i + 1))
                        s = System.Math.Round(dimension, 2) & " " & MyI.UnitL
                        MODgraphs.DrawDimension(g, DimLeft, y1, DimLeft, y2, 10, 0, s, Color.Red, MyFont)
                    End If

                Else 'y decrescente
                    'origine delle y a Detratto Zo
                    y1 = Zo + (MyG.Ymax - R.y(i)) * ScaleX
                    y2 = Zo + (MyG.Ymax - R.y(i + 1)) * ScaleX
                    If System.Math.Abs(y1 - y2) > 15 Then
                        dimension = System.Math.Abs(R.y(i) - R.y(i + 1))
                        s = System.Math.Round(dimension, 2) & " " & MyI.UnitL
                        MODgraphs.DrawDimension(g, DimRight, y1, DimRight, y2, 10, -1, s, Color.Red, MyFont)
                    End If
                End If

            End If

        Next

        fb.Dispose()
        Pn.Dispose()

    End Sub


End Module
