Imports HelixPile.MODsoils
Imports HelixPile.MOD_SoilCodes


Partial Module MOD_SlopeStabl
    Partial Public Class SlidingSurface

        'ORDINARY STRENGTHS

        'GLOBAL TOTALS:

        ''' <summary>
        ''' Works on S, not Me, except that MexternalWalls and MexternalVerticalEndsRES are read
        ''' from this instance. The DR_Side flip uses the parameter, not S.DR_Side.
        ''' </summary>
        Public Sub Slope_Ordinary(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef S As SlidingSurface, ByRef SL As SlopeSearch, ByRef MyB As Boring, ByRef DR_Side As Integer, ByRef SLP As SlopePoint, ByRef y3D1 As Double, ByRef y3D2 As Double, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode)
            'copied from Modslope.vb on 2-5-2017
            'this is the original 2D method that works with plane strain methods


            'DECLARE VARIABLES
            Dim i As Integer
            Dim N As Double
            Dim T As Double
            Dim TT As Double
            Dim L As Integer 'upper bound on number of slices
            Dim DF_Yp12 As Double
            Dim DF_Yp22 As Double
            Dim FOS As Double
            Dim XXa As Integer
            Dim XXb As Integer

            Dim KeyMessage As String


            ' L is the last slice index, so every per-slice array below holds L + 1 entries.
            L = S.Slices.GetUpperBound(0)

            Dim FacFs As Double
            FacFs = tempUserCode.S(0).F_LV


            Dim Hlf As Double

            Dim VX As Double
            Dim HY As Double

            Dim COSan(L) As Double
            Dim SINan(L) As Double
            Dim Tana(L) As Double
            Dim Side_Weight As Double
            Dim Ws As Double
            Dim Qa As Double

            Dim Q As Double
            Dim A As Double
            Dim B As Double
            Dim Bw As Double

            Dim V As Double
            Dim VS As Double
            Dim VW As Double
            Dim VC As Double

            Dim N1 As Double
            Dim N2 As Double
            Dim FR As Double
            Dim FR1 As Double
            Dim FR2 As Double

            Dim KN As Double
            Dim KT As Double
            Dim Vn As Double
            Dim Vt As Double
            Dim Ktc As Double

            Dim Rotation As Double
            Dim MDPsum As Double
            Dim MRsum As Double
            Dim DF_Yp1 As Double
            Dim Y7 As Double

            'VARIABLE ADDED EARLIER:
            Dim T9 As Double
            Dim T10 As Double
            Dim T11 As Double


            ''''''''''''''''''''''''''''''''
            'NEEDED FOR CONVERSION TO STATIC EQUILIBRIUM:
            'Define variables needed for summing strengths and loads for rotational equilibrium:

            'Moments:
            'Earth pressure loads/walls = mexternal
            'Surcharge Loads= mexternalLOADS
            'Supports = MexternalSupports
            'tiebacks = MexternalWalls

            Dim SUM_FY As Double 'normal forces
            Dim SUM_MR As Double 'resisting moments (strength slices)
            Dim SUM_MZ As Double 'driving slices
            Dim SUM_MS As Double

            Dim Ta As Double 'weight per slice
            Dim Tpa As Double
            Dim Tba As Double
            Dim Tb As Double 'tieback force on slice

            Dim Ktp As Double 'combined passive earth pressure and tieback forces
            Dim KHc As Double
            'working variable:
            Dim TCb As Double 'Cohesion
            Dim TCpa As Double ' Cohesion * tension crack depth
            Dim TCpb As Double 'cohesion times length of contact along base

            Dim R1 As Double 'resisting moments
            Dim D7 As Double 'factor of safety


            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Hlf = 0


            Dim FOSsup As Double
            Dim i2 As Integer 'supports index

            Dim fact As Double
            '---------------------------------------------------------------------------------------------
            'CODE FOR DOING STANDARD CLASSIC SLOPE STATICS EQUILIBRIUM:

            Dim FSsup As Double
            Dim MS1 As Double
            Dim SUM_MSS As Double

            Dim i1 As Integer
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim UseSupports As Boolean
            Dim UseTiebacks As Boolean

            '''''''''''''''''''sequence for setting forces'''''''''''''''''''''''

            'get total forces on slice from weight and external surcharge loads
            'get rotational sum of forces


            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            For i = 0 To L
                ' "an" is the base inclination in radians, as Math.Cos and Math.Sin expect.
                COSan(i) = System.Math.Cos(S.Slices(i).an)
                SINan(i) = System.Math.Sin(S.Slices(i).an)
                S.Slices(i).SetSumFy()

                If S.Slices(i).nTiebacks = 0 Then
                Else
                    ' SINan is not flipped yet at this point, so this tieback term uses the raw
                    ' base angle whatever the value of DR_Side.
                    S.Slices(i).SUM_FY += -S.Slices(i).nTiebacks * System.Math.Abs(COSan(i)) + S.Slices(i).TpTiebacks * SINan(i)

                End If
                ' FR is the friction angle in radians. Tana feeds the N * tan(phi) term of the
                ' base shear strength.
                Tana(i) = System.Math.Tan(S.Slices(i).FR)
            Next

            ' Negating only the sines makes the driving tangential term take the same sign for a
            ' right-side failure. Cosines are always used through Abs, so they need no flip.
            If DR_Side = 1 Then 'flip everything around to analyze on the side of the right retaining wall
                For i = 0 To L
                    SINan(i) = -SINan(i)
                Next i
            End If

            'WORKING VARIABLES
            '''''''''''''''''''''''
            N = 0.0# 'normal force (sin alpha * sigma_1 * W (weight), need to add cohesion
            T = 0.0# 'tangential driving force
            Side_Weight = 0.0# 'driving side wall AREAS ONLY
            Qa = 0.0# 'adhesion term
            DF_Yp12 = 0.0#
            DF_Yp22 = 0.0#

            Dim Mwalls As Double
            ' Wall moments come from Me, so the caller must set them on this instance when it
            ' differs from S.
            Mwalls = MexternalWalls


            Dim PWF2() As Double
            Dim BLa() As Double


            ReDim PWF2(L), BLa(L)

            FOS = 0

            Dim PWTr As Double
            PWTr = MexternalVerticalEndsRES


            Dim Qu() As Double


            ReDim Qu(L)
            Dim Fadhesion As Double
            ' Clamped so the factor is never below 1.
            Fadhesion = System.Math.Max(tempUserCode.S(0).F_Slope, 1.0R)


            MDPsum = 0
            MRsum = 0

            S.SUM_DE = 0

            Dim Pa() As Double

            Dim TiebackCohesionFactor As Double
            TiebackCohesionFactor = 1.0R
            If SL.UseFactorForTiebackShear = True Then
                ' Capped at 1, so this option can only reduce tieback shear, never raise it.
                TiebackCohesionFactor = System.Math.Min(SL.FactorTiebackShear, 1.0R)
            End If


            Dim Tc As Double 'cohesion force
            Tc = 0
            Dim TcTieBacks As Double

            ReDim Pa(L)

            For i = 0 To L
                'CREATE NORMAL FROM COS(an) instead of using the Vn passed

                N1 = S.Slices(i).SumFyNoBottomWaterNoSupports
                ' Normal force is the slice vertical load projected normal to the base, minus the
                ' base uplift UbF.
                S.Slices(i).N = N1 * (System.Math.Abs(COSan(i))) - S.Slices(i).UbF
                ' Uplift can exceed the projected load. For example, N1 = 100, cos = 0.8 and UbF =
                ' 90 give -10, which becomes 0, so friction can never turn into a driving force.
                S.Slices(i).N = System.Math.Max(S.Slices(i).N, 0.0R)

                'sum horizontal and vertical driving loads
                T = N1 * SINan(i)
                'Resistance factors do not reduce strength to allow circle center movement for static equilibrium:
                T *= S.Slices(i).R

                ' Mohr-Coulomb base strength is c * base length + N * tan(phi). Times the radius R
                ' it becomes the resisting moment summed in VS. VS and VW are zeroed by VB on each
                ' call.
                Pa(i) = S.Slices(i).c * S.Slices(i).L + S.Slices(i).N * Tana(i)
                VS += Pa(i) * S.Slices(i).R

                'add tieback load effect for normal force and shear cohesion

                If S.Slices(i).nTiebacks = 0 Then
                Else
                    ' VS has already taken Pa(i), so the tieback normal and shear added below
                    ' never reach VS. Tieback resistance enters only through MDPsum.
                    Tb = S.Slices(i).TpTiebacks + S.Slices(i).tBtiebacks
                    MDPsum += Tb * S.Slices(i).R
                    ' This is applied after the clamp at zero, so a slice with full uplift still
                    ' keeps its tieback normal.
                    S.Slices(i).N += S.Slices(i).nTiebacks
                    Pa(i) += S.Slices(i).tBtiebacks
                End If

                ' tB stores the base strength including tieback shear, for use outside this sum.
                S.Slices(i).tB = Pa(i)

                'sum moments of slices
                VW += T
            Next


            ' Driving moment is the slice tangential moments plus the surcharge and earthquake
            ' moments stored on S.
            N2 = VW + S.MexternalLOADS + S.MexternalEQK

            ' Resisting moment is base strength plus supports, walls and tieback moments. For
            ' example, R1 = 1200 and N2 = 800 give FSrot = 1.5.
            R1 = VS + S.MexternalSupports + Mwalls + MDPsum

            Try
                ' Double division never throws. N2 = 0 gives Infinity or NaN, and that value is
                ' stored as FSrot.
                D7 = R1 / N2
            Catch ex As Exception

            End Try


            S.FSrotExists = True
            S.FSrot = D7
        End Sub

        ''' <summary>
        ''' Clears only the general, earthquake and load moments. Supports, walls and vertical end
        ''' moments keep their values.
        ''' </summary>
        Public Sub ResetResults()
            'Call this variable if the zero FS analysis is to be performed.
            Mexternal = 0.0R
            MexternalEQK = 0R
            MexternalLOADS = 0R
        End Sub

        ''' <summary>
        ''' DR_Side and Windex are ByRef, so a side switch made here reaches the caller as well as
        ''' Me.DR_Side.
        ''' </summary>
        Sub SetSlices(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SS As SlopeSearch, ByRef SLP As SlopePoint, ByRef R As Double, ByRef Windex As Integer, ByRef tempUserCode As General_SoilCode, OptionIncludeWaterOnSides As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseCustomLineMode As Boolean, ByRef PwedgeL As Dpoint, ByRef PwedgeR As Dpoint, ByRef AngleAct As Double, ByRef AnglePas As Double, ByRef CustomFailureSurface As SurfaceLine, ByRef UseSlopeCodeB As Boolean, ByRef OptionSetSideStrengths As Boolean, ByRef DIV_SIDE As Double, ByRef OptForceCustomSurface As Boolean, OptAllowDRswitch As Boolean, ByRef P3 As Project3D_Deep, OptIncludeRTwallStrength As Boolean)
            'this just creates the slices for the active and passive side and sets the R, Phi', c, and ac, geometry, c and Phi'
            'cohesive, weights, tributary lengths, and width information. 

            'other slice information such as UISE, tieback tension and earth pressure coefficients, forces are set later

            'it detects if the potential slope instability failure is on either the driving (DR_Side) the left or right side
            'without regards to the location of earth pressure loads
            '(-1 = left, 1 = right)

            'WIndex is an index to the WALL that is the driving wall
            'oRDER IS same order as design points
            'keep in mind it is always sorted by the wall crest, bottommost to the right

            'the mode allows switching from a reverse DR_Side direction

            'DECLARE VARIABLES
            Dim i As Integer
            Dim N As Double
            Dim UM As Integer
            Dim KeyMessage As String

            Dim Uzero As Double
            Dim pzero As Double
            Dim psubmerZero As Double
            Dim usubmerZero As Double

            Dim slices_a() As Double
            Dim slices_x() As Double
            Dim slices_y() As Double
            Dim RepeatLoop As Integer
            'add loop to ensure the first slice has the water and it works
            Dim DR_side_begin As Integer
            Dim DR_side_base As Integer


            '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 

            RepeatLoop = 0
            ' The body runs once. It exits directly or sets RepeatLoop to 1, so after a side
            ' switch the surface is not regenerated. SetSlicesFromPoints gets the first-pass
            ' points with the new DR_Side.
            DR_side_begin = DR_Side
            Do
                GenerateSlipSurface(MyN, slices_x, slices_y, slices_a, SS, DS.Staging(0).S(MyN), SLP.X, SLP.Y, R, DR_Side, DS.Staging(Windex).MyWall, DS, Xground, Zground, tempUserCode, MyB, MySoils, UseCustomLineMode, PwedgeL, PwedgeR, AngleAct, AnglePas, CustomFailureSurface, UseSlopeCodeB, OptForceCustomSurface, P3)
                ' UM + 1 is the last surface point, and index 0 is the first.
                UM = slices_x.GetUpperBound(0) - 1
                'check for wall on the right
                'to change driving sides if you run into retaining wall
                If OptAllowDRswitch Then
                    If DS.UseRightWall = True Then
                        ' The surface ends lower than it starts, so the failure is taken as moving
                        ' left. Staging(1) must exist whenever UseRightWall is True.
                        If slices_y(UM + 1) < slices_y(0) Then
                            'run into right wall
                            'reverse side; shift driving side center slice to the left most

                            DR_Side = -1
                            Me.DR_Side = -1

                            ' The surface ends beyond the second wall, so that wall becomes the
                            ' driving wall.
                            If slices_x(UM + 1) > DS.Staging(1).MyWall.X Then
                                Windex = 1
                            End If
                        ElseIf slices_x(UM + 1) > DS.Staging(1).MyWall.X And slices_x(0) > DS.Staging(0).S(MyN).SurfaceR(0).X Then
                            'run into left wall
                            'reverse side; shift driving side center slice to the right most
                            Windex = 1
                            DR_Side = 1
                            Me.DR_Side = 1
                        End If
                    End If

                    If DR_Side = DR_side_begin Then
                        Exit Do
                    Else
                        RepeatLoop += 1
                    End If
                Else
                    ' When switching is off, DR_Side is passed on unchanged.
                    Exit Do
                End If
            Loop Until RepeatLoop >= 1 'cursed singularity killer!!!
            ' EQ_Use is read from the first staging for the current section.
            SetSlicesFromPoints(MyN, DR_Side, DS, MyB, MySoils, SS, SLP, R, tempUserCode, OptionIncludeWaterOnSides, Xground, Zground, UseCustomLineMode, CustomFailureSurface, UseSlopeCodeB, OptionSetSideStrengths, DIV_SIDE, OptForceCustomSurface, slices_x, slices_y, DS.Staging(0).S(MyN).EQ_Use, P3, OptIncludeRTwallStrength)


        End Sub

        ''' <summary>
        ''' Same as SetSlices, but it always allows the side switch when a right wall is used, with
        ''' no OptAllowDRswitch gate.
        ''' </summary>
        Sub SetSlicesCustomLimits(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SS As SlopeSearch, ByRef SLP As SlopePoint, ByRef R As Double, ByRef Windex As Integer, ByRef tempUserCode As General_SoilCode, OptionIncludeWaterOnSides As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseCustomLineMode As Boolean, ByRef CustomFailureSurface As SurfaceLine, ByRef UseSlopeCodeB As Boolean, ByRef OptionSetSideStrengths As Boolean, ByRef DIV_SIDE As Double, ByRef OptForceCustomSurface As Boolean, ByRef P3 As Project3D_Deep, OptIncludeRTwallStrength As Boolean)
            'this just creates the slices for the active and passive side and sets the R, Phi', c, and ac, geometry, c and Phi'
            'cohesive, weights, tributary lengths, and width information. 

            'other slice information such as UISE, tieback tension and earth pressure coefficients, forces are set later

            'it detects if the potential slope instability failure is on either the driving (DR_Side) the left or right side
            'without regards to the location of earth pressure loads
            '(-1 = left, 1 = right)

            'WIndex is an index to the WALL that is the driving wall
            'oRDER IS same order as design points
            'keep in mind it is always sorted by the wall crest, bottommost to the right

            'the mode allows switching from a reverse DR_Side direction

            'DECLARE VARIABLES
            Dim i As Integer
            Dim N As Double
            Dim UM As Integer
            Dim KeyMessage As String

            Dim Uzero As Double
            Dim pzero As Double
            Dim psubmerZero As Double
            Dim usubmerZero As Double

            Dim slices_a() As Double
            Dim slices_x() As Double
            Dim slices_y() As Double
            Dim RepeatLoop As Integer
            'add loop to ensure the first slice has the water and it works
            Dim DR_side_begin As Integer
            Dim DR_side_base As Integer


            '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 

            RepeatLoop = 0
            DR_side_begin = DR_Side
            Do
                GenerateSlipSurfaceCustom(MyN, slices_x, slices_y, slices_a, SS, DS.Staging(0).S(MyN), SLP.X, SLP.Y, R, DR_Side, DS.Staging(Windex).MyWall, DS, Xground, Zground, tempUserCode, MyB, MySoils, UseCustomLineMode, CustomFailureSurface, UseSlopeCodeB, OptForceCustomSurface, P3)
                UM = slices_x.GetUpperBound(0) - 1
                'check for wall on the right
                'to change driving sides if you run into retaining wall
                If DS.UseRightWall = True Then
                    If slices_y(UM + 1) < slices_y(0) Then
                        'run into right wall
                        'reverse side; shift driving side center slice to the left most

                        DR_Side = -1
                        Me.DR_Side = -1

                        If slices_x(UM + 1) > DS.Staging(1).MyWall.X Then
                            Windex = 1
                        End If
                    ElseIf slices_x(UM + 1) > DS.Staging(1).MyWall.X And slices_x(0) > DS.Staging(0).S(MyN).SurfaceR(0).X Then
                        'run into left wall
                        'reverse side; shift driving side center slice to the right most
                        Windex = 1
                        DR_Side = 1
                        Me.DR_Side = 1
                    End If
                End If

                ' The loop can still only run once, as in SetSlices.
                If DR_Side = DR_side_begin Then
                    Exit Do
                Else
                    RepeatLoop += 1
                End If
            Loop Until RepeatLoop >= 1 'cursed singularity killer!!!

            SetSlicesFromPoints(MyN, DR_Side, DS, MyB, MySoils, SS, SLP, R, tempUserCode, OptionIncludeWaterOnSides, Xground, Zground, UseCustomLineMode, CustomFailureSurface, UseSlopeCodeB, OptionSetSideStrengths, DIV_SIDE, OptForceCustomSurface, slices_x, slices_y, DS.Staging(0).S(MyN).EQ_Use, P3, OptIncludeRTwallStrength)


        End Sub


        ''' <summary>
        ''' Xs and Ys hold n + 1 points that define n slices, indexed 0 to UM.
        ''' </summary>
        Sub SetSlicesFromPoints(ByRef MyN As Integer, ByRef DR_SideBase As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SS As SlopeSearch, ByRef SLP As SlopePoint, ByRef R As Double, ByRef tempUserCode As General_SoilCode, OptionIncludeWaterOnSides As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseCustomLineMode As Boolean, ByRef CustomFailureSurface As SurfaceLine, ByRef UseSlopeCodeB As Boolean, ByRef OptionSetSideStrengths As Boolean, ByRef DIV_SIDE As Double, ByRef OptForceCustomSurface As Boolean, ByRef Xs() As Double, ByRef Ys() As Double, ByRef OptUseEQK As Boolean, ByRef P3 As Project3D_Deep, OptIncludeRTwallStrength As Boolean)
            Dim i As Integer
            Dim UM As Integer
            Dim AddLeft As Boolean
            Dim KeyMessage As String
            Dim UseWater As Boolean
            Dim OptionIncludeFluidPressure As Boolean
            Dim SliceSide As Integer
            'SET SLICES COORDINATES FIRST, GEOMETRY ONLY
            'continue building as points are generated

            UM = Xs.GetUpperBound(0) - 1


            ' A single-slice surface gets a midpoint inserted, so there are always at least two
            ' slices. For example, Xs = {0, 10} becomes {0, 5, 10}.
            If UM = 0 Then
                'need to add a fictional 2nd point for null slide plane condition
                Array_InsertPoint(Xs, 0.5R * (Xs(0) + Xs(1)), 1)
                Array_InsertPoint(Ys, 0.5R * (Ys(0) + Ys(1)), 1)
                UM = Xs.GetUpperBound(0) - 1
            End If
            ' Any slices from an earlier call are discarded.
            ReDim Slices(UM)

            SliceSide = DR_SideBase

            If UseCustomLineMode = True Then
                UseWater = True 'force water
            End If

            If DS.SoilZones.Count > 0 Then
                'always apply water test for zone soils
                UseWater = True
            End If

            If DS.Staging(0).S(MyN).Water.UseCustomSurface = True Then
                'force check for water
                'this is more difficult, as we need to apply a point-by-point check
                UseWater = True
            End If


            ' Any mode other than -1, 1 or 2 keeps DR_SideBase.
            Select Case SS.DrivingSideMode
                Case -1 'left
                    SliceSide = -1
                Case 1 'right
                    SliceSide = 1
                Case 2
                    'align with the lowest y-ground value, if there are differing y-ground values at x = xSLP

                    If UM > 1 Then
                        ' This compares the first point with Ys(UM + 1), the end point of the
                        ' last slice. Equal heights, or UM <= 1, keep DR_SideBase.
                        If Ys(0) > Ys(UM + 1) Then
                            SliceSide = -1
                        ElseIf Ys(UM + 1) > Ys(0) Then
                            SliceSide = 1
                        End If
                    End If

            End Select


            ' The last slice is built separately below, so the first UM slices use SliceSide and
            ' the water test from UseWater.
            For i = 0 To UM - 1
                AddLeft = False
                Slices(i) = New SlopeSlice(i, Xs(i), Xs(i + 1), Ys(i), Ys(i + 1), DS, MyN, P3)
                Slices(i).DR_Side = SliceSide
                ' For a right-side failure, the left end of the surface is the far end of the
                ' first slice.
                If i = 0 And SliceSide = 1 Then AddLeft = True

                Slices(i).SetSliceParameters(DS, MyB, MyN, MySoils, tempUserCode, SliceSide, KeyMessage, True, True, UseWater, OptionIncludeWaterOnSides, UseCustomLineMode, UseSlopeCodeB, Me, Xground, Zground, AddLeft, OptionSetSideStrengths, DIV_SIDE, P3, SS.UseRu, SS.Ru, SS.HoekBrownMode, SS, OptIncludeRTwallStrength)
            Next

            ' This runs before the last slice exists. It keeps the first slice base from sitting
            ' above the ground line, and the left-edge effective stress becomes zero at the
            ' surface.
            If Me.Slices(0).Zs1 > Me.Slices(0).ZT1 Then
                Me.Slices(0).Zs1 = Me.Slices(0).ZT1
                Me.Slices(0).sveL = 0.0R
            End If

            i = UM
            Slices(i) = New SlopeSlice(i, Xs(i), Xs(i + 1), Ys(i), Ys(i + 1), DS, MyN, P3)
            ' The last slice takes DR_SideBase, not SliceSide, and always runs the water test.
            Slices(i).DR_Side = DR_SideBase
            AddLeft = False 'LAST SLICE
            If DR_SideBase = -1 Then AddLeft = True

            Slices(i).SetSliceParameters(DS, MyB, MyN, MySoils, tempUserCode, SliceSide, KeyMessage, True, True, True, OptionIncludeWaterOnSides, UseCustomLineMode, UseSlopeCodeB, Me, Xground, Zground, AddLeft, OptionSetSideStrengths, DIV_SIDE, P3, SS.UseRu, SS.Ru, SS.HoekBrownMode, SS, OptIncludeRTwallStrength)


            ' Without the water test, the right edge of each slice is copied from the left edge of
            ' the next one, so shared edges carry one set of strengths and stresses.
            If UseWater = False Then
                For i = 0 To UM - 1
                    ' Slices inside a wall keep their own edge values.
                    If Slices(i).WallIndex < 0 Then
                        Slices(i).FR2 = Slices(i + 1).FR1
                        Slices(i).c2 = Slices(i + 1).c1
                        Slices(i).URF = Slices(i + 1).ULF
                        Slices(i).YWR_EL = Slices(i + 1).YWL_EL
                        Slices(i).Yur = Slices(i + 1).Yul
                        Slices(i).utR = Slices(i + 1).utL
                        Slices(i).ubR = Slices(i + 1).ubL
                        Slices(i).svtR = Slices(i + 1).svtL
                        Slices(i).sveR = Slices(i + 1).sveL

                        Slices(i).Qu2 = Slices(i + 1).Qu1
                        Slices(i).HB_StrengthModel2 = Slices(i + 1).HB_StrengthModel1
                        Slices(i).a_hb2 = Slices(i + 1).a_hb1
                        Slices(i).m_hb2 = Slices(i + 1).m_hb1
                        Slices(i).s_hb2 = Slices(i + 1).s_hb1
                        Slices(i).GSI_2 = Slices(i + 1).GSI_1
                        Slices(i).mi2 = Slices(i + 1).mi1
                        Slices(i).dhb2 = Slices(i + 1).dhb1
                        Slices(i).SoilType2 = Slices(i + 1).SoilType1

                        ' When the copied edge geometry does not match, the slice is recomputed
                        ' without the left-add step.
                        If Slices(i).ZT2 <> Slices(i + 1).ZT1 Or Slices(i).Zs2 <> Slices(i + 1).Zs1 Then
                            'check if custom surface created an inconsistency
                            Slices(i).SetSliceParameters(DS, MyB, MyN, MySoils, tempUserCode, DR_SideBase, KeyMessage, False, False, True, OptionIncludeWaterOnSides, UseCustomLineMode, UseSlopeCodeB, Me, Xground, Zground, False, OptionSetSideStrengths, DIV_SIDE, P3, SS.UseRu, SS.Ru, SS.HoekBrownMode, SS, OptIncludeRTwallStrength)
                        End If
                        If OptionSetSideStrengths = True Then
                            Slices(i).PassSideParameters(Slices(i + 1), Slices(i), False)
                        End If
                    End If
                Next
            End If

            ' The crack sits at the driving end: the first slice for left or zero DR_SideBase, and
            ' the last slice for right.
            If SS.UseTensionCrack = True Then
                If SS.Crack_FillWithWater = True Then
                    If DR_SideBase <= 0 Then
                        Slices(0).SetTensionSlice(-1, True, DS.Staging(0).Water, DS.ProjectInfo)
                    Else
                        Slices(UM).SetTensionSlice(1, True, DS.Staging(0).Water, DS.ProjectInfo)
                    End If
                End If

                Zcrack = 0
                ' Zcrack is measured on the driving edge of the chosen slice: the left edge of
                ' the first slice, or the right edge of the last slice.
                If DR_SideBase <= 0 Then
                    Zcrack = Slices(0).ZT1 - Slices(0).Zs1
                Else
                    Zcrack = Slices(Slices.GetUpperBound(0)).ZT2 - Slices(Slices.GetUpperBound(0)).Zs2
                End If

            End If


            ' This must run after all slices exist and their edges are matched.
            If OptionSetSideStrengths Then
                For i = 0 To UM
                    Slices(i).SideSliceSetTribDX()
                Next i
            End If

            Dim XsliceMid As Double
            XsliceMid = 0

            Dim NW As Integer
            NW = DS.GetNumberOfWalls()

            ' Covers indices 0 to NW inclusive. BaseWallIsActive decides which of them count.
            For Window As Integer = 0 To NW
                If DS.BaseWallIsActive(Window, MyN) Then
                    'retaining wall

                    'GENERAL CALCULATION of cohesion strength for all wall types
                    'use geometric midpoint:
                    If DS.Staging(Window).MyWall.WallType() <> 7 Then ' WallTypeEnum.GeoPoint
                        'set average of the soils on the left and the soils on the right for the slice
                        'this is an old style wall
                        Dim xW As Double
                        xW = DS.Staging(Window).MyWall.X

                        Dim x1 As Double
                        x1 = DS.Staging(Window).S(MyN).SurfaceR(0).X
                        Dim xmid As Double
                        xmid = 0.5R * (xW + x1)
                        ' The last slice is never tested. Only the first slice holding the
                        ' midpoint between the wall and the first right surface point is changed.
                        For i = 0 To Slices.GetUpperBound(0) - 1
                            ' Both edges get the larger total vertical stress, so the slice is
                            ' uniform across the wall.
                            If Slices(i).Xs1 <= xmid And xmid <= Slices(i).Xs2 Then
                                Slices(i).svtL = Math.Max(Slices(i).svtL, Slices(i).svtR)
                                Slices(i).svtR = Slices(i).svtL
                                Exit For
                            End If
                        Next
                    Else

                        If OptIncludeRTwallStrength = True Then
                            'quasi wall, new method to detect adverse soil conditions based on what is assigned:

                            Dim XLminRTwall As Double
                            Dim XLmaxRTwall As Double
                            XLminRTwall = DS.Staging(Window).RT_Wal.x(0)
                            XLmaxRTwall = Array_FindMax(DS.Staging(Window).RT_Wal.x)

                            Dim Leg1RTwall As Boolean
                            Dim Leg2RTwall As Boolean
                            Dim LegZZRTwall As Boolean

                            Dim X7RTwall As Double
                            Dim Z7RTwall As Double

                            For i = 0 To Slices.GetUpperBound(0) - 1
                                ' Only slices lying wholly within the wall outline's x range are
                                ' checked.
                                If Slices(i).Xs1 >= XLminRTwall And Slices(i).Xs2 <= XLmaxRTwall Then
                                    'is the wall point within/rightish??
                                    Leg1RTwall = DS.Staging(Window).RT_Wal.PointIsWithin(Slices(i).Xs2, Slices(i).Zs2)
                                    If Leg1RTwall = False Then Leg2RTwall = DS.Staging(Window).RT_Wal.PointIsWithin(Slices(i).Xs1, Slices(i).Zs1)
                                    If Leg1RTwall = False And Leg2RTwall = False Then
                                        'get adverse soils condition
                                        LegZZRTwall = Path_Segment_Intersect_Array(DS.Staging(Window).RT_Wal.x, DS.Staging(Window).RT_Wal.y, Slices(i).Xs1, Slices(i).Zs1, Slices(i).Xs2, Slices(i).Zs2, X7RTwall, Z7RTwall)

                                    End If

                                    ' A slice that touches or crosses the wall outline gets a
                                    ' fixed cohesion on both edges and the average.
                                    If Leg1RTwall = True Or Leg2RTwall = True Or LegZZRTwall = True Then
                                        ' For unit systems above 1, the fixed value is rescaled by
                                        ' the UnitConvert cohesion ratio.
                                        If DS.ProjectInfo.UnitSystem > 1 Then
                                            'the math doesn't change since units are in kN/m. Just the magnitude
                                            'convert to psf
                                            Slices(i).c1 = 500 * UnitConvert(1).c / UnitConvert(DS.ProjectInfo.UnitSystem - 1).c
                                            Slices(i).c2 = Slices(i).c1
                                            Slices(i).c = Slices(i).c1
                                        Else
                                            'actually convert to kPa from t/m2
                                            Slices(i).c1 = 100.0R
                                            Slices(i).c2 = 100.0R
                                            Slices(i).c = 100.0R
                                        End If

                                    End If
                                End If
                            Next
                        End If

                        ' Runs for every active GeoPoint wall, even when OptIncludeRTwallStrength
                        ' is False.
                        AdjustSlicesForRTwall(Window, DS, MyB, MyN, MySoils, tempUserCode, DR_SideBase, KeyMessage, False, OptionIncludeWaterOnSides, UseCustomLineMode, UseSlopeCodeB, Me, Xground, Zground, False, OptionSetSideStrengths, DIV_SIDE, P3, SS.UseRu, SS.Ru, SS.HoekBrownMode, SS, OptIncludeRTwallStrength)

                    End If

                End If
            Next

            ' Weights and averages must follow every edge and wall adjustment above.
            For i = 0 To UM
                Slices(i).CalculateWeightAndAverageParameters(Slices(i))
                Slices(i).SetRadius(SLP.X, SLP.Y)
                'set narm arm between moment centers x values
                XsliceMid = (Slices(i).Xs1 + Slices(i).Xs2) * 0.5R
                ' Narm is the horizontal arm from the circle center and is positive when the slice
                ' lies left of the center. For example, SLP.X = 20 with Xs1 = 4 and Xs2 = 8 gives
                ' Narm = 14.
                Slices(i).Narm = SLP.X - XsliceMid
            Next


            ' Horizontal seismic terms take the opposite sign of DR_SideBase, so they flip with
            ' the driving side.
            If OptUseEQK Then

                If UseSlopeCodeB = False Then
                    ' For example, Wn = 50, EQ_ax = 0.1, EQ_ay = 0.1, F_EQ = 1 and DR_SideBase = 1
                    ' give FEQ_X = -5 and FEQ_Y = 5.
                    For i = 0 To UM
                        'this applies the equivalent static earthquake force
                        Slices(i).Ax = -DR_SideBase * DS.Staging(0).S(MyN).EQ_ax * tempUserCode.S(0).F_EQ
                        Slices(i).Az = DS.Staging(0).S(MyN).EQ_ay * tempUserCode.S(0).F_EQ
                        Slices(i).FEQ_Y = Slices(i).Wn * DS.Staging(0).S(MyN).EQ_ay * tempUserCode.S(0).F_EQ
                        Slices(i).FEQ_X = -Slices(i).Wn * DS.Staging(0).S(MyN).EQ_ax * DR_SideBase * tempUserCode.S(0).F_EQ
                    Next i
                Else
                    'apply slope code code case a
                    Dim SlopeCodeCaseCurrent As General_SoilCode
                    ' Here the earthquake factor comes from slope code case 0, not from
                    ' tempUserCode.
                    SlopeCodeCaseCurrent = New General_SoilCode(0)
                    SlopeCodeCaseCurrent.S(0) = ReturnSlopeCodeCase(MyN, tempUserCode, 0, DS, SS, True)

                    For i = 0 To UM
                        'this applies the equivalent static earthquake force
                        Slices(i).Ax = -DR_SideBase * DS.Staging(0).S(MyN).EQ_ax * SlopeCodeCaseCurrent.S(0).F_EQ
                        Slices(i).Az = DS.Staging(0).S(MyN).EQ_ay * SlopeCodeCaseCurrent.S(0).F_EQ
                        Slices(i).FEQ_Y = Slices(i).Wn * DS.Staging(0).S(MyN).EQ_ay * SlopeCodeCaseCurrent.S(0).F_EQ
                        Slices(i).FEQ_X = -Slices(i).Wn * DS.Staging(0).S(MyN).EQ_ax * DR_SideBase * SlopeCodeCaseCurrent.S(0).F_EQ
                    Next i

                End If
            End If
        End Sub

    End Class
End Module
