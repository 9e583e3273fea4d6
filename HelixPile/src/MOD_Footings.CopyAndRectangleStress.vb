Imports HelixPile.MOD_LineLoading
Imports HelixPile.MOD_LoadGroup
Imports HelixPile.MOD_SlabStrip

Partial Module MOD_Footings

    Partial Public Class Footing

        'this contains class definitions for FOOTING_C

        '--------------------------------------------------
        'These are variables defining the x,y,z location of the footing
        '------------------------------------------------------
        'the x,y,z location of the pile center

        'Used for pile cap

        'wall information

        ''' <summary>
        ''' F2 is replaced by a new Footing, so any object the caller passed in is dropped. TAG is
        ''' copied only when OptionCopyTag is set; otherwise F2 keeps whatever the constructor gave
        ''' it under optionSetTagNew.
        ''' </summary>
        Public Sub Copy(ByRef F2 As Footing, OptionCopyTag As Boolean, optionSetTagNew As Boolean)
            'creats a copy of F1 footing and FootingPile and assignes it to F2
            F2 = New Footing(optionSetTagNew)
            F2.xg = xg
            F2.yg = yg
            F2.zg = zg
            F2.r = r
            F2.Bx = Bx
            F2.By = By
            F2.Dx = Dx
            F2.Dy = Dy
            F2.Dyw = Dyw
            F2.ElasticityEquation = ElasticityEquation
            F2.Shape = Shape
            F2.IsSurface = IsSurface
            F2.L = L
            F2.Mx = Mx
            F2.Myy = Myy
            F2.Torsion = Torsion
            F2.Name = Name
            F2.nMin = nMin
            F2.P = P
            F2.T = T
            F2.THETA = THETA
            F2.TreatAsPointLoad = TreatAsPointLoad
            F2.Vx = Vx
            F2.Vy = Vy
            F2.WallIndex = WallIndex
            F2.x = x
            F2.y = y
            F2.z = z
            F2.ConcMatIndex = ConcMatIndex
            F2.RebarMatIndex = RebarMatIndex
            F2.LoadingMode = LoadingMode
            F2.LateralGroupMode = LateralGroupMode
            F2.VerticalGroupMode = VerticalGroupMode
            F2.TreatAsPileRaft = TreatAsPileRaft
            F2.PileRaftPileMethod = PileRaftPileMethod
            F2.PileRaftSoilSpringMethod = PileRaftSoilSpringMethod
            F2.PileRaftLateralResMethod = PileRaftLateralResMethod
            F2.IgnorePileCapWeight = IgnorePileCapWeight
            F2.RigidPerimeterConnection = RigidPerimeterConnection
            ' Clamps the index to the last steel material and writes it back to this footing as
            ' well as to F2. Only the upper end is clamped.
            SteelMatIndex = System.Math.Min(SteelMatIndex, Project3D.Steel.GetUpperBound(0))
            F2.SteelMatIndex = SteelMatIndex
            F2.MaterialType = MaterialType
            ' The stage count comes from IsActive, and every per-stage array read in the loop must
            ' be at least that long.
            Dim nMax As Integer = IsActive.GetUpperBound(0)
            F2.RedimStages(nMax, False)
            If OptionCopyTag Then F2.TAG = TAG
            Dim i As Integer
            For i = 0 To nMax
                F2.IsActive(i) = IsActive(i)
                F2.Mx(i) = Mx(i)
                F2.Myy(i) = Myy(i)
                F2.P(i) = P(i)
                F2.Vx(i) = Vx(i)
                F2.Vy(i) = Vy(i)
                F2.TreatAsPointLoad(i) = TreatAsPointLoad(i)
                F2.AverageLoad(i) = AverageLoad(i)
            Next i
            F2.PilesAreFixed = PilesAreFixed
            ' Cleared first so F2 ends up with only this footing's piles.
            F2.Piles.Clear()
            If Piles.Count > 0 Then
                ' Each pile, load group, area load, linear load and spring below goes into a new
                ' object added to F2, so the two footings do not share list entries.
                For i = 0 To Piles.Count - 1
                    Dim MyTEmpFP As New FootingPile
                    Piles(i).Copy(MyTEmpFP)
                    F2.Piles.Add(MyTEmpFP)
                Next i
            End If
            F2.PileCapLatLoadSharePercent = PileCapLatLoadSharePercent
            F2.MyLoads.Clear()
            For Each tL In MyLoads
                Dim CL As New LoadGroup
                tL.CopyTo(CL)
                F2.MyLoads.Add(CL)
            Next
            ' A new SurfaceLine is created first so the copy has its own target rather than this
            ' footing's perimeter.
            F2.UserPerimeter = New SurfaceLine : UserPerimeter.Copy(UserPerimeter, F2.UserPerimeter)

            F2.MyAreaLoads.Clear()
            F2.MyAreaLoads.Clear()
            For Each tL In MyAreaLoads
                Dim CL As New AreaLoad
                tL.Copy(CL)
                F2.MyAreaLoads.Add(CL)
            Next

            F2.MyLinearLoads.Clear()
            For Each tL In MyLinearLoads
                Dim CL As New LinearLoad
                tL.Copy(CL)
                F2.MyLinearLoads.Add(CL)
            Next
            F2.RestrainSlabSprings.Clear()
            For Each tL In RestrainSlabSprings
                Dim CL As New slabSpring
                ' The new slabSpring is replaced by whatever copyme returns.
                CL = tL.copyme
                F2.RestrainSlabSprings.Add(CL)
            Next

            F2.SlabStrips.Clear()
            For Each tL In SlabStrips
                F2.SlabStrips.Add(tL.Clone)
            Next
            F2.PreferredReinforcements = PreferredReinforcements.Clone
            F2.TreatAsSlab = TreatAsSlab
            F2.UseSideWalls = UseSideWalls
            F2.Twalls = Twalls
            F2.Hwalls = Hwalls

        End Sub

        ''' <summary>
        ''' The two flags are passed in the opposite order to match the instance Copy's parameter
        ''' list.
        ''' </summary>
        Public Sub Copy(ByRef F1 As Footing, ByRef F2 As Footing, OptionSetTagF2 As Boolean, OptionCopyTags As Boolean)
            'creats a copy of F1 footing and FootingPile and assignes it to F2
            F1.Copy(F2, OptionCopyTags, OptionSetTagF2)
        End Sub

        ''' <summary>
        ''' Only surface footings are changed, and the level is always taken at stage 0 of DS.
        ''' </summary>
        Public Sub AdjustFootingLevel(ByRef DS As DesignSection)

            'ONLY FOR CASES WHERE TURE AT SURFACE AND DO INTERFACE WITH OTHER TURES
            If Me.IsSurface Then Me.z = Y_SurfaceNoWalls(0, Me.x, DS.Stages(0))
        End Sub

        Public Sub Move(ByRef DX As Double, ByRef DZ As Double)
            ' x and z are updated before ResetPileXYZ so the piles
            ' are placed from the new position.
            x += DX
            z += DZ
            ResetPileXYZ(Project3D)
        End Sub

        ''' <summary>
        ''' Copies stage i1 into stage i2 in place, and both must be valid stage indices.
        ''' </summary>
        Public Sub CopyStageBasic(ByVal i1 As Integer, ByVal i2 As Integer)
            IsActive(i2) = IsActive(i1)
            AverageLoad(i2) = AverageLoad(i1)
            Mx(i2) = Mx(i1)
            Myy(i2) = Myy(i1)
            P(i2) = P(i1)
            TreatAsPointLoad(i2) = TreatAsPointLoad(i1)
            Vx(i2) = Vx(i1)
            Vy(i2) = Vy(i1)
        End Sub
        Public Sub CopyStage(ByVal i1 As Integer, ByVal i2 As Integer, ByRef DS As DesignSection)
            ' Also copies each pile's stage data, so the piles stay in step with the footing's
            ' stage values.
            CopyStageBasic(i1, i2)
            For Each fp As FootingPile In Piles
                fp.MyPile.MyPile.CopyStage(i1, i2)
            Next
        End Sub
        ''' <summary>
        ''' Removes stage MyN from this footing's stage arrays, then from each pile, load group,
        ''' area load and linear load, so all stay aligned by stage index.
        ''' </summary>
        Public Sub DeleteStage(ByRef MyN As Integer, ByRef DS As DesignSection)
            ' Read before any Array_RemoveItem call, so it is the upper bound on entry. The piles
            ' receive that value along with the index.
            Dim MaxNew As Integer = IsActive.GetUpperBound(0)
            Array_RemoveItem(IsActive, MyN)
            Array_RemoveItem(AverageLoad, MyN)
            Array_RemoveItem(Mx, MyN)
            Array_RemoveItem(Myy, MyN)
            Array_RemoveItem(P, MyN)
            Array_RemoveItem(TreatAsPointLoad, MyN)
            Array_RemoveItem(Vx, MyN)
            Array_RemoveItem(Vy, MyN)
            For Each fp As FootingPile In Piles
                fp.MyPile.MyPile.DeleteStage(MyN, MaxNew)
            Next fp

            For Each LG In MyLoads
                LG.DeleteStage(MyN)
            Next LG

            For Each AL In MyAreaLoads
                AL.DeleteStage(MyN)
            Next AL
            For Each LL In MyLinearLoads
                LL.DeleteStage(MyN)
            Next
        End Sub

        ''' <summary>
        ''' The edges are inclusive, so a point on the footing boundary counts as inside.
        ''' </summary>
        Public Function DetectPlan(ByRef X As Double, ByRef Y As Double, ByRef MyN As Integer) As Boolean
            DetectPlan = False
            '1. Check if it is in between the wall
            If X >= (Me.x - Bx / 2) And X <= (Me.x + Bx / 2) Then
                If Y <= (Me.y + By / 2) And Y >= (Me.y - By / 2) Then
                    DetectPlan = True
                End If
            End If
        End Function

        ''' <summary>
        ''' Lengths are scaled by U.L, forces by U.F and moments by U.M, e.g. Bx = 12.5 with U.L =
        ''' 0.3048 becomes 3.81.
        ''' </summary>
        Public Sub UnitConvert_Footing(U As UnitConversion, DoRound As Boolean)
            Bx *= U.L
            By *= U.L
            Dx *= U.L
            Dy *= U.L
            Dyw *= U.L
            L *= U.L
            T *= U.L
            x *= U.L
            y *= U.L
            z *= U.L
            Hwalls *= U.L
            Twalls *= U.L
            ' The loop bound comes from IsActive, so Torsion and the load arrays must be at least
            ' as long.
            For i = 0 To IsActive.GetUpperBound(0)
                P(i) *= U.F
                Mx(i) *= U.M
                Myy(i) *= U.M
                Vx(i) *= U.F
                Vy(i) *= U.F
                Torsion(i) *= U.M
            Next
            ' Math.Round rounds midpoints to even by default. The digit counts rL, rF and rM must
            ' be 0 to 15, or it throws.
            If DoRound = True Then
                Bx = Math.Round(Bx, U.rL)
                By = Math.Round(By, U.rL)
                Dx = Math.Round(Dx, U.rL)
                Dy = Math.Round(Dy, U.rL)
                Dyw = Math.Round(Dyw, U.rL)
                L = Math.Round(L, U.rL)
                T = Math.Round(T, U.rL)
                x = Math.Round(x, U.rL)
                y = Math.Round(y, U.rL)
                z = Math.Round(z, U.rL)
                Hwalls = Math.Round(Hwalls, U.rL)
                Twalls = Math.Round(Twalls, U.rL)
                For i = 0 To IsActive.GetUpperBound(0)
                    P(i) = Math.Round(P(i), U.rF)
                    Mx(i) = Math.Round(Mx(i), U.rM)
                    Myy(i) = Math.Round(Myy(i), U.rM)
                    Vx(i) = Math.Round(Vx(i), U.rF)
                    Vy(i) = Math.Round(Vy(i), U.rF)
                    Torsion(i) = Math.Round(Torsion(i), U.rM)
                Next i
            End If
        End Sub
        ''' <summary>
        ''' The footing, its piles and its attached loads all get the same Utemp and DoRound. Run
        ''' this once per conversion, because a second call scales everything again.
        ''' </summary>
        Public Sub modifyunits(ByRef Utemp As UnitConversion, ByRef DoRound As Boolean, ByRef DS As DesignSection)

            UnitConvert_Footing(Utemp, DoRound)
            For Each FP As FootingPile In Piles
                FP.modifyunits(Utemp, DoRound, DS)
            Next
            For Each LG In MyLoads
                LG.ModifyUnits(Utemp, DoRound)
            Next LG
            For Each AL In MyAreaLoads
                AL.ModifyUnits(Utemp, DoRound)
            Next AL
            For Each LL In MyLinearLoads
                LL.ModifyUnits(Utemp, DoRound)
            Next LL
        End Sub

        ''' <summary>
        ''' Self-weight per unit plan area is T × density, e.g. T = 2 and g = 150 gives 300. No
        ''' return type is declared, so the Double comes back as Object.
        ''' </summary>
        Public Function returnWeightPressure() 'this returns the pressure of a footing slab
            ' Both indices are clamped to the last defined material and saved back onto this
            ' footing.
            ConcMatIndex = System.Math.Min(ConcMatIndex, Project3D.Concrete.GetUpperBound(0))
            SteelMatIndex = System.Math.Min(SteelMatIndex, Project3D.Steel.GetUpperBound(0))
            Dim DENS As Double
            Select Case MaterialType
                Case MatIndex.Concrete
                    DENS = MOD_3D_Project.Concrete(ConcMatIndex).g
                Case MatIndex.Steel
                    DENS = MOD_3D_Project.Steel(SteelMatIndex).g
                ' Any other MaterialType leaves DENS at 0, so the pressure returned is 0.
                Case Else

            End Select
            Return T * DENS
        End Function

        ''' <summary>
        ''' Treats the footing as a Bx × By × T block whatever its Shape, e.g. 4 × 6 × 2 with DENS =
        ''' 150 gives 7200.
        ''' </summary>
        Public Function CALC_FootingWeight(ByRef DENS As Double) As Double
            Return Bx * By * T * DENS 'length x width x thickness of footing
        End Function

        ''' <summary>
        ''' Plan area where the footing rectangle (x ± Bx/2 by y ± By/2) overlaps the window x1..x2
        ''' by y1..y2, with the bounds given in either order. Example: x = 0, y = 0, Bx = 4, By = 2
        ''' against x 1..5 and y 0..3 gives 1 × 1 = 1.
        ''' </summary>
        Public Function A_FootingWithinXY(ByRef x1 As Double, ByRef x2 As Double, ByRef y1 As Double, ByRef y2 As Double) As Double

            Dim A As Double = 0.0
            Dim MyXmin As Double = Math.Min(x1, x2)
            Dim MyXmax As Double = Math.Max(x1, x2)
            Dim Myymin As Double = Math.Min(y1, y2)
            Dim Myymax As Double = Math.Max(y1, y2)

            Dim dyA As Double
            dyA = Bx / 2
            Dim dyB As Double
            dyB = By / 2
            Dim yBA As Double
            ' yBA and yTA hold the footing's x extent and yRA and yLA its y extent, whatever the
            ' inline notes say.
            yBA = x + dyA   'End Y coordinate of footing
            Dim yTA As Double
            yTA = x - dyA   'Start Y coordinate of footing
            Dim yRA As Double
            yRA = y - dyB   'End Z coordinate of footing
            Dim yLA As Double
            yLA = y + dyB   'Start Z coordinate of footing

            Dim yLA2 As Double = yLA
            ' No overlap returns the Double default of 0. Rectangles that only touch along an edge
            ' also give 0.
            If yTA >= MyXmax Then Exit Function
            If yBA <= MyXmin Then Exit Function
            If yRA >= Myymax Then Exit Function
            If yLA <= Myymin Then Exit Function

            Dim ynewminy As Double
            Dim ynewminx As Double
            Dim ymin1y As Double
            Dim ymin1x As Double
            ynewminx = Math.Max(yTA, MyXmin)
            ynewminy = Math.Max(yRA, Myymin)
            ymin1x = Math.Min(yBA, MyXmax)
            ymin1y = Math.Min(yLA2, Myymax)
            A = (ymin1x - ynewminx) * (ymin1y - ynewminy)
            ' Keeps a negative Bx or By from producing a negative area.
            If A < 0.0 Then A = 0.0
            A_FootingWithinXY = A
        End Function

        ''' <summary>
        ''' Vertical stress at (X, Y, Z) from this footing's uniform stage load, found by
        ''' superposing four rectangles that each have a corner at the point's plan position. Inside
        ''' the footing all four are added; outside, two are added and two subtracted so the parts
        ''' beyond the footing cancel.
        ''' </summary>
        Public Function qX_Footing_Rect_AtXYZ(ByVal MyN As Integer, ByRef X As Double, ByRef Y As Double, ByRef Z As Double) As Double 'Returns Rectangular B*L surface loading +P/(B*L)
            Dim IBIG, ISMALL As Integer
            Dim QXT As Double
            IBIG = 3
            Dim SIGNN(IBIG), SIGNL(IBIG), XI(IBIG), YI(IBIG), ZI(IBIG) As Double
            Dim PROPORTION As Double
            Dim xt As Double
            Dim x0 As Double
            Dim y0 As Double
            Dim y1 As Double
            Dim y2 As Double

            ' y0 and y1 repeat the x edges x0 and xt, while y2 and y3 are the y edges. Each branch
            ' below sets the sign pattern for one of nine plan regions around the footing. Points
            ' exactly on an edge line fall into a neighbouring branch, where the corner terms at
            ' that edge get zero size.
            xt = Me.x + Me.Bx / 2
            x0 = Me.x - Me.Bx / 2
            y0 = x0
            y1 = xt
            y2 = Me.y - Me.By / 2
            Dim y2noontarget = y2
            Dim y3 As Double
            Dim y3NOontarget As Double
            y3 = Me.y + Me.By / 2
            y3NOontarget = y3
            ' Uniform pressure of stage MyN over Bx by By, e.g. P = 100, Bx = 2, By = 5 gives 10.
            ' A zero Bx or By gives Infinity or NaN under Double division. MyN must be a valid
            ' stage index.
            PROPORTION = Me.P(MyN) / (Me.Bx * Me.By)

            '1.2) Find x point for 3 squares
            If X >= xt And Y <= y2 Then
                '1.2.1) Set values for point A
                XI(0) = Math.Abs(X - y0)
                YI(0) = Math.Abs(y3 - Y)
                ZI(0) = Me.z - Z ' will be changed for sloping end of instrument    IF Z VARIABLE WILL CHANGE TO Y
                SIGNN(0) = 1.0
                '1.2.2) Set values for point B         
                XI(1) = Math.Abs(X - x0)
                YI(1) = Math.Abs(y2noontarget - Y)
                ZI(1) = Me.z - Z    ' IF Z VARIABLE WILL CHANGE TO Y
                SIGNN(1) = -1.0
                '1.2.3 Set values for point C
                XI(2) = Math.Abs(X - y1)
                YI(2) = Math.Abs(y3NOontarget - Y)
                ZI(2) = Me.z - Z    'IF Z VARIABLE WILL CHANGE TO Y
                SIGNN(2) = -1.0
                '1.2.4) Set values for point D
                XI(3) = Math.Abs(X - xt)
                YI(3) = Math.Abs(y2 - Y)
                ZI(3) = Me.z - Z   ' IF Z VARIABLE WILL CHANGE TO Y
                SIGNN(3) = 1.0
            ElseIf X >= xt And Y >= y3NOontarget Then
                '1.3.1) Set values for point A
                XI(0) = Math.Abs(X - x0)
                YI(0) = Math.Abs(y2noontarget - Y)
                ZI(0) = Me.z - Z ' will be changed for sloping end of instrument    IF Z VARIABLE WILL CHANGE TO Y
                SIGNN(0) = 1.0
                '1.3.2) Set values for point B         
                XI(1) = Math.Abs(X - y0)
                YI(1) = Math.Abs(y3 - Y)
                ZI(1) = Me.z - Z    ' IF Z VARIABLE WILL CHANGE TO Y
                SIGNN(1) = -1.0
                '1.3.3 Set values for point C
                XI(2) = Math.Abs(X - xt)
                YI(2) = Math.Abs(y2 - Y)
                ZI(2) = Me.z - Z    'IF Z VARIABLE WILL CHANGE TO Y
                SIGNN(2) = -1.0
                '1.3.4) Set values for point D
                XI(3) = Math.Abs(X - y1)
                YI(3) = Math.Abs(y3NOontarget - Y)
                ZI(3) = Me.z - Z   ' IF Z VARIABLE WILL CHANGE TO Y
                SIGNN(3) = 1.0
            ElseIf X >= xt And Y > y2 And Y < y3NOontarget Then
                '1.4.1) Set values for point A
                XI(0) = Math.Abs(X - x0)
                YI(0) = Math.Abs(y2noontarget - Y)
                ZI(0) = Me.z - Z ' will be changed for sloping end of instrument
                SIGNN(0) = 1.0
                '1.4.2) Set values for point B         
                XI(1) = Math.Abs(X - xt)
                YI(1) = Math.Abs(y2 - Y)
                ZI(1) = Me.z - Z    ' IF Z VARIABLE WILL CHANGE TO Y
                SIGNN(1) = -1.0
                '1.4.3 Set values for point C
                XI(2) = Math.Abs(X - y0)
                YI(2) = Math.Abs(y3 - Y)
                ZI(2) = Me.z - Z    'IF Z VARIABLE WILL CHANGE TO Y
                SIGNN(2) = 1.0
                '1.4.4) Set values for point D
                XI(3) = Math.Abs(X - y1)
                YI(3) = Math.Abs(y3NOontarget - Y)
                ZI(3) = Me.z - Z
                SIGNN(3) = -1.0
            ElseIf X > x0 And X < xt And Y < y2 Then
                '1.5.1) Set values for point A
                XI(0) = Math.Abs(X - y1)
                YI(0) = Math.Abs(y3NOontarget - Y)
                ZI(0) = Me.z - Z
                SIGNN(0) = 1.0
                '1.5.2) Set values for point B         
                XI(1) = Math.Abs(X - xt)
                YI(1) = Math.Abs(y2 - Y)
                ZI(1) = Me.z - Z
                SIGNN(1) = -1.0
                '1.5.3 Set values for point C
                XI(2) = Math.Abs(X - y0)
                YI(2) = Math.Abs(y3 - Y)
                ZI(2) = Me.z - Z
                SIGNN(2) = 1.0
                '1.5.4) Set values for point D
                XI(3) = Math.Abs(X - x0)
                YI(3) = Math.Abs(y2noontarget - Y)
                ZI(3) = Me.z - Z
                SIGNN(3) = -1.0
            ElseIf X > x0 And X < xt And Y > y3 Then
                '1.6.1) Set values for point A
                XI(0) = Math.Abs(X - xt)
                YI(0) = Math.Abs(y2 - Y)
                ZI(0) = Me.z - Z
                SIGNN(0) = 1.0
                '1.6.2) Set values for point B         
                XI(1) = Math.Abs(X - y1)
                YI(1) = Math.Abs(y3NOontarget - Y)
                ZI(1) = Me.z - Z
                SIGNN(1) = -1.0
                '1.6.3 Set values for point C
                XI(2) = Math.Abs(X - x0)
                YI(2) = Math.Abs(y2noontarget - Y)
                ZI(2) = Me.z - Z
                SIGNN(2) = 1.0
                '1.6.4) Set values for point D
                XI(3) = Math.Abs(X - y0)
                YI(3) = Math.Abs(y3 - Y)
                ZI(3) = Me.z - Z
                SIGNN(3) = -1.0
            ElseIf X <= x0 And Y < y2 Then
                '1.7.1) Set values for point A
                XI(0) = Math.Abs(X - y1)
                YI(0) = Math.Abs(y3NOontarget - Y)
                ZI(0) = Me.z - Z
                SIGNN(0) = 1.0
                '1.7.2) Set values for point B         
                XI(1) = Math.Abs(X - y0)
                YI(1) = Math.Abs(y3 - Y)
                ZI(1) = Me.z - Z
                SIGNN(1) = -1.0
                '1.7.3 Set values for point C
                XI(2) = Math.Abs(X - xt)
                YI(2) = Math.Abs(y2 - Y)
                ZI(2) = Me.z - Z
                SIGNN(2) = -1.0
                '1.7.4) Set values for point D
                XI(3) = Math.Abs(X - x0)
                YI(3) = Math.Abs(y2noontarget - Y)
                ZI(3) = Me.z - Z
                SIGNN(3) = 1.0
            ElseIf X < x0 And Y >= y2 And Y <= y3 Then
                '1.8.1) Set values for point A
                XI(0) = Math.Abs(X - xt)
                YI(0) = Math.Abs(y2 - Y)
                ZI(0) = Me.z - Z
                SIGNN(0) = 1.0
                '1.8.2) Set values for point B         
                XI(1) = Math.Abs(X - x0)
                YI(1) = Math.Abs(y2noontarget - Y)
                ZI(1) = Me.z - Z
                SIGNN(1) = -1.0
                '1.8.3 Set values for point C
                XI(2) = Math.Abs(X - y1)
                YI(2) = Math.Abs(y3NOontarget - Y)
                ZI(2) = Me.z - Z
                SIGNN(2) = 1.0
                '1.8.4) Set values for point D
                XI(3) = Math.Abs(X - y0)
                YI(3) = Math.Abs(y3 - Y)
                ZI(3) = Me.z - Z
                SIGNN(3) = -1.0
            ElseIf X <= x0 And Y > y3 Then
                '1.9.1) Set values for point A
                XI(0) = Math.Abs(X - xt)
                YI(0) = Math.Abs(y2 - Y)
                ZI(0) = Me.z - Z
                SIGNN(0) = 1.0
                '1.9.2) Set values for point B         
                XI(1) = Math.Abs(X - y1)
                YI(1) = Math.Abs(y3NOontarget - Y)
                ZI(1) = Me.z - Z
                SIGNN(1) = -1.0
                '1.9.3 Set values for point C
                XI(2) = Math.Abs(X - x0)
                YI(2) = Math.Abs(y2noontarget - Y)
                ZI(2) = Me.z - Z
                SIGNN(2) = -1.0
                '1.9.4) Set values for point D
                XI(3) = Math.Abs(X - y0)
                YI(3) = Math.Abs(y3 - Y)
                ZI(3) = Me.z - Z
                SIGNN(3) = 1.0
            ElseIf X >= x0 And X <= xt And Y >= y2 And Y <= y3NOontarget Then
                '1.10.1) Set values for point A
                XI(0) = Math.Abs(X - xt)
                YI(0) = Math.Abs(y2 - Y)
                ZI(0) = Me.z - Z
                SIGNN(0) = 1.0
                '1.10.2) Set values for point B         
                XI(1) = Math.Abs(X - x0)
                YI(1) = Math.Abs(y2noontarget - Y)
                ZI(1) = Me.z - Z
                SIGNN(1) = 1.0
                '1.10.3 Set values for point C
                XI(2) = Math.Abs(X - y0)
                YI(2) = Math.Abs(y3 - Y)
                ZI(2) = Me.z - Z
                SIGNN(2) = 1.0
                '1.10.4) Set values for point D
                XI(3) = Math.Abs(X - y1)
                YI(3) = Math.Abs(y3NOontarget - Y)
                ZI(3) = Me.z - Z
                SIGNN(3) = 1.0
            End If

            '2)Return the stress using the point corresponding to the correct plan quadrant(k),A) distance to line (direction. k = x or y), as well as the distance normal to the corner 
            For ISMALL = 0 To IBIG
                ' A corner term that throws is dropped and the sum carries on with the rest, so
                ' the result is a partial sum rather than an error.
                Try
                    ' Every ZI entry holds Me.z - Z, so testing ZI(IBIG) applies the same check to
                    ' all four corners. A point above the footing level (Z > Me.z) gets 0.
                    If ZI(IBIG) >= 0 Then
                        QXT = QXT + SIGNN(ISMALL) * qX_Rectangular_Surface_AtCorner(YI(ISMALL), XI(ISMALL), PROPORTION, ZI(ISMALL))
                    End If
                Catch ex As Exception
                    QXT = QXT 'error
                End Try
            Next
            qX_Footing_Rect_AtXYZ = QXT
        End Function

    End Class
End Module
