''' <summary>
''' Sets the driving earth pressures and the lateral pressures from surcharges on a wall for one
''' construction stage, and writes each step into an XML report. SetEarthPressures counts the wall's
''' supports to pick a path. A wall with at most one support gets active pressures scaled by a
''' stiffness factor. Any other wall gets a trapezoidal apparent-pressure envelope, whose peak is
''' raised to a minimum pressure times a height found inside a 1:1 influence zone. The strip, line
''' and footing routines first turn that influence zone into a one-slice SlidingSurface and take the
''' vertical load it captures. They pass that load, its lever arm and its elevation to
''' SetWMATAsurcharge, which adds a piecewise-linear pressure to QpresI and QpresJ for stage MyN.
''' </summary>
Module MOD_NORVODEX
    Public Class NORVODEX_METHODS
        ''' <summary>
        ''' Codes for the LOAD_TYPE argument of SetWMATAsurcharge. Each code selects its own alpha,
        ''' Betta, xdif1 and xdif2 there. Codes 0 and 3 divide the load by ZZ1 squared, and codes 1
        ''' and 2 divide it by ZZ1 once.
        ''' </summary>
        Public Const LOADTYPE_INDIVIDUAL_FOOTING_AS_POINTLOAD As Integer = 0
        Public Const LOADTYPE_CONTINUOUS_FOOTING_AS_LINELOAD_PARALLEL As Integer = 1
        Public Const LOADTYPE_AERIAL_LOAD As Integer = 2
        Public Const LOADTYPE_CONTINOUS_FOOTING_AS_LINELOAD_PERPENDICULAR As Integer = 3


        ''' <summary>
        ''' Calls Drive_Ka and then MODIFY_WALLsprings_ChangeKa before choosing the pressure shape.
        ''' Both branches below then scale, through Drive_KaMult, the coefficients that these two
        ''' calls leave on MyW.
        ''' </summary>
        Public Shared Sub SetEarthPressures(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef ST As Stage, ByRef MyXML As MyXML_Result, ByRef WSEC() As Wall, ByRef DRside As Integer, ByRef MySoils As List(Of Soil), ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
            Dim N As Integer
            Dim tempids As New List(Of Integer)
            ' N is the number of supports acting on wall Windex in stage MyN. Zero or one support
            ' (a cantilever or a single level) takes the active-times-factor path. Two or more
            ' supports take the apparent trapezoid.
            N = DS.ListOfSupportsAtWall(Windex, MyN, True, True).Count
            Call MOD_DeepCalculator.Drive_Ka(MyN, MyW, DRside)
            Call MOD_DeepCalculator.MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, ST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, False, Winst, 1)
            If N <= 1 Then
                SetActiveWithFactorPressures(MyN, MyW, DS, Windex, ST, MyXML, WSEC, DRside)
            Else
                SetApparentPressures(MyN, MyW, DS, Windex, ST, MyXML, WSEC, DRside, Winst, P3)
            End If
        End Sub

        Public Shared Sub SetActiveWithFactorPressures(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef ST As Stage, ByRef MyXML As MyXML_Result, ByRef WSEC() As Wall, ByRef DRside As Integer)

            ' m starts at 1.25. It becomes 1.5 when the base wall or any active wall element of
            ' this wall is one of the stiff types listed in the Wall overload of
            ' ReturnStiffnessFactor.
            Dim StiffFactor As Double = ReturnStiffnessFactor(DS, Windex, MyN, WSEC)
            MyXML.Add_SimpleText(" ")
            MyXML.Add_SimpleText("NORVODEX driving earth pressures, stage: " & ST.Name)
            MyXML.Add_SimpleEqual("Stiffness factor m", "", Math.Round(StiffFactor, 2), " ")
            MyXML.Add_SimpleText("For a case with cantilever or walls with one support, pressures set from active x " & Math.Round(StiffFactor, 3) & "")
            MyXML.Add_SimpleEqual("Apparent pressures set as trapezoid, max. pressure from 0.2H to 0.8H and stiffness factor m", "", Math.Round(StiffFactor, 2), " ")
            ' Only scales the driving-side active pressures by m. No trapezoid is placed
            ' afterwards on this path, so the pressure keeps the distribution that Drive_KaMult
            ' leaves.
            Call MOD_DeepCalculator.Drive_KaMult(MyN, MyW, DRside, StiffFactor)


        End Sub


        ''' <summary>
        ''' Finds the same stiffness factor as the single-support path. SetApparentPressuresBase
        ''' takes the factor as a plain value, so it needs no DesignSection or wall array.
        ''' </summary>
        Public Shared Sub SetApparentPressures(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef ST As Stage, ByRef MyXML As MyXML_Result, ByRef WSEC() As Wall, ByRef DRside As Integer, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
            Dim StiffnessFact As Double = ReturnStiffnessFactor(DS, Windex, MyN, WSEC)
            Call SetApparentPressuresBase(MyN, MyW, ST, MyXML, DS.ProjectInfo, StiffnessFact, DRside, Winst, P3)
        End Sub

        Public Shared Sub SetApparentPressuresBase(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation, ByRef StiffFactor As Double, ByRef DRSide As Integer, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
            'here a=0 and b=Excavation level
            Dim AA As Double
            Dim BB As Double
            Dim AAStart As Integer
            Dim BBStart As Integer
            Dim SigV As Double
            Dim SigH As Double
            Dim ExcLev As Double

            ' Fills AA, BB, ExcLev, AAStart and BBStart from the stage. ExcLev is reported as the
            ' excavation height H. AAStart is the node where the stresses are read and where the
            ' active integration ends. Both indices are later handed to the trapezoid placement.
            Call MOD_DeepCalculator.SetExcavationLevelsAndIndexes(ST, MyW, BB, AA, ExcLev, DRSide, BBStart, AAStart)
            ' A DRSide of zero or below reads the left-side arrays and a positive value reads the
            ' right side. Zero counts as left everywhere in this module.
            If DRSide <= 0 Then
                SigH = MyW.SvL(AAStart, MyN)
            Else
                SigH = MyW.SvR(AAStart, MyN)
            End If
            Select Case DRSide
                Case Is <= 0
                    ' SigV and SigH are only written to the report. Neither value enters the
                    ' pressure calculation below.
                    SigV = MyW.SvTL(AAStart, MyN)
                Case Is > 0
                    SigV = MyW.SvTR(AAStart, MyN)
            End Select

            MyXML.Add_SimpleText(" ")
            MyXML.Add_SimpleText("NORVODEX apparent driving earth pressures, stage: " & ST.Name)
            MyXML.Add_SimpleText("Excavation height H= " & Math.Round(ExcLev, 3) & ", Surface ELtop: = " & Math.Round(AA, 3) & ", Excavation ELexc: " & Math.Round(BB, 3))
            MyXML.Add_SimpleEqual("Total vertical stress " & GREEK_Sigma, "vt.Bot", Math.Round(SigV, 3), MyI.UnitS & " at excavation level.")
            MyXML.Add_SimpleEqual("Effective vertical stress " & GREEK_Sigma, "ve.Bot", Math.Round(SigH, 3), MyI.UnitS & " at excavation level.")

            MyXML.Add_SimpleEqual("Apparent pressures set as trapezoid, max. pressure from 0.2H to 0.8H and stiffness factor m", "", Math.Round(StiffFactor, 2), " ")
            Dim Atop As Double
            Dim Abotm As Double
            ' Atop and Abotm are the lengths of the rising and falling ramps of the trapezoid,
            ' each 0.2H. The constant peak therefore spans 0.2H to 0.8H, as the report line above
            ' states.
            Atop = 0.2 * ExcLev
            Abotm = 0.2 * ExcLev
            Call MOD_DeepCalculator.Drive_KaMult(MyN, MyW, DRSide, StiffFactor)
            Dim Pmax2 As Double
            Dim Pmax21 As Double
            ' Pmax21 is the active resultant over nodes 0 to AAStart, multiplied by m. It is the
            ' total thrust that the trapezoid must carry.
            Pmax21 = Integrate_ActivePressures(MyW, MyN, 0, AAStart, DRSide) * StiffFactor
            ' The trapezoid area is q(2H - Atop - Abotm)/2, so q = 2F/(1.6H). Example: H = 10 and
            ' F = 40 give q = 80/16 = 5.
            Pmax2 = 2 * Pmax21 / (2 * ExcLev - Atop - Abotm)
            MyXML.Add_TwoParameterFraction("Initial max. trap pressure q", "max.o", "2 x " & Math.Round(StiffFactor, 3) & "F", "x.active", "1.6 H", "", Math.Round(Pmax2, 3), MyI.UnitS)
            'In case apparent pressures higher than any point within the 1:1 influence zone set pressure to match point
            'First set Upper limit
            Dim Xup As Double
            Dim SurfaceElev As Double
            Dim HupSearch As Double
            ' Returns the highest ground elevation in the 1:1 zone behind the wall and sets
            ' HupSearch to the height used for the minimum pressure. Xup receives the far x limit
            ' of the zone and is not read again in this method.
            SurfaceElev = FindMaxElevationWithinInfluenceLine(MyN, ST, Winst, DRSide, MyI, HupSearch, Xup, P3)
            MyXML.Add_SimpleEqual("Max. ground elevation within 1:1 influence zone El", "gr.max", Math.Round(SurfaceElev, 3), MyI.UnitL)
            MyXML.Add_SimpleEqual("Max. H for min apparent pressures within 1:1 influence zone H", "max", Math.Round(HupSearch, 3), MyI.UnitL)
            ' This is the minimum apparent-pressure coefficient in psf per foot of height. It is
            ' 25 by default and 29 when m exceeds 1.26, which is the 1.5 case because the default
            ' m is 1.25. MinPressureOpts.Type 4 or 5 forces 25 or 29 whatever m is.
            Dim Pzab_min As Double = 25
            If StiffFactor > 1.26 Then
                Pzab_min = 29
            End If
            Select Case ST.MinPressureOpts.Type
                Case Is = 4
                    Pzab_min = 25
                Case Is = 5
                    Pzab_min = 29
            End Select
            MyXML.Add_SimpleEqual("Min apparent pressure needs to be smaller than q", "min", Pzab_min & " Hmax (ft)", " in psf")
            ' Dividing by 1000 turns psf per ft into ksf per ft. When UnitSystem is not 1, the
            ' coefficient is multiplied by the stress-to-length conversion ratio, because it is a
            ' stress per unit of height.
            Pzab_min = Pzab_min / 1000
            If MyI.UnitSystem <> 1 Then
                Dim uni As UnitConversion = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))
                Pzab_min *= uni.S / uni.L
            End If
            ' Example: a coefficient of 25 becomes 0.025, and a HupSearch of 12 then gives PminApp
            ' = 0.3.
            Dim PminApp As Double = Pzab_min * HupSearch

            MyXML.Add_TwoParameterMultiply("q", "min", Math.Round(Pzab_min, 4), "", "H", "max", Math.Round(PminApp, 3), MyI.UnitS)

            ' The peak is the larger of the thrust-derived q and the minimum. For example, q =
            ' 0.25 and PminApp = 0.3 give a peak of 0.3.
            If PminApp > Pmax2 Then
                Pmax2 = Math.Max(Pmax2, PminApp)
            End If
            ' Writes the trapezoid onto the driving side with peak Pmax2 and ramps of 0.2H, using
            ' the node indices from SetExcavationLevelsAndIndexes.
            Call MOD_DeepCalculator.Drive_PlaceTrapezoidalPressures(MyN, DRSide, MyW, BBStart, AAStart, ExcLev, Atop, Abotm, Pmax2)

        End Sub

        ''' <summary>
        ''' Returns the largest factor among the base wall (when it is active in stage MyN) and
        ''' every wall element of wall Windex that is active in MyN. The result is never below 1.25.
        ''' </summary>
        Public Shared Function ReturnStiffnessFactor(ByRef DS As DesignSection, ByRef Windex As Integer, ByRef MyN As Integer, ByRef WSEC() As Wall)
            Dim StiffFactor As Double = 1.25
            If DS.Staging(Windex).S(MyN).BaseWallIsActive Then     'Static wall
                StiffFactor = Math.Max(StiffFactor, ReturnStiffnessFactor(WSEC(DS.MyWallIndex(Windex))))
            End If
            If DS.WallElements IsNot Nothing Then
                For ii As Integer = 0 To DS.WallElements.Count - 1
                    If DS.WallElements.Item(ii).IsActive(MyN) And
                        DS.WallElements.Item(ii).WallIndex = Windex Then
                        ' Each element stores a wall property index per stage. A stage past the
                        ' end of that array reuses the last entry: MyN = 5 with upper bound 3 uses
                        ' index 3.
                        Dim Nindex As Integer = Math.Min(MyN,
                                                DS.WallElements.Item(ii).WallProperty.GetUpperBound(0))
                        Dim ActWallNum As Integer = DS.WallElements.Item(ii).WallProperty(Nindex)
                        StiffFactor = Math.Max(StiffFactor, ReturnStiffnessFactor(WSEC(ActWallNum)))
                    End If
                Next
            End If

            Return StiffFactor
        End Function

        ''' <summary>
        ''' Returns 1.5 for cantilevered soldier piles, soldier pile and lagging walls, secant walls
        ''' and RC diaphragm walls, and 1.25 for every other wall type.
        ''' </summary>
        Public Shared Function ReturnStiffnessFactor(ByRef myW As Wall) As Double
            Dim StiffFactor As Double = 1.25
            If myW.WallType = wType.CantiveleredSoldierPile Or
                myW.WallType = wType.SoldierPileAndLagging Or
                myW.WallType = wType.SecantWall Or
                myW.WallType = wType.DiaphramWallRC Then
                StiffFactor = 1.5
            End If
            Return StiffFactor

        End Function
        ''' <summary>
        ''' WallResults overload. It searches the 1:1 zone behind the wall and returns the highest
        ''' ground elevation found. MaxH receives that elevation minus the lower of the wall bottom
        ''' and the surface, and xLIM1 receives the far x limit of the zone.
        ''' </summary>
        Public Shared Function FindMaxElevationWithinInfluenceLine(ByRef MyN As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DR_SIDE As Integer, ByRef MyI As ProjectInformation, ByRef MaxH As Double, ByRef xLIM1 As Double, ByRef P3 As Project3D_Deep) As Double
            'MyW is a wall
            Dim X3 As Double = MyW.x
            Dim SurfaceElev As Double = Y_SurfaceNoWalls(X3, ST)
            Dim alpha As Double
            ' Capping the bottom at the surface keeps the first MaxH from going negative when the
            ' wall bottom lies above the ground.
            Dim BottomELmax As Double = Math.Min(MyW.ReturnBottom, SurfaceElev)
            MaxH = SurfaceElev - BottomELmax
            Dim SurfaceLslopeSearch As Boolean
            If DR_SIDE <= 0 Then
                SurfaceLslopeSearch = MOD_DeepCalculator.SingleStageSurfaceAlpha(alpha, ST, True)
            Else
                SurfaceLslopeSearch = MOD_DeepCalculator.SingleStageSurfaceAlpha(alpha, ST, False)
            End If
            Dim thetaInfluence As Double    'Angle of influence
            Dim VecInter1 As New List(Of NODE)
            Dim Vec1 As NODE
            Dim XX1 As Double
            Dim S0 As Double
            ' S0 is 2 in feet. In other unit systems it is 2 ft converted through ft_m and rounded
            ' to two decimals.
            S0 = 2           'Standard deepening 2 ft

            If MyI.UnitSystem > 1 Then
                S0 = Math.Round(2 * ft_m, 2)
            End If
            ' Example: surface 100, bottom 85 and S0 = 2 give HupSearch = 17. The fallback zone
            ' limit then lies 17 horizontally from the start point of the 45 degree line.
            Dim HupSearch As Double = SurfaceElev - BottomELmax + S0        'Increase search length in case where surface returns back to original El
            ' When SingleStageSurfaceAlpha returns True and alpha rounds to zero at two decimals,
            ' only the zone limit is found, and the returned elevation stays the surface at the
            ' wall. Otherwise the surface vertices inside the zone are scanned for a maximum.
            If SurfaceLslopeSearch And Math.Round(alpha, 2) = 0 Then
                If DR_SIDE <= 0 Then
                    Dim LastIndex As Integer = ST.SurfaceL.GetUpperBound(0)
                    Vec1.X = MyW.x
                    ' 3π/4 is a 135 degree ray going up and to the left, which is the 1:1 line for
                    ' a left driving side. π/4 mirrors it to the right.
                    thetaInfluence = 3 * Math.PI / 4
                    VecInter1 = VectorSurfaceLineIntersect(Vec1, thetaInfluence, ST.SurfaceL, True)
                    ' This is the fallback limit, HupSearch to the left of the last SurfaceL
                    ' vertex. The first intersection found replaces it whenever the ray hits
                    ' SurfaceL.
                    XX1 = ST.SurfaceL(LastIndex).X - HupSearch
                    If VecInter1.Count > 0 Then
                        XX1 = VecInter1(0).X
                    End If
                Else
                    XX1 = MyW.x + HupSearch
                    Vec1.X = MyW.x
                    thetaInfluence = 1 * Math.PI / 4
                    VecInter1 = VectorSurfaceLineIntersect(Vec1, thetaInfluence, ST.SurfaceL, False)
                    If VecInter1.Count > 0 Then
                        XX1 = VecInter1(0).X
                    End If
                End If
                xLIM1 = XX1
                FindMaxElevationWithinInfluenceLine = SurfaceElev
            Else                'Find surface lowest elev within influence zone
                ' The ray starts S0 below the capped wall bottom, so the 1:1 line reaches further
                ' out than a line drawn from the bottom itself.
                Vec1.Y = BottomELmax - S0                'Begin from bottom wall bottom
                If DR_SIDE <= 0 Then                          'Find left point of 1:1 influence zone and Xoverexcavated and minimum El
                    Dim LastIndex As Integer = ST.SurfaceL.GetUpperBound(0)
                    Vec1.X = ST.SurfaceL(LastIndex).X
                    thetaInfluence = 3 * Math.PI / 4        'The surface we look
                    VecInter1 = VectorSurfaceLineIntersect(Vec1, thetaInfluence, ST.SurfaceL, True)
                    XX1 = ST.SurfaceL(LastIndex).X - HupSearch
                    If VecInter1.Count > 0 Then
                        XX1 = VecInter1(0).X
                    End If
                    ' Starts from the ground height at the limit. Any SurfaceL vertex at or to the
                    ' right of XX1, inside the zone, can raise the elevation.
                    SurfaceElev = Y_SurfaceNoWalls(MyN, XX1, ST)                'Assign the current y level at X3
                    For ii As Integer = LastIndex To 0 Step -1          'Check if potentrial maxima if surface height
                        If ST.SurfaceL(ii).X >= XX1 Then
                            SurfaceElev = Math.Max(SurfaceElev, ST.SurfaceL(ii).Y)
                        End If
                    Next
                Else            'Find right point of 1:1 influence zone and Xoverexcavated and minimum El
                    Dim LastIndex As Integer = ST.SurfaceR.GetUpperBound(0)
                    ' The fallback limit on the right side is HupSearch to the right of the wall.
                    XX1 = MyW.x + HupSearch
                    Vec1.X = MyW.x
                    thetaInfluence = 1 * Math.PI / 4
                    VecInter1 = VectorSurfaceLineIntersect(Vec1, thetaInfluence, ST.SurfaceL, False)
                    If VecInter1.Count > 0 Then       'Force Design to wall backfacing left
                        XX1 = VecInter1(0).X
                    End If
                    ' Starts from the ground height at the limit. SurfaceR vertices at or to the
                    ' left of XX1 can then raise the elevation.
                    SurfaceElev = Y_SurfaceNoWalls(MyN, XX1, ST)
                    ' On the right side SurfaceR vertices up to the limit are checked.
                    For ii As Integer = 0 To LastIndex
                        If ST.SurfaceR(ii).X <= XX1 Then
                            SurfaceElev = Math.Max(SurfaceElev, ST.SurfaceR(ii).Y)
                        End If
                    Next
                End If
                ' MaxH is recomputed from the maximum found, so ground that rises behind the wall
                ' increases the height used for the minimum apparent pressure.
                MaxH = SurfaceElev - BottomELmax
                xLIM1 = XX1
                FindMaxElevationWithinInfluenceLine = SurfaceElev
            End If
        End Function
        ''' <summary>
        ''' WallInstance overload. The heights come from the stage ground and excavation levels
        ''' rather than from a wall bottom. The rays start from the last SurfaceL vertex or the
        ''' first SurfaceR vertex, not from a wall x, and Y_Surface with the instance and P3
        ''' supplies the ground heights.
        ''' </summary>
        Public Shared Function FindMaxElevationWithinInfluenceLine(ByRef MyN As Integer, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef DR_SIDE As Integer, ByRef MyI As ProjectInformation, ByRef MaxH As Double, ByRef xLIM1 As Double, ByRef P3 As Project3D_Deep) As Double
            'MyW is an instantiated pile
            Dim SurfaceElev As Double = DesignSection.GetGroundLevel(ST)
            Dim ExcavElev As Double = DesignSection.GetExcavationLevel(ST)
            Dim alpha As Double
            ' Here MaxH is ground level minus excavation level, so it does not depend on where a
            ' wall ends.
            MaxH = SurfaceElev - ExcavElev
            Dim SurfaceLslopeSearch As Boolean
            If DR_SIDE <= 0 Then
                SurfaceLslopeSearch = MOD_DeepCalculator.SingleStageSurfaceAlpha(alpha, ST, True)
            Else
                SurfaceLslopeSearch = MOD_DeepCalculator.SingleStageSurfaceAlpha(alpha, ST, False)
            End If
            Dim thetaInfluence As Double    'theta angle of search is 45deg
            Dim VecInter1 As New List(Of NODE)
            Dim Vec1 As New NODE(False)
            Dim XX1 As Double
            Dim S0 As Double
            S0 = 2           'Increase search length
            If MyI.UnitSystem > 1 Then
                S0 = Math.Round(2 * ft_m, 2)
            End If
            ' Example: ground 50, excavation 40 and S0 = 0.61 give HupSearch = 10.61.
            Dim HupSearch As Double = SurfaceElev - ExcavElev + S0        'Increase search length in case where surface returns back to original El
            If SurfaceLslopeSearch And Math.Round(alpha, 2) = 0 Then
                If DR_SIDE <= 0 Then
                    Dim LastIndex As Integer = ST.SurfaceL.GetUpperBound(0)
                    Vec1.X = ST.SurfaceL(LastIndex).X
                    thetaInfluence = 3 * Math.PI / 4
                    VecInter1 = VectorSurfaceLineIntersect(Vec1, thetaInfluence, ST.SurfaceL, True)
                    XX1 = ST.SurfaceL(LastIndex).X - HupSearch
                    If VecInter1.Count > 0 Then
                        XX1 = VecInter1(0).X
                    End If
                Else
                    XX1 = ST.SurfaceR(0).X + HupSearch
                    Vec1.X = ST.SurfaceR(0).X
                    thetaInfluence = 1 * Math.PI / 4
                    VecInter1 = VectorSurfaceLineIntersect(Vec1, thetaInfluence, ST.SurfaceL, False)
                    If VecInter1.Count > 0 Then
                        XX1 = VecInter1(0).X
                    End If
                End If
                xLIM1 = XX1
                FindMaxElevationWithinInfluenceLine = SurfaceElev
            Else
                ' The ray starts S0 below the excavation level, mirroring the wall-bottom start of
                ' the other overload.
                Vec1.Y = ExcavElev - S0
                If DR_SIDE <= 0 Then
                    Dim LastIndex As Integer = ST.SurfaceL.GetUpperBound(0)
                    Vec1.X = ST.SurfaceL(LastIndex).X
                    thetaInfluence = 3 * Math.PI / 4
                    VecInter1 = VectorSurfaceLineIntersect(Vec1, thetaInfluence, ST.SurfaceL, True)
                    XX1 = ST.SurfaceL(LastIndex).X - HupSearch
                    If VecInter1.Count > 0 Then
                        XX1 = VecInter1(0).X
                    End If
                    ' Starts from the ground height at the limit. Any SurfaceL vertex at or to the
                    ' right of XX1 can raise the elevation.
                    SurfaceElev = Y_Surface(MyN, XX1, ST, MyW, P3, False)
                    For ii As Integer = LastIndex To 0 Step -1
                        If ST.SurfaceL(ii).X >= XX1 Then
                            SurfaceElev = Math.Max(SurfaceElev, ST.SurfaceL(ii).Y)
                        End If
                    Next
                Else
                    Dim LastIndex As Integer = ST.SurfaceR.GetUpperBound(0)
                    XX1 = ST.SurfaceR(0).X + HupSearch
                    Vec1.X = ST.SurfaceR(0).X
                    thetaInfluence = 1 * Math.PI / 4
                    VecInter1 = VectorSurfaceLineIntersect(Vec1, thetaInfluence, ST.SurfaceL, False)
                    If VecInter1.Count > 0 Then
                        XX1 = VecInter1(0).X
                    End If
                    ' Starts from the ground height at the limit. SurfaceR vertices at or to the
                    ' left of XX1 can raise the elevation.
                    SurfaceElev = Y_Surface(MyN, XX1, ST, MyW, P3, False)
                    ' As in the other overload, the right side here checks SurfaceR vertices.
                    For ii As Integer = 0 To LastIndex
                        If ST.SurfaceR(ii).X <= XX1 Then
                            SurfaceElev = Math.Max(SurfaceElev, ST.SurfaceR(ii).Y)
                        End If
                    Next
                End If
                ' MaxH is measured from the highest ground found down to the excavation level.
                MaxH = SurfaceElev - ExcavElev
                xLIM1 = XX1
                FindMaxElevationWithinInfluenceLine = SurfaceElev
            End If
        End Function
        ''' <summary>
        ''' Adds the lateral pressure from load Q, applied at LOAD_ELEV at a distance X_FROM_WALL,
        ''' to QpresI and QpresJ for stage MyN. The pressure rises linearly from zero at the load
        ''' node to Osc at Wtop, then varies linearly to At_LoadEL at the wall bottom. Nothing is
        ''' added when there is no retained height, when the load lies at or below the bottom, or
        ''' when the factor reaches zero.
        ''' </summary>
        Public Shared Sub SetWMATAsurcharge(ByRef MyN As Integer, ByRef Q As Double, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef LOAD_TYPE As Integer, ByRef LOAD_ELEV As Double, ByRef X_FROM_WALL As Double, Optional ByRef Bfooting As Double = -1, Optional ByRef Yfooting As Double = -1)
            'Bfooting is to reduce load lengthwise only in case of meshed footings
            Dim alpha As Double         'Factor of How much of W is diffused below (top)=0
            Dim Betta As Double         'Factor of How wide the diffused load is below (top)=0
            Dim xdif1 As Double         'Max. dispersion of load from the bottom
            Dim xdif2 As Double         'Min. dispersion of load from the bottom
            Dim SurfaceElev As Double = Y_SurfaceNoWalls(MyW.x, ST)
            ' HupSearch is the height from the surface down to the wall bottom, clipped at 0.
            ' LOADEL1 therefore equals the wall bottom whenever the wall reaches below the ground.
            Dim HupSearch As Double = Math.Max(SurfaceElev - MyW.ReturnBottom, 0)       'Max. excavation depth found direction
            If HupSearch <= 0 Then Exit Sub         'Do not set surcharge, behind wall
            Dim LOADEL1 As Double = SurfaceElev - HupSearch     'Min. wall backfill elev
            If LOAD_ELEV <= LOADEL1 Then Exit Sub     'Load is below excavation
            Dim ZZ1 As Double = LOAD_ELEV - LOADEL1
            If ZZ1 <= 0 Then Exit Sub       'Excavation within the first inch
            ' Example: a load 6 from the wall and 12 above the bottom gives xFraction = 0.5.
            Dim xFraction As Double = X_FROM_WALL / ZZ1             'the fraction of the the X1 over the Zexc
            Dim iAtLoadEl As Integer = MyW.Find_iAtEL(LOAD_ELEV)
            Dim NN As Integer = MyW.Nd
            ' A negative index from Find_iAtEL is clamped to 0.
            iAtLoadEl = Math.Max(iAtLoadEl, 0)

            'Give multiplication factors to convert P to psf and q in psf
            Dim RLM As Integer = 1
            Select Case LOAD_TYPE
                Case 0      'WALL OR FOOTING POINT
                    alpha = 0.6
                    Betta = 0.4
                    xdif1 = 2.1
                    xdif2 = 1.8
                    RLM = 2
                Case 1      'FOOTING LINE LOAD PARALLEL
                    alpha = 0.4
                    Betta = 0.25
                    xdif1 = 1.1
                    xdif2 = 0.5
                Case 2      'AERIAL
                    alpha = 0.6
                    Betta = 0.25
                    xdif1 = 0.8
                    xdif2 = 0.5
                Case 3
                    alpha = 0.6
                    Betta = 0.4
                    xdif1 = 1.4             'It is in fact five degrees off wall axis
                    xdif2 = 1.2
                    RLM = 2
            End Select
            Dim XX As Double = X_FROM_WALL / ZZ1
            ' Because XX*ZZ1 equals X_FROM_WALL, the peak lies alpha*X below the load. Example: X
            ' = 6 and alpha = 0.4 put Wtop 2.4 below LOAD_ELEV, so loads further from the wall
            ' peak deeper.
            Dim Wtop As Double = LOAD_ELEV - alpha * XX * ZZ1       'The position is LOAD_ELEV-alpha*zz1
            If Wtop <= LOADEL1 Then Exit Sub        'Load dispersed above wall backfill ground
            Dim SXX As Integer = DR_SIDE
            ' The sign comes from DR_SIDE, so a left side (-1) gives a positive pressure. The
            ' factor is zero once xFraction reaches xdif1/xdif2. Example, type 1: 1.1 - 0.5×0.5 =
            ' 0.85; with Q = 10 and ZZ1 = 12, Osc = 0.708 and At_LoadEL = 0.25×0.5×0.708 = 0.089.
            Dim Osc As Double = -(SXX) _
                    * Math.Max(xdif1 - xdif2 * xFraction, 0) * Q / (ZZ1 ^ RLM)
            Dim At_LoadEL As Double = Betta * xFraction * Osc
            If Osc = 0 Then Exit Sub
            Dim iAtWtop As Integer = MyW.Find_iAtEL(Wtop)
            ' Forces the Wtop node at least one below the load node. The first ramp then spans two
            ' nodes, and its divisor is their elevation difference.
            iAtWtop = Math.Max(iAtLoadEl + 1, iAtWtop)
            Dim PO As Double
            ' Meshed footings are limited along the wall axis. Walls inside B/3 of Yfooting get
            ' the full load, walls beyond 0.5B/0.6 get none, and the load tapers linearly between.
            ' Example: B = 3 and Yfooting = 0 put the edge at 2.5, and a wall at 1.75 gets (2.5 -
            ' 1.75)/1.5 = 0.5.
            If Bfooting > 0 Then            'MESHED FOOTINGS limit to Y
                'Convert only the effective part of the load
                Dim newYmin As Double = Yfooting + 0.5 * Bfooting / 0.6   '15deg for sqrt criterion
                Dim newYmax As Double = Yfooting - 0.5 * Bfooting / 0.6   '15deg for sqrt criterion
                Dim nn_1 As Double = Yfooting + Bfooting / 3
                Dim nn_2 As Double = Yfooting - Bfooting / 3
                If MyW.RES.Y <= newYmax Or MyW.RES.Y >= newYmin Then Exit Sub      'No value at this Y for this meshed pile
                Dim fraction1 As Double = 1
                If MyW.RES.Y > newYmax And MyW.RES.Y < nn_2 Then
                    fraction1 = (MyW.RES.Y - newYmax) / (0.5 * Bfooting)
                End If
                If MyW.RES.Y > nn_1 And MyW.RES.Y < newYmin Then
                    fraction1 = (newYmin - MyW.RES.Y) / (0.5 * Bfooting)
                End If
                Osc *= Math.Abs(fraction1)
            End If
            ' First ramp: 0 at the load node up to Osc at the Wtop node, linear in elevation.
            For ii As Integer = iAtLoadEl To iAtWtop
                PO = (MyW.RES.EL(iAtLoadEl) - MyW.RES.EL(ii)) * Osc / (MyW.RES.EL(iAtLoadEl) - MyW.RES.EL(iAtWtop))
                MyW.QpresI(ii, MyN) += PO
                MyW.QpresJ(ii, MyN) += PO
            Next
            ' Second ramp: Osc at Wtop down to At_LoadEL at the elevation LOADEL1, applied to
            ' every node above the last one.
            For ii As Integer = iAtWtop + 1 To NN - 1
                PO = Osc - (MyW.RES.EL(iAtWtop) - MyW.RES.EL(ii)) * (Osc - At_LoadEL) /
                            (MyW.RES.EL(iAtWtop) - LOADEL1)
                MyW.QpresI(ii, MyN) += PO
                MyW.QpresJ(ii, MyN) += PO
            Next
            ' The last node NN receives At_LoadEL on QpresI only.
            MyW.QpresI(NN, MyN) += At_LoadEL
        End Sub

        ''' <summary>
        ''' WallResults overload. It builds the influence slice from the wall's own position and
        ''' bottom, then delegates to the SlidingSurface overload.
        ''' </summary>
        Public Shared Sub CalculateStripSurcharge(ByRef S As Surcharge, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCaseIndx As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef LF As Double, ByRef P3 As Project3D_Deep)
            Dim InfS As New SlidingSurface
            Dim Ymax As Double
            InfS = SetInflunceZoneAsSlidingSurface(MyN, ST, MyW, DR_SIDE, DS, Ymax, P3)
            CalculateStripSurcharge(S, MyN, DR_SIDE, ST, MyW, DS, tempUserCode, SoilCaseIndx, UseStandardFactorB, StandardFactor, LF, InfS, P3)
        End Sub
        ''' <summary>
        ''' On-wall and field surcharges add nothing here. Otherwise Qy_StripLoad returns the
        ''' vertical load inside the single slice. That load is applied as load type 1, with lever
        ''' arm |MyW.x - x|, using x(1) and Z(1) for a left driving side and x(0) and Z(0) for a
        ''' right one.
        ''' </summary>
        Public Shared Sub CalculateStripSurcharge(ByRef S As Surcharge, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCaseIndx As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef LF As Double, ByRef inS As SlidingSurface, ByRef P3 As Project3D_Deep)
            'Now Find the points in wall to assign the load
            Dim LastInd As Integer
            Dim XCOHI As Double     'Intersection point
            Dim SoilCaseValue As Double
            Dim FactorValue As Double
            If S.IsOnWall = True Then GoTo LBLend
            If S.IsFieldSurcharge = True Then GoTo LBLend
            LastInd = ST.SurfaceL.GetUpperBound(0)
            Dim QQ As Double
            XCOHI = MyW.x
            QQ = inS.Qy_StripLoad(MyN, S, inS.Slices(0).Xs1, inS.Slices(0).Zs1, inS.Slices(0).Xs2, inS.Slices(0).Zs2, inS.Slices(0).ZT1, inS.Slices(0).ZT2, DS, SoilCaseValue, FactorValue, LF, P3)
            ' A strip that puts no load into the slice leaves the wall pressures unchanged.
            If QQ = 0 Then GoTo LBLend
            'WIND DIRECTION IS ANTICLOCKWISE                                                '
            Dim X1 As Double        'Point of surcharge start
            Dim Z1 As Double        'Vertical surcharge start
            Dim X1_X3 As Double     'Horizontal Lever arm from the wall
            If DR_SIDE <= 0 Then
                X1 = S.x(1)
                Z1 = S.Z(1, MyN)
            Else
                X1 = S.x(0)
                Z1 = S.Z(0, MyN)
            End If
            X1_X3 = Math.Abs(XCOHI - X1)
            Call SetWMATAsurcharge(MyN, QQ, DR_SIDE, ST, MyW, 1, Z1, X1_X3)
            GoTo LBLend
LBLEND:
        End Sub
        ''' <summary>
        ''' WallInstance overload. The slice comes from the stage ground and excavation levels, but
        ''' the SlidingSurface overload still measures the lever arm from MyW.x.
        ''' </summary>
        Public Shared Sub CalculateStripSurcharge(ByRef S As Surcharge, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCaseIndx As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef LF As Double, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
            Dim InfS As New SlidingSurface
            Dim X3max As Double
            InfS = SetInflunceZoneAsSlidingSurface(MyN, ST, Winst, DR_SIDE, DS, X3max, P3)
            CalculateStripSurcharge(S, MyN, DR_SIDE, ST, MyW, DS, tempUserCode, SoilCaseIndx, UseStandardFactorB, StandardFactor, LF, InfS, P3)
        End Sub
        ''' <summary>
        ''' WallResults overload. It builds the slice from the wall and measures the lever arm from
        ''' MyW.x through the SlidingSurface overload.
        ''' </summary>
        Public Shared Sub CalculateLineLoad(ByRef S As LineLoad, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCaseIndx As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef LF As Double, ByRef P3 As Project3D_Deep)
            Dim InfS As New SlidingSurface
            Dim X3max As Double
            InfS = SetInflunceZoneAsSlidingSurface(MyN, ST, MyW, DR_SIDE, DS, X3max, P3)
            CalculateLineLoad(S, MyN, DR_SIDE, ST, MyW, DS, tempUserCode, SoilCaseIndx, UseStandardFactorB, StandardFactor, LF, InfS, P3)
        End Sub

        ''' <summary>
        ''' WallInstance overload. Unlike the others it calls CalculateLineLoadFull, which measures
        ''' the lever arm from the inner end of the stage surface instead of from the wall x.
        ''' </summary>
        Public Shared Sub CalculateLineLoad(ByRef S As LineLoad, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCaseIndx As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef LF As Double, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
            Dim InfS As New SlidingSurface
            Dim X3max As Double
            InfS = SetInflunceZoneAsSlidingSurface(MyN, ST, Winst, DR_SIDE, DS, X3max, P3)
            CalculateLineLoadFull(S, MyN, DR_SIDE, ST, MyW, DS, tempUserCode, SoilCaseIndx, UseStandardFactorB, StandardFactor, LF, InfS, P3)
        End Sub
        Public Shared Sub CalculateLineLoad(ByRef S As LineLoad, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCaseIndx As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef LF As Double, ByRef inS As SlidingSurface, ByRef P3 As Project3D_Deep)
            'Now Find the points in wall to assign the load
            Dim LastInd As Integer
            If S.IsOnWall = True Then GoTo LBLend
            LastInd = ST.SurfaceL.GetUpperBound(0)
            Dim X3 As Double = MyW.x                   'wall position X
            Dim QQ As Double
            Dim tempSlide As New SlidingSurface
            ' Qy_LineLoad runs on tempSlide, which is filled from inS and its slices. The total
            ' vertical load is then read from tempSlide.
            inS.Copy(inS, tempSlide)
            inS.CopySlices(inS, tempSlide)
            Call tempSlide.Qy_LineLoad(MyN, S, DS, inS, LF, P3)
            QQ = tempSlide.GetTotalQyLoad
            If QQ = 0 Then GoTo LBLend
            'WIND DIRECTION IS ANTICLOCKWISE                                                '
            Dim X1 As Double        'Point of surcharge start
            Dim Z1 As Double        'Vertical surcharge start
            Dim X1_X3 As Double     'Horizontal Lever arm from the wall
            X1 = S.X
            Z1 = S.Z(MyN)
            ' The lever arm is the horizontal distance from the wall x to the line load, used with
            ' the load's elevation in stage MyN.
            X1_X3 = Math.Abs(X3 - X1)
            Call SetWMATAsurcharge(MyN, QQ, DR_SIDE, ST, MyW, 1, Z1, X1_X3)
            GoTo LBLend
LBLEND:
        End Sub
        Public Shared Sub CalculateLineLoadFull(ByRef S As LineLoad, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCaseIndx As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef LF As Double, ByRef inS As SlidingSurface, ByRef P3 As Project3D_Deep)
            'Now Find the points in wall to assign the load
            Dim LastInd As Integer
            Dim XCOHI As Double     'Intersection point
            If S.IsOnWall = True Then GoTo LBLend


            LastInd = ST.SurfaceL.GetUpperBound(0)
            ' XCOHI is the last SurfaceL vertex for a left driving side or the first SurfaceR
            ' vertex for a right one. The lever arm is measured from that point.
            XCOHI = ST.SurfaceL(LastInd).X                          'Extend linload to end of outter slope
            If DR_SIDE > 0 Then
                XCOHI = ST.SurfaceR(0).X                          'Extend linload to begin of outer slope
            End If
            Dim QQ As Double
            Dim tempSlide As New SlidingSurface
            inS.Copy(inS, tempSlide)
            inS.CopySlices(inS, tempSlide)
            Call tempSlide.Qy_LineLoad(MyN, S, DS, inS, LF, P3)
            QQ = tempSlide.GetTotalQyLoad
            If QQ = 0 Then GoTo LBLend
            'WIND DIRECTION IS ANTICLOCKWISE                                                '
            Dim X1 As Double        'Point of surcharge start
            Dim Z1 As Double        'Vertical surcharge start
            Dim X1_X3 As Double     'Horizontal Lever arm from the wall
            X1 = S.X
            Z1 = S.Z(MyN)
            X1_X3 = Math.Abs(XCOHI - X1)
            Call SetWMATAsurcharge(MyN, QQ, DR_SIDE, ST, MyW, 1, Z1, X1_X3)
            GoTo LBLend
LBLEND:
        End Sub
        ''' <summary>
        ''' QQ is LF times the part of the footing load that falls within the slice and the y range.
        ''' X1 is the footing edge offset from the centre by -DR_SIDE times the rotated half-widths,
        ''' and B1 is the projected width. Example: F.x = 10, Bx = 4, By = 2, THETA = 0 and DR_SIDE
        ''' = -1 give X1 = 12 and B1 = 4.
        ''' </summary>
        Public Shared Sub CalculateFootingLoad(ByRef F As Footing, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCaseIndx As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef LF As Double, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef P3 As Project3D_Deep)
            Dim InfS As New SlidingSurface
            Dim X3max As Double
            InfS = SetInflunceZoneAsSlidingSurface(MyN, ST, MyW, DR_SIDE, DS, X3max, P3)
            Dim QQ As Double = LF * P_FootingWithinSlice(F, MyN, y3Dmin, y3Dmax, InfS.Slices(0).Xs1, InfS.Slices(0).Xs2, DS, InfS.Slices(0).Zs1, InfS.Slices(0).Zs2, P3)
            If QQ <> 0 Then
                Dim LastInd As Integer = ST.SurfaceL.GetUpperBound(0)
                Dim X3 As Double = MyW.x
                Dim X1 As Double = F.x - DR_SIDE * (F.Bx / 2 * Math.Cos(RAD(F.THETA)) + F.By / 2 * Math.Sin(RAD(F.THETA)))
                Dim B1 As Double = Math.Abs(F.Bx * Math.Cos(RAD(F.THETA))) + Math.Abs(F.By * Math.Sin(RAD(F.THETA)))
                Dim Z1 As Double = F.z
                Dim X1_X3 As Double = Math.Abs(X3 - X1)
                ' B1 and F.y become Bfooting and Yfooting, which switch on the meshed-footing
                ' reduction along the wall axis in SetWMATAsurcharge.
                Call SetWMATAsurcharge(MyN, QQ, DR_SIDE, ST, MyW, LOADTYPE_INDIVIDUAL_FOOTING_AS_POINTLOAD, Z1, X1_X3, B1, F.y)
            End If
        End Sub
        ''' <summary>
        ''' WallInstance overload. The lever arm runs from the inner end of the stage surface to the
        ''' footing edge X3, computed as in the other overload.
        ''' </summary>
        Public Shared Sub CalculateFootingLoad(ByRef F As Footing, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCaseIndx As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef LF As Double, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
            Dim InfS As New SlidingSurface
            Dim X3max As Double
            InfS = SetInflunceZoneAsSlidingSurface(MyN, ST, Winst, DR_SIDE, DS, X3max, P3)
            Dim QQ As Double = LF * P_FootingWithinSlice(F, MyN, y3Dmin, y3Dmax, InfS.Slices(0).Xs1, InfS.Slices(0).Xs2, DS, InfS.Slices(0).Zs1, InfS.Slices(0).Zs2, P3)
            If QQ <> 0 Then
                Dim LastInd As Integer = ST.SurfaceL.GetUpperBound(0)
                Dim XCOHI As Double = ST.SurfaceL(LastInd).X           'Extend linload to end of outter slope
                If DR_SIDE > 0 Then
                    XCOHI = ST.SurfaceR(0).X                          'Extend linload to begin of outer slope
                End If
                Dim X3 As Double = F.x - DR_SIDE * (F.Bx / 2 * Math.Cos(RAD(F.THETA)) + F.By / 2 * Math.Sin(RAD(F.THETA)))
                Dim B1 As Double = Math.Abs(F.Bx * Math.Cos(RAD(F.THETA))) + Math.Abs(F.By * Math.Sin(RAD(F.THETA)))
                Dim Z1 As Double = F.z
                Dim X1_X3 As Double = Math.Abs(XCOHI - X3)
                Call SetWMATAsurcharge(MyN, QQ, DR_SIDE, ST, MyW, LOADTYPE_INDIVIDUAL_FOOTING_AS_POINTLOAD, Z1, X1_X3, B1, F.y)
            End If
        End Sub
        ''' <summary>
        ''' Builds a SlidingSurface with one slice from the zone limit X3 to the wall. At the far
        ''' end the top and base are both the ground height there. At the wall end the base lies
        ''' DepthStep below the ground, so the load routines read a slice whose base slopes down
        ''' toward the wall.
        ''' </summary>
        Public Shared Function SetInflunceZoneAsSlidingSurface(ByRef MyN As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DR_SIDE As Integer, ByRef DS As DesignSection, ByRef XlimSearch As Double, ByRef P3 As Project3D_Deep) As SlidingSurface
            Dim X3 As Double
            Dim MaxH As Double      'Max available excavation depth
            Call FindMaxElevationWithinInfluenceLine(MyN, ST, MyW, DR_SIDE, DS.ProjectInfo, MaxH, X3, P3)
            'Set SlidingSurface
            SetInflunceZoneAsSlidingSurface = New SlidingSurface
            SetInflunceZoneAsSlidingSurface.Slices = New SlopeSlice(0) {}
            SetInflunceZoneAsSlidingSurface.Slices(0) = New SlopeSlice(0)
            ' DepthStep is 2 ft, or its metric equivalent rounded to two decimals.
            Dim DepthStep As Double = 2
            If DS.ProjectInfo.UnitSystem > 1 Then DepthStep = Math.Round(2 * ft_m, 2)
            If DR_SIDE <= 0 Then
                SetInflunceZoneAsSlidingSurface.Slices(0).Xs1 = X3
                SetInflunceZoneAsSlidingSurface.Slices(0).Zs1 = Y_SurfaceNoWalls(MyN, X3, ST)
                Dim Lastind As Integer = ST.SurfaceL.GetUpperBound(0)
                SetInflunceZoneAsSlidingSurface.Slices(0).Xs2 = MyW.x
                SetInflunceZoneAsSlidingSurface.Slices(0).ZT1 = SetInflunceZoneAsSlidingSurface.Slices(0).Zs1
                SetInflunceZoneAsSlidingSurface.Slices(0).ZT2 = Y_SurfaceNoWalls(MyN, MyW.x, ST)
                SetInflunceZoneAsSlidingSurface.Slices(0).Zs2 = Y_SurfaceNoWalls(MyN, MyW.x, ST) - DepthStep
            Else
                SetInflunceZoneAsSlidingSurface.Slices(0).Xs2 = X3
                SetInflunceZoneAsSlidingSurface.Slices(0).Zs2 = Y_SurfaceNoWalls(MyN, X3, ST)
                SetInflunceZoneAsSlidingSurface.Slices(0).ZT2 = SetInflunceZoneAsSlidingSurface.Slices(0).Zs2
                SetInflunceZoneAsSlidingSurface.Slices(0).Xs1 = MyW.x
                SetInflunceZoneAsSlidingSurface.Slices(0).ZT1 = Y_SurfaceNoWalls(MyN, MyW.x, ST)
                SetInflunceZoneAsSlidingSurface.Slices(0).Zs1 = Y_SurfaceNoWalls(MyN, MyW.x, ST) - DepthStep
            End If
            XlimSearch = X3
        End Function
        ''' <summary>
        ''' WallInstance overload. The inner end is the last SurfaceL vertex or the first SurfaceR
        ''' vertex. Its top is the stage ground level and its base lies DepthStep below the
        ''' excavation level, so the slice reaches the full excavated depth.
        ''' </summary>
        Public Shared Function SetInflunceZoneAsSlidingSurface(ByRef MyN As Integer, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef DR_SIDE As Integer, ByRef DS As DesignSection, ByRef XlimSearch As Double, ByRef P3 As Project3D_Deep) As SlidingSurface
            Dim X3 As Double
            Dim MaxH As Double      'Max available excavation depth
            Call FindMaxElevationWithinInfluenceLine(MyN, ST, MyW, DR_SIDE, DS.ProjectInfo, MaxH, X3, P3)
            'Set SlidingSurface
            SetInflunceZoneAsSlidingSurface = New SlidingSurface
            SetInflunceZoneAsSlidingSurface.Slices = New SlopeSlice(0) {}
            SetInflunceZoneAsSlidingSurface.Slices(0) = New SlopeSlice(0)
            Dim DepthStep As Double = 2
            If DS.ProjectInfo.UnitSystem > 1 Then DepthStep = Math.Round(2 * ft_m, 2)
            If DR_SIDE <= 0 Then
                SetInflunceZoneAsSlidingSurface.Slices(0).Xs1 = X3
                SetInflunceZoneAsSlidingSurface.Slices(0).Zs1 = Y_Surface(MyN, X3, ST, MyW, P3, False)
                Dim Lastind As Integer = ST.SurfaceL.GetUpperBound(0)
                SetInflunceZoneAsSlidingSurface.Slices(0).Xs2 = ST.SurfaceL(Lastind).X
                SetInflunceZoneAsSlidingSurface.Slices(0).ZT1 = SetInflunceZoneAsSlidingSurface.Slices(0).Zs1
                SetInflunceZoneAsSlidingSurface.Slices(0).ZT2 = DesignSection.GetGroundLevel(ST)
                SetInflunceZoneAsSlidingSurface.Slices(0).Zs2 = DesignSection.GetExcavationLevel(ST) - DepthStep
            Else
                SetInflunceZoneAsSlidingSurface.Slices(0).Xs2 = X3
                SetInflunceZoneAsSlidingSurface.Slices(0).Zs2 = Y_Surface(MyN, X3, ST, MyW, P3, False)
                SetInflunceZoneAsSlidingSurface.Slices(0).ZT2 = SetInflunceZoneAsSlidingSurface.Slices(0).Zs2
                SetInflunceZoneAsSlidingSurface.Slices(0).Xs1 = ST.SurfaceR(0).X
                SetInflunceZoneAsSlidingSurface.Slices(0).ZT1 = DesignSection.GetGroundLevel(ST)
                SetInflunceZoneAsSlidingSurface.Slices(0).Zs1 = DesignSection.GetExcavationLevel(ST) - DepthStep
            End If
            ' XlimSearch returns the zone limit to callers, as the other overload does.
            XlimSearch = X3
        End Function
    End Class
End Module
