''' <summary>
''' Hit-testing routines that turn a cursor position in model coordinates into the index of the item
''' drawn there: a boring, pile support, surcharge, line load, water level or surface point. They
''' return -1 or False when nothing lies within tolerance. Tolerances are either fixed model-unit
''' widths (tighter under British units) or pixel counts divided by the graph scale, so the pick
''' zone keeps a roughly constant screen size as the view zooms. The list-level functions loop over
''' a section's collections, call the per-item tests and stop at the first match, so earlier items
''' win where zones overlap. The two handlers at the end dispatch context commands: one opens a
''' line-load editor, the other sets a late-bound object's per-stage IsActive flags over ranges of
''' stages.
''' </summary>
Module MOD_DetectItems


    ''' <summary>
    ''' A boring is hit when the cursor lies in a strip 10 pixels wide to the right of its X (10 /
    ''' ScaleX model units, e.g. 2 units at ScaleX 5) and between GLXY.Ymin and the boring's EL(1).
    ''' The loop starts at 1, so entry 0 is never tested. Its bounds come from Project3D.Borings
    ''' while entries are read from B, so B must hold at least that many items.
    ''' </summary>
    Function DetectBorings(ByRef B() As Boring, ByRef GLXY As GraphSetting, ByRef Xcur As Double, ByRef Zcur As Double) As Integer
        Dim n As Integer = -1
        For i = 1 To Project3D.Borings.Count - 1
            If Xcur >= B(i).X And Xcur <= B(i).X + 10.0 / GLXY.ScaleX Then
                If Zcur <= B(i).EL(1) And Zcur >= GLXY.Ymin Then
                    n = i
                    Exit For
                End If
            End If
        Next
        Return n
    End Function

    ''' <summary>
    ''' Each support is treated as a straight segment from its head (X, Z), running back along Angle
    ''' for Lfix + Lfree. The cursor hits it when it lies within Dtol vertically of that segment.
    ''' </summary>
    Public Function DetectSupport(ByRef DS As DesignSection, ByRef GLXY As GraphSetting, ByRef Xcur As Double, ByRef Zcur As Double) As Integer
        Dim n As Integer = -1

        If (DS.PileSupports.Count - 1) < 0 Then Return n
        Dim i As Integer
        Dim Alpha, M, Lx, Xs1, Ys1, Xs2, Ys2, Dtol As Double

        With GLXY
            For i = 0 To (DS.PileSupports.Count - 1)
                Alpha = DS.PileSupports(i).Angle * Math.PI / 180.0
                Lx = DS.PileSupports(i).Lfix + DS.PileSupports(i).Lfree
                Xs1 = DS.PileSupports(i).X
                Ys1 = DS.PileSupports(i).Z
                ' Far end of the segment, e.g. Angle 0, Lx 10 and X 5 give Xs2 = -5, Ys2 = Z.
                Xs2 = Xs1 - Lx * Math.Cos(Alpha)
                Ys2 = Ys1 - Lx * Math.Sin(Alpha)
                Dtol = 0.5
                If DS.MyInfo.UnitSystem = unit_system.BritishGravitational Then Dtol = 0.15
                ' Tirant types swap in pixel-based pick zones. TirantLow keeps the geometric
                ' segment and only widens the band to 4 pixels. TirantOpotion_1 uses a flat box
                ' ±7.5 px around X. TirantMid uses 4 px to the left and 7.5 px to the right.
                Select Case DS.PileSupports(i).MyPile.Type
                    Case Is = soil_support_type.TirantLow
                        Dtol = 4.0 / .ScaleY
                    Case Is = soil_support_type.TirantOpotion_1
                        Xs2 = DS.PileSupports(i).X - 7.5 / .ScaleX
                        Xs1 = DS.PileSupports(i).X + 7.5 / .ScaleX
                        Dtol = 7.5 / .ScaleY
                    Case Is = soil_support_type.TirantMid
                        Xs2 = DS.PileSupports(i).X - 4.0 / .ScaleX
                        Xs1 = DS.PileSupports(i).X + 7.5 / .ScaleX
                        Dtol = 7.5 / .ScaleY
                End Select
                ' Orders the ends so Xs2 is the left one; the range test and the interpolation
                ' below assume Xs2 <= Xs1.
                If (Xs1 < Xs2) Then
                    Dim Xtemp = Xs2
                    Dim Ztemp = Ys2
                    Xs2 = Xs1
                    Ys2 = Ys1
                    Xs1 = Xtemp
                    Ys1 = Ztemp
                End If
                If Xcur >= Xs2 And Xcur <= Xs1 Then
                    M = 0.0
                    ' Guards against division by zero for a vertical segment; Ztmp then equals
                    ' Ys2.
                    If Xs2 <> Xs1 Then M = (Ys1 - Ys2) / (Xs1 - Xs2)
                    ' Segment height at the cursor. For example, ends (0,0) and (10,5) with Xcur 4
                    ' give M 0.5 and Ztmp 2, so with Dtol 0.5 a Zcur between 1.5 and 2.5 is a hit.
                    Dim Ztmp = Ys2 + M * (Xcur - Xs2)
                    If Zcur <= Ztmp + Dtol And Zcur >= Ztmp - Dtol Then
                        n = i
                        Exit For
                    End If
                End If

            Next
        End With
        Return n
    End Function


    ''' <summary>
    ''' Each surcharge is routed to a test by its flags. One with both IsSurface and IsOnWall set
    ''' gets both tests. Any exception is swallowed and n is returned as it stood.
    ''' </summary>
    Public Function DetectSurcharges(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef Xcur As Double, ByRef Zcur As Double) As Integer

        Dim n As Integer = -1
        Try

            Dim i As Integer
            For i = 0 To DS.Surcharges.Count - 1
                If DS.Surcharges(i).IsSurface Then
                    If DetectSurfaceSurcharge(DS.Surcharges(i), MyN, Xcur, Zcur, DS) Then
                        n = i
                        Exit For
                    End If
                End If
                If DS.Surcharges(i).IsOnWall Then
                    If DetectWallSurcharge(DS.Surcharges(i), MyN, Xcur, Zcur, DS) Then
                        n = i
                        Exit For
                    End If
                End If
                ' With neither flag set, the plain sloped-segment test from X1/Z1 to X2/Z2 is
                ' used.
                If Not DS.Surcharges(i).IsOnWall And Not DS.Surcharges(i).IsSurface Then
                    If DetectSurcharge(DS.Surcharges(i), MyN, Xcur, Zcur, DS) Then
                        n = i
                        Exit For
                    End If

                End If
            Next

        Catch ex As Exception

        End Try
        Return n

    End Function
    ''' <summary>
    ''' Returns the index of the first line load whose box holds the cursor, or -1. Exceptions are
    ''' swallowed.
    ''' </summary>
    Public Function DetectLineLoads(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef Xcur As Double, ByRef Zcur As Double) As Integer

        Dim n As Integer = -1
        Try

            Dim i As Integer
            For i = 0 To DS.LineLoads.Count - 1
                If DetectLineLoad(DS.LineLoads.Item(i), MyN, Xcur, Zcur, DS) Then
                    n = i
                    Exit For
                End If

            Next

        Catch ex As Exception

        End Try
        Return n

    End Function

    ''' <summary>
    ''' Each stage has one water level, so a hit returns 0 and a miss returns -1. An out-of-range
    ''' MyN throws inside the Try and also gives -1.
    ''' </summary>
    Public Function DetectWater(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef Xcur As Double, ByRef Zcur As Double) As Integer

        Dim n As Integer = -1
        Try


            If DetectGroundWater(DS.Stages(MyN).Water, MyN, Xcur, Zcur, DS) Then


                n = 0
            End If

        Catch ex As Exception

        End Try
        Return n

    End Function

    ''' <summary>
    ''' Builds a polyline that starts at X1/Z1, passes through the stage's SurfaceL points lying
    ''' within [X1, X2] in listed order, and ends at X2/Z2. A hit is any piece lying within 1.0
    ''' vertically of Y at the cursor's X.
    ''' </summary>
    Public Function DetectSurfaceSurcharge(ByRef MySU As Surcharge, ByVal MyStage As Integer, ByVal X As Double, ByVal Y As Double, ByRef DS As DesignSection) As Boolean

        Dim D As Double = 1.0
        Dim i As Integer
        Dim yC As Double
        Dim InTheRang As Boolean = False
        Dim Tol As Double = 1.0
        Dim m As Double
        Dim bAddedX1 As Boolean = False
        Dim N_seletons As Integer = 0

        If MySU.IsSurface Then

            ' A zero-width surcharge is widened by D to the left so the range test can succeed.
            ' MySU is ByRef, so the change reaches the caller and is undone at the end of the
            ' function.
            If MySU.X1 = MySU.X2 Then
                MySU.X1 = MySU.X2 - D
                bAddedX1 = True
            End If
            If MySU.X1 <= X And MySU.X2 >= X Then
                Dim SX(0) As Double, SZ(0) As Double
                Dim Xp, Zp As Double
                SX(0) = MySU.X1
                SZ(0) = MySU.Q(MyStage).Z1
                For i = 0 To DS.Stages(MyStage).SurfaceL.GetUpperBound(0)
                    Xp = DS.Stages(MyStage).SurfaceL(i).X
                    Zp = DS.Stages(MyStage).SurfaceL(i).Y
                    If Xp >= MySU.X1 And Xp <= MySU.X2 Then
                        N_seletons = N_seletons + 1
                        ReDim Preserve SX(N_seletons)
                        ReDim Preserve SZ(N_seletons)
                        SX(N_seletons) = Xp
                        SZ(N_seletons) = Zp
                    End If

                Next
                N_seletons = N_seletons + 1
                ReDim Preserve SX(N_seletons)
                ReDim Preserve SZ(N_seletons)
                SX(N_seletons) = MySU.X2
                SZ(N_seletons) = MySU.Q(MyStage).Z2

                ' For example, X1 0 / Z1 10, a surface point (5, 12) and X2 10 / Z2 12 give SX
                ' {0,5,10} and SZ {10,12,12}. At X 2 the first piece has m 0.4 and yC 10.8, so a Y
                ' between 9.8 and 11.8 hits.
                For i = 0 To (N_seletons - 1)
                    Try
                        If SX(i + 1) <> SX(i) Then
                            m = (SZ(i + 1) - SZ(i)) / (SX(i + 1) - SX(i))
                        Else
                            m = 0.0
                        End If
                    Catch ex As Exception
                        m = 0.0
                    End Try

                    yC = SZ(i) + m * (X - SX(i))
                    ' Tol stays 1.0 here whatever the unit system.
                    If Y <= yC + Tol And Y >= yC - Tol Then
                        InTheRang = True
                        Exit For
                    End If
                Next


            End If
        End If
        If bAddedX1 Then MySU.X1 += D
        Return InTheRang
    End Function


    ''' <summary>
    ''' Tests a single sloped segment from X1/Z1 to X2/Z2 within Tol vertically, with Tol 1.0, or
    ''' 0.3 under British units.
    ''' </summary>
    Public Function DetectSurcharge(ByVal MySU As Surcharge, ByVal MyStage As Integer, ByVal X As Double, ByVal Y As Double, ByRef DS As DesignSection) As Boolean

        Dim i As Integer
        Dim yC As Double
        Dim Tol As Double = 1.0
        If DS.MyInfo.UnitSystem = unit_system.BritishGravitational Then Tol = 0.3
        Dim M As Double
        Dim InTheRang As Boolean = False
        If Not MySU.IsSurface And Not MySU.IsOnWall Then
            If MySU.X1 <= X And MySU.X2 >= X Then
                Dim SX(1) As Double, SZ(1) As Double
                SX(0) = MySU.X1
                SZ(0) = MySU.Q(MyStage).Z1

                SX(1) = MySU.X2
                SZ(1) = MySU.Q(MyStage).Z2
                i = 0

                Try
                    M = 0.0
                    ' A zero-width surcharge is treated as flat at Z1.
                    If SX(i + 1) <> SX(i) Then M = (SZ(i + 1) - SZ(i)) / (SX(i + 1) - SX(i))
                Catch ex As Exception
                    M = 0.0
                End Try

                yC = SZ(i) + M * (X - SX(i))
                If Y <= yC + Tol And Y >= yC - Tol Then
                    InTheRang = True
                End If
            End If
        End If

        Return InTheRang
    End Function
    ''' <summary>
    ''' A wall surcharge is picked when X is within Tol of X1 and Y lies between Z2 and Z1. Z1 must
    ''' be the upper value, otherwise the check never passes.
    ''' </summary>
    Public Function DetectWallSurcharge(ByVal MySU As Surcharge, ByVal MyStage As Integer, ByVal X As Double, ByVal Y As Double, ByRef DS As DesignSection) As Boolean

        Dim Tol As Double = 1.0
        If DS.MyInfo.UnitSystem = unit_system.BritishGravitational Then Tol = 0.3
        Dim InTheRang As Boolean = False
        Dim N_seletons As Integer = 0
        If MySU.IsOnWall Then

            If MySU.X1 <= X + Tol And MySU.X1 >= X - Tol Then
                Dim SX(0) As Double, SZ(0) As Double
                SX(0) = MySU.X1
                SZ(0) = MySU.Q(MyStage).Z1
                N_seletons = N_seletons + 1
                ReDim Preserve SX(N_seletons)
                ReDim Preserve SZ(N_seletons)
                SX(N_seletons) = MySU.X2
                SZ(N_seletons) = MySU.Q(MyStage).Z2
                If Y <= MySU.Q(MyStage).Z1 And Y >= MySU.Q(MyStage).Z2 Then
                    InTheRang = True
                End If
            End If
        End If

        Return InTheRang
    End Function

    ''' <summary>
    ''' Tests a square box of half-width D around the load's X and its Z for the given stage.
    ''' </summary>
    Public Function DetectLineLoad(ByVal MyL As LineLoad, ByRef MyStage As Integer, ByVal X As Double, ByVal Y As Double, ByRef DS As DesignSection) As Boolean

        Dim D As Double
        ' D is 6 pixels, measured with the smaller of the two scales and capped at 6 model units
        ' by the floor of 1. Scales 20 and 30 give D 0.3; scales of 0.5 give D 6.
        D = 6.0 / Math.Max(Math.Min(DS.GlobalXY.ScaleY, DS.GlobalXY.ScaleX), 1.0)
        Dim Yp, Xp As Double
        Dim InTheRang As Boolean = False

        Yp = MyL.Z(MyStage)
        Xp = MyL.X
        If X <= Xp + D And X >= Xp - D Then
            If Y >= Yp - D And Y <= Yp + D Then
                InTheRang = True
            End If
        End If

        Return InTheRang
    End Function

    ''' <summary>
    ''' Returns the index of the first SurfaceL point of the stage within the 6-pixel box, or -1.
    ''' </summary>
    Public Function DetectStagePointL(ByVal MyST As Stage, ByVal X As Double, ByVal Y As Double, ByRef DS As DesignSection) As Integer

        Dim D As Double = 1.0
        D = 6.0 / Math.Max(Math.Min(DS.GlobalXY.ScaleY, DS.GlobalXY.ScaleX), 1.0)
        Dim i As Integer

        Dim Found As Integer = -1
        For i = 0 To MyST.SurfaceL.GetUpperBound(0)
            If Y >= MyST.SurfaceL(i).Y - D And Y <= MyST.SurfaceL(i).Y + D Then
                If X >= MyST.SurfaceL(i).X - D And X <= MyST.SurfaceL(i).X + D Then
                    Found = i
                    Exit For
                End If
            End If
        Next

        Return Found
    End Function

    ''' <summary>
    ''' The water level is a horizontal line, so only Y is compared and any X matches.
    ''' </summary>
    Public Function DetectGroundWater(ByVal MyW As GroundWaterStageData, ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByRef DS As DesignSection) As Boolean

        Dim D As Double = 1.0
        D = 6.0 / Math.Max(Math.Min(DS.GlobalXY.ScaleY, DS.GlobalXY.ScaleX), 1.0)
        Dim InTheRang As Boolean = False
        If Y <= MyW.Z + D And Y >= MyW.Z - D Then
            InTheRang = True
        End If
        Return InTheRang

    End Function

    ''' <summary>
    ''' General point test using the same 6-pixel box as the other point tests.
    ''' </summary>
    Public Function DetectPoint(ByRef X As Double, ByRef Y As Double, ByRef Xp As Double, ByRef Yp As Double, ByRef MyG As GraphSetting) As Boolean

        Dim D As Double = 1.0


        D = 6.0 / Math.Max(Math.Min(MyG.ScaleY, MyG.ScaleX), 1.0)

        Dim InTheRang As Boolean = False

        If Y >= Yp - D And Y <= Yp + D Then
            If X >= Xp - D And X <= Xp + D Then
                InTheRang = True
            End If
        End If

        Return InTheRang
    End Function

    ''' <summary>
    ''' Only EditItem on a line load is acted on. It finds the parent design section, opens
    ''' FRM_EditLineLoad, and sets UpdateGenTreeNow when GetValues returns True. Other combinations,
    ''' and any exception, do nothing.
    ''' </summary>
    Sub Handle_ItemContextCommand(ByVal ItemType As Integer, ByVal ItemIndex As Integer, ByRef CommandType As Integer, ByRef MyN As Integer, ByRef nStageMax As Integer, ByRef DS As DesignSection)
        Try

            Select Case CommandType

                Case Is = ItemContext.EditItem

                    Select Case ItemType
                        Case Is = nItem.LineLoad
                            Dim MyDSparent As Integer = GetMyDSparent(DesignSections(), nDesignSection)
                            If New FRM_EditLineLoad(ItemIndex, MyN, MyDSparent).GetValues Then
                                UpdateGenTreeNow = True
                            End If
                    End Select

            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' O is late-bound and must expose an IsActive array and a LaunchEdit method. N is MyN1 capped
    ''' at the last stage index Nx.
    ''' </summary>
    Sub Handle_ItemOptions(ByRef O As Object, ByRef CommandType As Integer, ByRef MyN1 As Integer, ByRef MyNmax As Integer, ByRef ItemIndex As Integer)
        Try

            Dim Nx As Integer = O.IsActive.getUpperBound(0)
            Dim N As Integer = Math.Min(MyN1, Nx)
            Select Case CommandType
                Case Is = SpecialCommand.MakeThis
                    O.IsActive(N) = True
                Case Is = SpecialCommand.DoNotMakeThis
                    O.IsActive(N) = False
                Case Is = SpecialCommand.EditThis
                    Call O.LaunchEdit(ItemIndex)
                ' Ranges follow the code, not the names. With Nx 4 and MyN1 2, ALL1toMyN and
                ' ALL0toMyN set stages 2 to 4, while All1UpToEnd and All0UpToEnd set stages 0 to
                ' 2.
                Case Is = SpecialCommand.ALL1toMyN
                    For i = N To Nx
                        O.IsActive(i) = True
                    Next

                Case Is = SpecialCommand.ALL0toMyN
                    For i = N To Nx
                        O.IsActive(i) = False
                    Next
                Case Is = SpecialCommand.All1UpToEnd
                    For i = 0 To N
                        O.IsActive(i) = True
                    Next
                Case Is = SpecialCommand.All0UpToEnd
                    For i = 0 To N
                        O.IsActive(i) = False
                    Next
                ' All1 and All0 cover every stage from 0 to Nx.
                Case Is = SpecialCommand.All1

                    N = Nx
                    For i = 0 To N
                        O.IsActive(i) = True
                    Next

                Case Is = SpecialCommand.All0

                    N = Nx
                    For i = 0 To N
                        O.IsActive(i) = False
                    Next

            End Select

        Catch ex As Exception

        End Try

    End Sub
End Module
