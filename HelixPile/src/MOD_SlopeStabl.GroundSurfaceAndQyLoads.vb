' Builds the ground-surface polyline used by the slope stability analysis, and adds vertical
' surcharge loads onto the slices of a sliding surface. The surface builders fill parallel Xg/Zg
' arrays from left to right: the left ground points, then wall crest points, then the right ground
' points, and optionally a far point beyond each project limit. Qy_Slice runs each load type in a
' fixed order: line loads, strip loads, train loads, then the 3D-only footings, buildings, point
' loads, vehicles and area surcharges. Every load routine adds into Slices(j).QsurY rather than
' assigning it, so calling them again on the same surface adds the loads a second time.
Option Explicit On
Imports HelixPile.MOD_SVE
Partial Module MOD_SlopeStabl
    Partial Public Class SlidingSurface
        ''' <summary>
        ''' Xg and Zg are rebuilt from scratch as zero-based parallel arrays. The index j always
        ''' holds the last filled position, and each appended point is written after growing both
        ''' arrays with ReDim Preserve. Stage 0 supplies the main left and right surfaces for stage
        ''' MyN, and stages 1..GetNumberOfWalls supply any further walls.
        ''' </summary>
        Public Shared Sub SetGroundSurfaceArray(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Xg() As Double, ByRef Zg() As Double, ByRef OptionIncludeBeyondLimits As Boolean)
            Dim i As Integer, j As Integer
            ' IL and IR are upper bounds, so the left surface contributes IL+1 points and the
            ' right surface IR+1 points.
            Dim IL As Integer = DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)
            Dim IR As Integer = DS.Staging(0).S(MyN).SurfaceR.GetUpperBound(0)
            Dim k As Integer, k1 As Integer
            Dim kbefore As Integer
            ' now define the arrays
            If OptionIncludeBeyondLimits Then kbefore = 1
            ' With IL=3 and no extension, the arrays get indices 0..3. With the extension,
            ' kbefore=1 gives 0..4, and slot 0 is kept for the far-left point.
            ReDim Xg(IL + kbefore)
            ReDim Zg(IL + kbefore)
            If OptionIncludeBeyondLimits Then
                ' The far-left point lies 50 project widths left of Left and takes the height of
                ' the first left point, so the surface continues flat. For example, Left=0 and
                ' Right=20 give X=-1000.
                Xg(0) = DS.ProjectInfo.Left - 50.0# * (DS.ProjectInfo.Right - DS.ProjectInfo.Left)
                Zg(0) = DS.Staging(0).S(MyN).SurfaceL(0).Y
            End If
            ' Left points are shifted up by kbefore so they do not overwrite the extension point.
            For i = kbefore To IL + kbefore
                Xg(i) = DS.Staging(0).S(MyN).SurfaceL(i - kbefore).X
                Zg(i) = DS.Staging(0).S(MyN).SurfaceL(i - kbefore).Y
            Next
            j = IL + kbefore
            ' include the toe of a wall
            If DS.Staging(0).MyWall.WallType <> 7 Then
                Dim Wtop As Double
                Wtop = DS.Staging(0).MyWall.Top
                If DS.WallElements.Count > 0 Then
                    ' When wall elements exist, the crest height is the higher of the stored top
                    ' and the active top that ReturnActiveWallTop returns for stage 0.
                    Wtop = Math.Max(Wtop, DS.ReturnActiveWallTop(DS.Staging(0).MyWall, MyN, 0, False))
                End If
                ' A crest point at the wall X is added only if it is higher than the last left
                ' point. For example, last left Z=10 and Wtop=12 add the point (wall X, 12), which
                ' forms a vertical step.
                If Wtop > Zg(j) Then
                    j += 1
                    ReDim Preserve Xg(j)
                    ReDim Preserve Zg(j)
                    Xg(j) = DS.Staging(0).MyWall.X
                    Zg(j) = Wtop
                End If
                ' A non-inclined wall adds a crest point above the start of the right surface only
                ' if it lies above that ground. An inclined wall with BetaWall=0 always adds that
                ' point at Wtop.
                If Not DS.Staging(0).MyWall.WallIsInclined Then
                    If Wtop > DS.Staging(0).S(MyN).SurfaceR(0).Y Then
                        j += 1
                        ReDim Preserve Xg(j)
                        ReDim Preserve Zg(j)
                        Xg(j) = DS.Staging(0).S(MyN).SurfaceR(0).X
                        Zg(j) = Wtop
                    End If
                ElseIf DS.Staging(0).MyWall.BetaWall = 0.0 Then
                    ' for vertical walls the ground is constant 
                    j += 1
                    ReDim Preserve Xg(j)
                    ReDim Preserve Zg(j)
                    Xg(j) = DS.Staging(0).S(MyN).SurfaceR(0).X
                    Zg(j) = Wtop
                Else
                    j += 1
                    ReDim Preserve Xg(j)
                    ReDim Preserve Zg(j)
                    ' The face of the inclined wall runs down to the right ground level, offset
                    ' horizontally by drop × tan(BetaWall). For example, a previous point (5, 12),
                    ' right Z0=8 and BetaWall=10° give X≈5+4×0.1763=5.705 and Z=8. The previous
                    ' point may be the last left point if no crest point was added.
                    Xg(j) = Xg(j - 1) + (Zg(j - 1) - DS.Staging(0).S(MyN).SurfaceR(0).Y) * Math.Tan(RAD(DS.Staging(0).MyWall.BetaWall))
                    Zg(j) = DS.Staging(0).S(MyN).SurfaceR(0).Y
                End If
            End If
            '  SLICES TO THE RIGHT OF CENTER
            kbefore = j + 1
            ' Growing by 1+IR makes room for exactly the IR+1 right points, so j ends on the last
            ' right point.
            j = j + (1 + IR)
            ReDim Preserve Xg(j)
            ReDim Preserve Zg(j)
            For i = 0 To IR
                k = kbefore + i
                Xg(k) = DS.Staging(0).S(MyN).SurfaceR(i).X
                Zg(k) = DS.Staging(0).S(MyN).SurfaceR(i).Y
            Next i
            ' include any walls of the first stage
            If DS.GetNumberOfWalls > 0 Then
                For i1 As Integer = 1 To DS.GetNumberOfWalls
                    k1 = DS.Staging(i1).S(MyN).SurfaceL.GetUpperBound(0)
                    ' include the toe of a wall
                    If DS.Staging(i1).MyWall.WallType <> 7 Then
                        Dim Wtop As Double
                        Wtop = DS.Staging(i1).MyWall.Top
                        If DS.WallElements.Count > 0 Then
                            Wtop = Math.Max(Wtop, DS.ReturnActiveWallTop(DS.Staging(i1).MyWall, MyN, i1, False))
                        End If
                        ' The first crest point is compared with the last left point of stage i1,
                        ' not with the last point already in Zg.
                        If Wtop > DS.Staging(i1).S(MyN).SurfaceL(k1).Y Then
                            j += 1
                            ReDim Preserve Xg(j)
                            ReDim Preserve Zg(j)
                            Xg(j) = DS.Staging(i1).MyWall.X
                            Zg(j) = Wtop
                        End If
                        ' A further wall gets no inclined-face handling: only the raised point
                        ' above the start of its right surface is added.
                        If Wtop > DS.Staging(i1).S(MyN).SurfaceR(0).Y Then
                            j += 1
                            ReDim Preserve Xg(j)
                            ReDim Preserve Zg(j)
                            Xg(j) = DS.Staging(i1).S(MyN).SurfaceR(0).X
                            Zg(j) = Wtop
                        End If
                    End If
                    k1 = DS.Staging(i1).S(MyN).SurfaceR.GetUpperBound(0)
                    ' Because j is always the upper bound here, Xg.GetUpperBound(0)+1 equals j+1,
                    ' so the new right points start right after the current end.
                    kbefore = Xg.GetUpperBound(0) + 1
                    j = kbefore + k1
                    ReDim Preserve Xg(j)
                    ReDim Preserve Zg(j)
                    For i = 0 To k1
                        k = kbefore + i
                        Xg(k) = DS.Staging(i1).S(MyN).SurfaceR(i).X
                        Zg(k) = DS.Staging(i1).S(MyN).SurfaceR(i).Y
                    Next i
                Next
            End If
            ' The far-right point lies 50 project widths right of Right and keeps the last height,
            ' so the surface continues flat beyond the limits.
            If OptionIncludeBeyondLimits Then
                j += 1
                ReDim Preserve Xg(j)
                ReDim Preserve Zg(j)
                Xg(j) = DS.ProjectInfo.Right + 50.0# * (DS.ProjectInfo.Right - DS.ProjectInfo.Left)
                Zg(j) = Zg(j - 1)
            End If
        End Sub
        ''' <summary>
        ''' This is a single-stage variant that takes the Stage, wall instance and project limits
        ''' directly. It uses MyW.Top as the crest height, has no inclined-wall branch and adds no
        ''' further wall stages. The result comes back through the ByRef Xg and Zg arrays.
        ''' </summary>
        Public Function SetGroundSurfaceArrayStage(ByRef MyN As Integer, ByRef ST As Stage, ByRef MyW As MOD_WallResults.WallInstance, ByRef Xg() As Double, ByRef Zg() As Double, ByRef OptionIncludeBeyondLimits As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim i As Integer, j As Integer
            Dim IL As Integer = ST.SurfaceL.GetUpperBound(0)
            Dim IR As Integer = ST.SurfaceR.GetUpperBound(0)
            Dim k As Integer
            Dim kbefore As Integer
            ' now define the arrays
            If OptionIncludeBeyondLimits Then kbefore = 1
            ' Sizing works as in SetGroundSurfaceArray: IL+1 left points plus one reserved slot
            ' when the extension is on.
            ReDim Xg(IL + kbefore)
            ReDim Zg(IL + kbefore)
            If OptionIncludeBeyondLimits Then
                Xg(0) = MyI.Left - 50.0# * (MyI.Right - MyI.Left)
                Zg(0) = ST.SurfaceL(0).Y
            End If
            For i = kbefore To IL + kbefore
                Xg(i) = ST.SurfaceL(i - kbefore).X
                Zg(i) = ST.SurfaceL(i - kbefore).Y
            Next
            j = IL + kbefore
            ' include the toe of a wall
            If MyW.WallType <> 7 Then
                ' The crest point is added only when the wall top is above the last left point,
                ' and the point above the right surface only when the top is above the first right
                ' point.
                If MyW.Top > Zg(j) Then
                    j = j + 1
                    ReDim Preserve Xg(j)
                    ReDim Preserve Zg(j)
                    Xg(j) = MyW.X
                    Zg(j) = MyW.Top
                End If
                If MyW.Top > ST.SurfaceR(0).Y Then
                    j = j + 1
                    ReDim Preserve Xg(j)
                    ReDim Preserve Zg(j)
                    Xg(j) = ST.SurfaceR(0).X
                    Zg(j) = MyW.Top
                End If
            End If
            '  SLICES TO THE RIGHT OF CENTER
            kbefore = j + 1
            j = j + (1 + IR)
            ReDim Preserve Xg(j)
            ReDim Preserve Zg(j)
            For i = 0 To IR
                k = kbefore + i
                Xg(k) = ST.SurfaceR(i).X
                Zg(k) = ST.SurfaceR(i).Y
            Next i
            ' The flat far-right extension copies the height of the last right point.
            If OptionIncludeBeyondLimits Then
                j = j + 1
                ReDim Preserve Xg(j)
                ReDim Preserve Zg(j)
                Xg(j) = MyI.Right + 50.0# * (MyI.Right - MyI.Left)
                Zg(j) = Zg(j - 1)
            End If
        End Function
        ''' <summary>Computes the vertical surcharge loads acting on the slices of the sliding surface.</summary>
        Public Sub Qy_Slice(MyN As Integer, y1 As Double, y2 As Double, ByRef S As MOD_SlopeStabl.SlidingSurface, ByRef SLR As SlopeSearch, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseSoilCode As Boolean, ByRef SLP As SlopePoint, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' Both factors come from the first soil-code entry. LF is the factor applied to
            ' building footings and base slabs, while the other load types get their own factor
            ' from the LoadFactorSlope_* functions.
            Dim LFback As Double = TempUserCode.S(0).F_LV
            Dim LF As Double = TempUserCode.S(0).F_LP
            Dim i As Integer, j As Integer
            '_____________________________________________________________________ 
            '                      LINE LOADS
            '_____________________________________________________________________
            Qy_LineLoads(MyN:=MyN, S:=S, DS:=DS, tempUserCode:=TempUserCode, SoilCase1:=SoilCase1, DRSide:=DR_Side, UseStandardFactorB:=UseStandardFactorB, StandardFactor:=StandardFactor, UseSoilCode:=UseSoilCode, SLP:=SLP, P3:=P3)
            '_____________________________________________________________________ 
            '                      STRIP LOADS
            '_____________________________________________________________________ 
            Qy_StripLoads(MyN, S:=S, DS:=DS, TempUserCode:=TempUserCode, SoilCase1:=SoilCase1, DRside:=DR_Side, UseStandardFactorB:=UseStandardFactorB, StandardFactor:=StandardFactor, UseSoilCode:=UseSoilCode, SLP:=SLP, P3:=P3)
            '_____________________________________________________________________ 
            '                    Add loads from trains
            '_____________________________________________________________________ 
            If DS.Trains.Count > 0 Then
                ' Train loads are gathered from two sources: embankment surcharges and
                ' straight-track surcharges. Either may be Nothing. They are merged into one list
                ' and applied through the list overload of Qy_StripLoads, so each train load is
                ' handled exactly like a strip surcharge.
                Dim trainLoads As List(Of MOD_StripSurcharges.Surcharge)
                trainLoads = MOD_TrainLoadCalculator.TrainLoadCalculator.ReturnSurchargeLoadsEmbankments(DS.Trains, MyN, DS, 0, 1.0)
                Dim trainLoadsStraight As List(Of MOD_StripSurcharges.Surcharge)
                trainLoadsStraight = MOD_TrainLoadCalculator.TrainLoadCalculator.returnSurchargeLoadsForTrainsOnly(DS.Trains, MyN, DS, 0, 1.0, P3)
                If Not trainLoadsStraight Is Nothing Then
                    If trainLoads Is Nothing Then
                        trainLoads = New List(Of MOD_StripSurcharges.Surcharge)
                    End If
                    trainLoads.AddRange(trainLoadsStraight)
                End If
                If Not trainLoads Is Nothing Then
                    If trainLoads.Count > 0 Then
                        ' The strip-load pass runs only when the merged list has at least one
                        ' entry.
                        Qy_StripLoads(MyN, S:=S, DS:=DS, TempUserCode:=TempUserCode, SoilCase1:=SoilCase1, DRside:=DR_Side, UseStandardFactorB:=UseStandardFactorB, StandardFactor:=StandardFactor, UseSoilCode:=UseSoilCode, SLP:=SLP, P3:=P3, L:=trainLoads)
                    End If
                End If
            End If

            '______________________________________________________________________________________________________________
            '                      FOOTINGS (Only for array execution SL3-D)
            '______________________________________________________________________________________________________________
            If SLR.L3D_Type > 0 Then
                ' Footings, buildings, point loads, vehicles and area surcharges are applied only
                ' when the search has L3D_Type greater than zero.
                Qy_footings(MyN, S, DS, P3.Footings, y1, y2, True, DR_Side, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, UseSoilCode, SLP, P3)
            End If
            If SLR.L3D_Type > 0 Then
                '______________________________________________________________________________________________________________
                '                      Building Footings
                '______________________________________________________________________________________________________________
                If Not P3.Buildings Is Nothing Then
                    ' An exception in any building ends the loop for the remaining buildings, and
                    ' the exception is discarded without a message.
                    Try
                        For i = 0 To P3.Buildings.Count - 1
                            ' The stage index is clamped to the last IsActive entry, so a building
                            ' with fewer stage flags uses its last flag for later stages. For
                            ' example, MyN=5 with an upper bound of 2 gives j=2, and j is also the
                            ' stage passed on.
                            j = Math.Min(MyN, P3.Buildings(i).IsActive.GetUpperBound(0))
                            If P3.Buildings(i).IsActive(j) Then
                                ' A building loads the slices either through its individual
                                ' footings or through its base area treated as a uniform area
                                ' surcharge, never both.
                                If Not P3.Buildings(i).UseBaseSlab Then
                                    Qy_Buildingfootings(j, S, DS, P3.Buildings(i).Foot, y1, y2, True, LF, P3)
                                Else
                                    'Effect of base slab loading of base slab
                                    Qy_UniformAreaSurcharge(j, P3.Buildings(i).BaseArea, S, LF, y1, y2)
                                End If
                            End If
                        Next
                    Catch ex As Exception
                    End Try
                End If
                '______________________________________________________________________________________________________________
                '                      Point Loads
                '______________________________________________________________________________________________________________
                Dim Comments As String, LF2 As Double
                If Not P3.PointLoads Is Nothing Then
                    Try
                        ' Each point load gets its own load factor, evaluated at SLP.X, before its
                        ' load is spread onto the slices. Comments is cleared before each call and
                        ' is not used afterwards.
                        For i = 0 To P3.PointLoads.GetUpperBound(0)
                            Comments = ""
                            LF2 = LoadFactorSlope_PointLoad(MyN, P3.PointLoads(i), i, DS, UseSoilCode, TempUserCode, SoilCase1, Comments, DR_Side, UseStandardFactorB, StandardFactor, SLP.X)
                            Qy_PointLoad(MyN, P3.PointLoads(i), S, DS, LF2, y1, y2, P3)
                        Next
                    Catch ex As Exception
                    End Try
                End If
                '______________________________________________________________________________________________________________
                '                                           Vehicles
                '______________________________________________________________________________________________________________
                If Not P3.Vehicles Is Nothing Then
                    Try
                        ' Vehicles follow the same pattern: a factor per vehicle, then the slice
                        ' loading. An exception stops the remaining vehicles.
                        For i = 0 To P3.Vehicles.GetUpperBound(0)
                            Comments = ""
                            LF2 = LoadFactorSlope_Vehicle(MyN, P3.Vehicles(i), i, DS, UseSoilCode, TempUserCode, SoilCase1, Comments, DR_Side, UseStandardFactorB, StandardFactor, SLP.X)
                            Qy_Vehicle(MyN, P3.Vehicles(i), S, DS, LF2, y1, y2, P3)
                        Next
                    Catch ex As Exception
                    End Try
                End If
                '______________________________________________________________________________________________________________
                '                                  Uniform Area Surcharges
                '______________________________________________________________________________________________________________
                If Not P3.UniformAreaSurcharges Is Nothing Then
                    Try
                        ' Each area surcharge is factored individually and applied for stage MyN
                        ' between y1 and y2.
                        For i = 0 To P3.UniformAreaSurcharges.Count - 1
                            Comments = ""
                            LF2 = LoadFactorSlope_UniformAreaSurcharge(MyN, P3.UniformAreaSurcharges(i), i, DS, UseSoilCode, TempUserCode, SoilCase1, Comments, DR_Side, UseStandardFactorB, StandardFactor, SLP.X)
                            Qy_UniformAreaSurcharge(MyN, P3.UniformAreaSurcharges(i), S, LF2, y1, y2)
                        Next
                    Catch ex As Exception
                    End Try
                End If
            End If
        End Sub
        Public Sub Qy_LineLoads(ByRef MyN As Integer, ByRef S As SlidingSurface, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef DRSide As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseSoilCode As Boolean, ByRef SLP As SlopePoint, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' Only line loads active in stage MyN are applied. The initial F_LV value is replaced
            ' by LoadFactorSlope_LineLoad for every active load.
            If DS.LineLoads.Count = 0 Then Exit Sub
            Try
                Dim i As Integer = DS.LineLoads.Count - 1
                Dim j As Integer
                Dim LF As Double = tempUserCode.S(0).F_LV
                Dim Comment As String
                For j = 0 To i
                    If DS.LineLoads(j).IsActive(MyN) Then
                        Comment = ""
                        LF = LoadFactorSlope_LineLoad(MyN, DS.LineLoads(j), j, DS, UseSoilCode, tempUserCode, SoilCase1, Comment, DRSide, UseStandardFactorB, StandardFactor, SLP.X, SLP.Y)
                        Qy_LineLoad(MyN, DS.LineLoads(j), DS, S:=S, LF:=LF, P3:=P3)
                    End If
                Next
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' This overload works the same way but takes the line loads from the given list instead of
        ''' DS.LineLoads.
        ''' </summary>
        Public Sub Qy_LineLoads(ByRef MyN As Integer, ByRef S As SlidingSurface, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef DRSide As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseSoilCode As Boolean, ByRef SLP As SlopePoint, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef L As List(Of LineLoad))
            If L.Count = 0 Then Exit Sub
            Try
                Dim i As Integer = L.Count - 1
                Dim j As Integer
                Dim LF As Double = tempUserCode.S(0).F_LV
                Dim Comment As String
                For j = 0 To i
                    If L(j).IsActive(MyN) Then
                        Comment = ""
                        LF = LoadFactorSlope_LineLoad(MyN, L(j), j, DS, UseSoilCode, tempUserCode, SoilCase1, Comment, DRSide, UseStandardFactorB, StandardFactor, SLP.X, SLP.Y)
                        Qy_LineLoad(MyN, L(j), DS, S:=S, LF:=LF, P3:=P3)
                    End If
                Next
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' The load goes to the first slice whose half-open range Xs1 ≤ X &lt; Xs2 contains L.X,
        ''' and the routine then stops. A load at exactly the right edge of the last slice matches
        ''' no slice. Surface loads are added at once. A buried load is added only if its depth lies
        ''' between the ground surface and the slip surface at L.X.
        ''' </summary>
        Public Sub Qy_LineLoad(ByRef MyN As Integer, ByRef L As LineLoad, ByRef DS As DesignSection, ByRef S As SlidingSurface, ByRef LF As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim j As Integer
            Dim IE As Integer = S.Slices.GetUpperBound(0)
            Dim z_LT As Double
            Dim y1 As Double
            If L.IsSurface Then
                For j = 0 To IE
                    If L.X >= S.Slices(j).Xs1 And L.X < S.Slices(j).Xs2 Then
                        S.Slices(j).QsurY += L.Pz(MyN) * LF
                        Exit Sub
                    End If
                Next j
            End If
            If Not L.IsSurface Then
                For j = 0 To IE
                    If L.X >= S.Slices(j).Xs1 And L.X < S.Slices(j).Xs2 Then
                        y1 = Y_SurfaceGeneral(MyN, L.X, DS, P3)
                        ' The slip-surface height at L.X is found by linear interpolation across
                        ' the slice. For example, Xs1=2, Zs1=5, Zs2=3, DX=2 and L.X=3 give z_LT=4.
                        ' A load at Z=6 under ground at y1=7 is then counted.
                        z_LT = (S.Slices(j).Zs2 - S.Slices(j).Zs1) / S.Slices(j).DX * (L.X - S.Slices(j).Xs1) + S.Slices(j).Zs1
                        If y1 >= L.Z(MyN) And L.Z(MyN) >= z_LT Then
                            S.Slices(j).QsurY += L.Pz(MyN) * LF
                            Exit Sub
                        End If
                    End If
                Next j
            End If
        End Sub
        ''' <summary>
        ''' For each surcharge active in stage MyN, the load factor is computed once. Every slice
        ''' then receives its share from Qy_StripLoad, using the slice base corners and the ZT1/ZT2
        ''' values. An exception stops the remaining surcharges.
        ''' </summary>
        Public Sub Qy_StripLoads(ByRef MyN As Integer, ByRef S As MOD_SlopeStabl.SlidingSurface, ByRef DS As MOD_DesignSection.DesignSection, ByRef TempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer, ByRef DRside As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseSoilCode As Boolean, ByRef SLP As SlopePoint, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If DS.Surcharges.Count = 0 Then Exit Sub
            Dim i As Integer, j As Integer, IC As Integer
            Dim QY As Double, Y1 As Double, Y2 As Double, LF As Double
            Try
                Dim IB As Integer = DS.Surcharges.Count - 1
                Dim Comment As String = ""
                LF = TempUserCode.S(0).F_LV
                IC = S.Slices.GetUpperBound(0)
                For j = 0 To IB
                    If DS.Surcharges(j).IsActive(MyN) Then
                        LF = LoadFactorSlope_StripSurcharge(MyN, DS.Surcharges(j), j, UseSoilCode, DS, TempUserCode, SoilCase1, Comment, DRside, UseStandardFactorB, StandardFactor, SLP.X, SLP.Y)
                        For i = 0 To IC
                            QY = Qy_StripLoad(MyN, DS.Surcharges(j), S.Slices(i).Xs1, S.Slices(i).Zs1, S.Slices(i).Xs2, S.Slices(i).Zs2, S.Slices(i).ZT1, S.Slices(i).ZT2, DS, Y1, Y2, LF, P3)
                            S.Slices(i).QsurY += QY
                        Next i
                    End If
                Next j
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' This list overload is the one Qy_Slice uses for train loads. Each entry gets its own
        ''' load factor and is added to every slice, just as with DS.Surcharges.
        ''' </summary>
        Public Sub Qy_StripLoads(ByRef MyN As Integer, ByRef S As MOD_SlopeStabl.SlidingSurface, ByRef DS As MOD_DesignSection.DesignSection, ByRef TempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer, ByRef DRside As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseSoilCode As Boolean, ByRef SLP As SlopePoint, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef L As List(Of Surcharge))
            If L.Count = 0 Then Exit Sub
            Dim i As Integer, j As Integer, IC As Integer
            Dim QY As Double, Y1 As Double, Y2 As Double, LF As Double
            Dim Comments As String
            Try
                Dim IB As Integer = L.Count - 1
                LF = TempUserCode.S(0).F_LV
                IC = S.Slices.GetUpperBound(0)
                For j = 0 To IB
                    If L(j).IsActive(MyN) Then
                        LF = LoadFactorSlope_StripSurcharge(MyN, L(j), j, UseSoilCode, DS, TempUserCode, SoilCase1, Comments, DRside, UseStandardFactorB, StandardFactor, SLP.X, SLP.Y)
                        For i = 0 To IC
                            QY = Qy_StripLoad(MyN, L(j), S.Slices(i).Xs1, S.Slices(i).Zs1, S.Slices(i).Xs2, S.Slices(i).Zs2, S.Slices(i).ZT1, S.Slices(i).ZT2, DS, Y1, Y2, LF, P3)
                            S.Slices(i).QsurY += QY
                        Next i
                    End If
                Next j
            Catch ex As Exception
            End Try
        End Sub
    End Class


End Module
