' Keeps pixel hit paths for a section view in step with the drawing and uses them for mouse
' selection. UpdateDetectionPaths rebuilds each item's DetectPath from the current origin, scales
' and stage. The Detect functions then test a pixel against those paths and set or clear each
' item's IsSelected flag, and DrawSelectedPaths paints the outlines whose flag is set. The
' IsSelected flags on the DetectPath objects are the state shared by these three steps. Paths must
' therefore be rebuilt before hit-testing, and a redraw follows when a test reports
' ChangeHasOccured. Errors are swallowed group by group, so one bad item or missing collection
' leaves the other groups working.
Imports System.Drawing.Drawing2D
Partial Module MOD_NewDrawingFunctions

    ''' <summary>
    ''' Redraws the outline of every selected item for stage iST in MyColor. Each group has its own
    ''' Try, so a missing or empty collection skips only that group. Always returns Nothing.
    ''' </summary>
    Public Function DrawSelectedPaths(ByRef g As Graphics, ByRef DS As DesignSection, ByRef nDES As Integer, ByRef iST As Integer, ByRef MyColor As Color)
        Dim i As Integer
        ' One pen, 2 pixels wide, serves every group drawn with g.DrawPath. Groups drawn through
        ' DetectPath.Draw receive MyColor instead and do not use this pen.
        Dim PEN1 As Pen = New Pen(MyColor)
        PEN1.Width = 2

        Try
            ' SurfaceL is an array, so its last index comes from GetUpperBound. An empty array
            ' gives -1 and no pass, and a Nothing array or path lands in the Catch.
            For i = 0 To DS.Stages(iST).SurfaceL.GetUpperBound(0)
                If DS.Stages(iST).SurfaceL(i).DetectPath.IsSelected Then
                    g.DrawPath(PEN1, DS.Stages(iST).SurfaceL(i).DetectPath.GRP)
                End If
            Next
        Catch ex As Exception

        End Try

        Try
            ' Layer lines are drawn only in custom line mode, the same condition under which
            ' UpdateDetectionPaths builds their paths.
            If DS.UseCustomLineMode Then
                For i = 0 To DS.LayerLines.Count - 1
                    If DS.LayerLines(i).DetectPath.IsSelected Then
                        DS.LayerLines(i).DetectPath.Draw(g, MyColor)
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

        Try
            ' Pore pressure lines are tested for Nothing explicitly. The other groups rely on
            ' their Catch when a collection is missing.
            If DS.PorePressureLines IsNot Nothing Then
                For i = 0 To DS.PorePressureLines.Count - 1
                    If DS.PorePressureLines(i).DetectPath.IsSelected Then
                        DS.PorePressureLines(i).DetectPath.Draw(g, MyColor)
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

        Try
            ' The slope surfaces belong to stage iST, so a selection made on another stage is not
            ' drawn here.
            For i = 0 To DS.Stages(iST).CustomSlopeSurface.Count - 1
                If DS.Stages(iST).CustomSlopeSurface(i).DetectPath.IsSelected Then
                    DS.Stages(iST).CustomSlopeSurface(i).DetectPath.Draw(g, MyColor)
                End If
            Next
        Catch ex As Exception

        End Try
        ' Piles and pile loads are drawn only in pile mode; footings and their piles only in
        ' footing mode.
        If DS.DaldaDexanalysisMode = DaldaDexmode.Piles Then
            Try
                ' Pile outlines and load-group outlines are separate loops with separate flags, so
                ' a load group can be drawn without its pile and the reverse.
                For i = 0 To DS.PileSupports.Count - 1
                    If DS.PileSupports(i).MyPile.DetectPath.IsSelected Then
                        g.DrawPath(PEN1, DS.PileSupports(i).MyPile.DetectPath.GRP)
                    End If
                Next
            Catch ex As Exception

            End Try
            Try
                For i = 0 To DS.PileSupports.Count - 1
                    If DS.PileSupports(i).MyLoads.DetectPath.IsSelected Then
                        g.DrawPath(PEN1, DS.PileSupports(i).MyLoads.DetectPath.GRP)
                    End If
                Next
            Catch ex As Exception

            End Try
            Try
                ' Only the first pile support's myLoadsTrap combinations are drawn. With no pile
                ' supports, the index 0 throws and this group alone is skipped.
                For i = 0 To DS.PileSupports(0).myLoadsTrap.Combinations.Count - 1
                    If DS.PileSupports(0).myLoadsTrap.Combinations(i).DetectPath.IsSelected Then
                        g.DrawPath(PEN1, DS.PileSupports(0).myLoadsTrap.Combinations(i).DetectPath.GRP)
                    End If
                Next
            Catch ex As Exception

            End Try
        End If
        If DS.DaldaDexanalysisMode = DaldaDexmode.Footings Then
            Try
                ' One Try wraps the whole footing loop, so an error at one footing or pile also
                ' skips every later footing.
                For Each FT As Footing In DS.Footings
                    If FT.DetectPath.IsSelected Then
                        g.DrawPath(PEN1, FT.DetectPath.GRP)
                    End If
                    For Each FP In FT.Piles
                        If FP.MyPile.MyPile.DetectPath.IsSelected Then
                            g.DrawPath(PEN1, FP.MyPile.MyPile.DetectPath.GRP)
                        End If
                    Next
                Next
            Catch ex As Exception
            End Try
        End If

        Try
            ' Surcharges and line loads are drawn in every analysis mode, outside the mode checks
            ' above.
            For i = 0 To DS.Surcharges.Count - 1
                If DS.Surcharges(i).DetectPath.IsSelected Then
                    g.DrawPath(PEN1, DS.Surcharges(i).DetectPath.GRP)
                End If
            Next
        Catch ex As Exception

        End Try

        Try
            For i = 0 To DS.LineLoads.Count - 1
                If DS.LineLoads(i).DetectPath.IsSelected Then
                    g.DrawPath(PEN1, DS.LineLoads(i).DetectPath.GRP)
                End If
            Next
        Catch ex As Exception

        End Try
        Try
            ' The boring is reached through Project3D at DS.BoringIndex. An out-of-range index or
            ' a missing path is absorbed by the Catch.
            If Project3D.Borings(DS.BoringIndex).DetectPath.IsSelected Then
                g.DrawPath(PEN1, Project3D.Borings(DS.BoringIndex).DetectPath.GRP)
            End If
        Catch ex As Exception

        End Try
        ' Default water has a left and a right path; a custom surface uses its own path instead.
        Try
            ' The branch follows stage iST's water setting, while the default left and right paths
            ' come from DS.Water(). Selection, building and drawing must all agree on this branch
            ' for the same stage.
            If DS.Stages(iST).Water.UseCustomSurface = False Then
                If DS.Water().DetectPathL.IsSelected Then
                    DS.Water().DetectPathL.Draw(g, MyColor)
                End If
                If DS.Water().DetectPathR.IsSelected Then
                    DS.Water().DetectPathR.Draw(g, MyColor)
                End If
            Else
                If DS.Stages(iST).Water.CustomSurface.DetectPath.IsSelected Then
                    DS.Stages(iST).Water.CustomSurface.DetectPath.Draw(g, MyColor)
                End If
            End If
        Catch ex As Exception
        End Try
        PEN1.Dispose()
        Return Nothing
    End Function
    ''' <summary>
    ''' Rebuilds every hit path for stage MyN in the current pixel mapping. Call it after any change
    ''' of scale, origin, stage or data, before hit-testing.
    ''' </summary>
    Public Sub UpdateDetectionPaths(ByRef DS As DesignSection, ByRef nDES As Integer, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyN As Integer,
                                             ByRef g As Graphics, ByRef SCLload As Double, ByRef limYmin As Double, ByRef limYmax As Double, ByRef MyFont As Font, ByRef MyFontC As Font, ByRef SCLlineLoad As Double, ByRef MyViewInfo As ProjectInformation, ByRef P3 As Project3D_Deep)

        Dim i As Integer
        Dim XP As Double, YP As Double

        Try
            For i = 0 To DS.Stages(MyN).SurfaceL.GetUpperBound(0)
                ' XP and YP are the point's own coordinates. They are passed together with MyG and
                ' the Xo, Yo origin, so a change to any of these needs this rebuild.
                XP = DS.Stages(MyN).SurfaceL(i).X : YP = DS.Stages(MyN).SurfaceL(i).Y

                ' Pattern used in this Sub: build the path, and on any error replace it with a
                ' fresh instance and build once more. This repairs a path that is Nothing or has
                ' no GRP. A second failure reaches the outer Try and ends that whole loop.
                Try
                    DS.Stages(MyN).SurfaceL(i).DetectPath.GenerateFromPoint(g, DS.SurfaceSettings(0), MyG,
                        XP, YP, Xo, Yo, DS.Stages(MyN).SurfaceL(i).DetectPath)
                Catch ex As Exception
                    ' Each new path in this Sub carries nDES. Layer and pore pressure lines pass
                    ' their index i as the third value, and the custom water surface passes MyN as
                    ' the fourth.
                    DS.Stages(MyN).SurfaceL(i).DetectPath = New DetectionPath(nDES, 0, 0, 0)
                    DS.Stages(MyN).SurfaceL(i).DetectPath.GenerateFromPoint(g, DS.SurfaceSettings(0), MyG,
                       XP, YP, Xo, Yo, DS.Stages(MyN).SurfaceL(i).DetectPath)
                End Try
            Next
        Catch ex As Exception

        End Try

        Try

            ' GenerateFromSupport picks the outline by pile type.
            For i = 0 To DS.PileSupports.Count - 1
                Try
                    ' Pile outlines are built with SCLload and the whole DS, so a change of the
                    ' load scale also needs a rebuild.
                    DS.PileSupports(i).MyPile.DetectPath.GenerateFromSupport(DS.PileSupports(i).MyPile, MyN, MyG, MyViewInfo, DS.PileSupports(i).MyPile.DetectPath, Xo, Yo, SCLload, DS)
                Catch ex As Exception
                    DS.PileSupports(i).MyPile.DetectPath = New DetectionPath(nDES, 0, 0, 0)
                    DS.PileSupports(i).MyPile.DetectPath.GenerateFromSupport(DS.PileSupports(i).MyPile, MyN, MyG, MyViewInfo, DS.PileSupports(i).MyPile.DetectPath, Xo, Yo, SCLload, DS)
                End Try
            Next

        Catch ex As Exception
        End Try

        ' Footings create their path on first use and build it themselves; an error skips only
        ' that footing.
        For Each FD As Footing In DS.Footings
            Try
                If FD.DetectPath Is Nothing Then FD.DetectPath = New DetectionPath(nDES, 0, 0, 0)
                ' An existing footing path object is kept and rebuilt in place rather than
                ' replaced. The footing also receives DS.ViewY, so its side view depends on that
                ' value.
                FD.GenerateDetectionPathSideView(nDES, DS.ViewY, MyG, MyN, Xo, Yo, MyViewInfo, DS, SCLload)
            Catch ex As Exception
            End Try
        Next
        Try
            If DS.UseCustomLineMode Then
                For i = 0 To DS.LayerLines.Count - 1
                    If DS.LayerLines(i).DetectPath Is Nothing Then
                        DS.LayerLines(i).DetectPath = New DetectionPath(nDES, 0, i, 0)
                    End If
                    ' This build uses LayerLineSettings(0). The later GenerateFromSurfaceLine pass
                    ' over the same paths runs after it, so reordering the two blocks changes
                    ' which build runs last.
                    DS.LayerLines(i).GenerateDetectionPaths(Xo, Yo, MyG, DS.LayerLines(i).DetectPath, DS.LayerLineSettings(0), nDES, g)
                Next
            End If

        Catch ex As Exception

        End Try

        Try
            If DS.PorePressureLines IsNot Nothing Then
                For i = 0 To DS.PorePressureLines.Count - 1
                    If DS.PorePressureLines(i).DetectPath Is Nothing Then
                        DS.PorePressureLines(i).DetectPath = New DetectionPath(nDES, 0, i, 0)
                    End If
                    ' Pore pressure lines also use LayerLineSettings(0), but unlike layer lines
                    ' they are built whatever UseCustomLineMode is.
                    DS.PorePressureLines(i).GenerateDetectionPaths(Xo, Yo, MyG, DS.PorePressureLines(i).DetectPath, DS.LayerLineSettings(0), nDES, g)
                Next
            End If

        Catch ex As Exception

        End Try

        Try

            For i = 0 To DS.Surcharges.Count - 1
                Try
                    ' Every surcharge is built with Staging(0) as the stage holder, and MyN picks
                    ' the stage within it.
                    DS.Surcharges(i).DetectPath.GenerateFromSurcharge(DS.Surcharges(i), DS.Staging(0), MyN, MyG,
MyViewInfo, SCLload, Xo, Yo, DS.Surcharges(i).DetectPath)
                Catch ex As Exception
                    DS.Surcharges(i).DetectPath = New DetectionPath(nDES, 0, 0, 0)
                    DS.Surcharges(i).DetectPath.GenerateFromSurcharge(DS.Surcharges(i), DS.Staging(0), MyN, MyG,
MyViewInfo, SCLload, Xo, Yo, DS.Surcharges(i).DetectPath)
                End Try
            Next
        Catch ex As Exception

        End Try

        Try

            For i = 0 To DS.LineLoads.Count - 1
                Try
                    ' Line loads are scaled with SCLlineLoad, not SCLload.
                    DS.LineLoads(i).DetectPath.GenerateFromLineLoad(g, DS.LineLoads(i), MyN, MyG, MyViewInfo, SCLlineLoad, Xo, Yo, DS.LineLoads(i).DetectPath)
                Catch ex As Exception
                    DS.LineLoads(i).DetectPath = New DetectionPath(nDES, 0, 0, 0)
                    DS.LineLoads(i).DetectPath.GenerateFromLineLoad(g, DS.LineLoads(i), MyN, MyG, MyViewInfo, SCLlineLoad, Xo, Yo, DS.LineLoads(i).DetectPath)
                End Try
            Next
        Catch ex As Exception

        End Try
        Try
            ' Load groups are scaled with SCLlineLoad, like line loads, not with the SCLload used
            ' for pile outlines.
            For i = 0 To DS.PileSupports.Count - 1
                Try
                    ' Every load group is turned with the angle of the first pile,
                    ' PileSupports(0).MyPile.
                    DS.PileSupports(i).MyLoads.DetectPath.GenerateFromLoadGroup(g, DS.PileSupports(i).MyLoads, MyN, MyG, MyViewInfo,
                                    SCLlineLoad, Xo, Yo, DS.PileSupports(i).MyLoads.DetectPath, DS.PileSupports(0).MyPile)
                Catch ex As Exception
                    DS.PileSupports(i).MyLoads.DetectPath = New DetectionPath(nDES, 0, 0, 0)
                    DS.PileSupports(i).MyLoads.DetectPath.GenerateFromLoadGroup(g, DS.PileSupports(i).MyLoads, MyN, MyG, MyViewInfo,
                                    SCLlineLoad, Xo, Yo, DS.PileSupports(i).MyLoads.DetectPath, DS.PileSupports(0).MyPile)
                End Try
            Next

        Catch ex As Exception
        End Try

        ' Needs at least one pile support. With none the combinations are skipped, and the water,
        ' layer lines, slope surfaces and boring are still rebuilt.
        Try
        For i = 0 To DS.PileSupports(0).myLoadsTrap.Combinations.Count - 1
            ' The extra Try means that a failed retry skips only this combination, and the loop
            ' goes on to the next one.
            Try
                Try
                    ' The index i is passed so that each combination builds its own path within
                    ' the first pile support's shared myLoadsTrap.
                    DS.PileSupports(0).myLoadsTrap.Combinations(i).DetectPath.GenerateFromLoadGroupTrap(g, i, DS.PileSupports(0).myLoadsTrap, MyN, MyG, MyViewInfo,
                                SCLlineLoad, Xo, Yo, DS.PileSupports(0).myLoadsTrap.Combinations(i).DetectPath, DS.PileSupports(0).MyPile)
                Catch ex As Exception
                    DS.PileSupports(0).myLoadsTrap.Combinations(i).DetectPath = New DetectionPath(nDES, 0, 0, 0)
                    DS.PileSupports(0).myLoadsTrap.Combinations(i).DetectPath.GenerateFromLoadGroupTrap(g, i, DS.PileSupports(0).myLoadsTrap, MyN, MyG, MyViewInfo,
                                    SCLlineLoad, Xo, Yo, DS.PileSupports(0).myLoadsTrap.Combinations(i).DetectPath, DS.PileSupports(0).MyPile)
                End Try
            Catch ex As Exception
            End Try
        Next
        Catch ex As Exception
        End Try
        Try
            ' Uses the DS.Water() paths for a level and the stage's own path for a custom surface,
            ' matching DrawSelectedPaths.
            If DS.Stages(MyN).Water.UseCustomSurface = False Then
                Try
                    If DS.Water().DetectPathL Is Nothing Then DS.Staging(0).Water.DetectPathL = New DetectionPath(nDES, 0, 0, 0)

                    ' Custom X limits are off here, so the band spans the graph width.
                    DS.Water().DetectPathL.GenerateFromGroundWaterTable(g, DS.Stages(MyN).Water, DS.Stages(MyN), MyN, MyG, MyViewInfo, False,
                                                                 DS.Stages(0).SurfaceL(0).X, DS.Stages(0).SurfaceL(0).X, Xo, Yo, DS.Water().DetectPathL, DS)
                Catch ex As Exception
                    DS.Staging(0).Water.DetectPathL = New DetectionPath(nDES, 0, 0, 0)
                    DS.Water().DetectPathL.GenerateFromGroundWaterTable(g, DS.Stages(MyN).Water, DS.Stages(MyN), MyN, MyG, MyViewInfo, False,
                                                                 DS.Stages(0).SurfaceL(0).X, DS.Stages(0).SurfaceL(0).X, Xo, Yo, DS.Water().DetectPathL, DS)
                End Try

            Else
                ' The custom surface path gets MyN as its fourth constructor value. There is no
                ' retry here, so a failed build goes straight to the outer Catch.
                If DS.Stages(MyN).Water.CustomSurface.DetectPath Is Nothing Then DS.Stages(MyN).Water.CustomSurface.DetectPath = New DetectionPath(nDES, 0, 0, MyN)
                DS.Stages(MyN).Water.CustomSurface.DetectPath.GenerateFromGroundWaterSurface(g, DS.Stages(MyN).Water, MyN, MyG, MyViewInfo,
                                                                                  Xo, Yo, DS.Stages(MyN).Water.CustomSurface.DetectPath, nDES)
            End If
        Catch ex As Exception
        End Try
        If DS.UseCustomLineMode Then
            Try
                ' Layer lines are built a second time here, through GenerateFromSurfaceLine with
                ' SurfaceSettings(0).
                For i = 0 To DS.LayerLines.Count - 1
                    If DS.LayerLines(i).DetectPath Is Nothing Then DS.LayerLines(i).DetectPath = New DetectionPath(nDES, 0, 0, 0)
                    DS.LayerLines(i).DetectPath.GenerateFromSurfaceLine(g, DS.LayerLines(i), MyN, MyG, MyViewInfo, Xo, Yo, DS.LayerLines(i).DetectPath, nDES, DS.SurfaceSettings(0))

                Next
            Catch ex As Exception

            End Try
        End If
        Try
            ' Slope surfaces are built like layer lines, with SurfaceSettings(0). There is no
            ' inner Try, so a failure at one surface ends the loop and later surfaces keep their
            ' old paths.
            For i = 0 To DS.Stages(MyN).CustomSlopeSurface.Count - 1
                If DS.Stages(MyN).CustomSlopeSurface(i).DetectPath Is Nothing Then DS.Stages(MyN).CustomSlopeSurface(i).DetectPath = New DetectionPath(nDES, 0, 0, 0)
                DS.Stages(MyN).CustomSlopeSurface(i).DetectPath.GenerateFromSurfaceLine(g, DS.Stages(MyN).CustomSlopeSurface(i), MyN, MyG, MyViewInfo, Xo, Yo, DS.Stages(MyN).CustomSlopeSurface(i).DetectPath, nDES, DS.SurfaceSettings(0))

            Next
        Catch ex As Exception

        End Try

        Dim Show As Boolean = False
        ' A copy, so the ByRef origin handed to GenerateFromBoringSection cannot change the
        ' caller's Xo. Show stays False, so the side box is never moved.
        Dim tempXo As Integer = Xo
        Try
            ' With the boring shown on the side in custom line mode, no path is built. The side
            ' layout is therefore reached only when UseCustomLineMode is False.
            If ShowBoringOnSide And DS.UseCustomLineMode = True Then
            Else
                P3.Borings(DS.BoringIndex).DetectPath.GenerateFromBoringSection(g, P3.Borings(DS.BoringIndex), MyG, MyN, DS, tempXo, Yo, P3.Borings(DS.BoringIndex).DetectPath, MyFont, MyFontC, ShowBoringOnSide, Show, P3.Soils)
            End If
        Catch ex As Exception
            ' Replaces the path and builds once more. Unlike the other retries in this Sub, this
            ' one has no enclosing Try, so a second failure propagates to the caller.
            If ShowBoringOnSide And DS.UseCustomLineMode = True Then
            Else
                P3.Borings(DS.BoringIndex).DetectPath = New DetectionPath(nDES, 0, 0, 0)
                P3.Borings(DS.BoringIndex).DetectPath.GenerateFromBoringSection(g, P3.Borings(DS.BoringIndex), MyG, MyN, DS, tempXo, Yo, P3.Borings(DS.BoringIndex).DetectPath, MyFont, MyFontC, ShowBoringOnSide, Show, P3.Soils)
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Hit-test pattern shared by the Detect functions. Remember each IsSelected, clear them all,
    ''' select the first hit in list order, then set ChangeHasOccured if any flag differs. Lower
    ''' indices win where outlines overlap. ChangeHasOccured is only ever set to True, so the caller
    ''' must clear it and can gather several tests into one flag. Returns the hit index, or -1 for
    ''' no hit.
    ''' </summary>
    Public Function DetectStagePointLpixel(ByVal MyST As Stage, ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Integer
        Dim iNo As Integer
        Dim j As Integer, MIndex As Integer = -1
        ' An empty SurfaceL gives iNo = -1, and Dim MyValue(-1) makes a zero-length array, so all
        ' three loops are skipped and -1 is returned.
        iNo = MyST.SurfaceL.GetUpperBound(0)

        Dim MyValue(iNo) As Boolean
        ' There is no outer Try here, so a SurfaceL entry whose DetectPath is Nothing throws to
        ' the caller.
        For j = 0 To iNo
            MyValue(j) = MyST.SurfaceL(j).DetectPath.IsSelected
            MyST.SurfaceL(j).DetectPath.IsSelected = False
        Next
        For j = 0 To iNo
            Try
                ' Each IsDetected call is wrapped on its own, so a path that throws counts as a
                ' miss and testing moves on to the next point.
                If MyST.SurfaceL(j).DetectPath.IsDetected(MyX, MyY) Then
                    MIndex = j : MyST.SurfaceL(j).DetectPath.IsSelected = True
                    Exit For
                End If
            Catch ex As Exception
            End Try

        Next
        ' Example: point 2 was selected and point 0 is now hit. At j = 0 the saved False differs
        ' from the new True, so the flag is set and the loop stops. Clicking point 2 again
        ' restores the same flags and reports no change.
        For j = 0 To iNo
            If MyValue(j) <> MyST.SurfaceL(j).DetectPath.IsSelected Then
                ChangeHasOccured = True : Exit For
            End If
        Next

        Return MIndex
    End Function

    ''' <summary>
    ''' Same pattern as DetectStagePointLpixel over each pile's MyPile.DetectPath. Here an outer Try
    ''' turns a Nothing list or path into a return of the current MIndex, and flags cleared before
    ''' the error stay cleared.
    ''' </summary>
    Public Function DetectHelicalSupportPixel(ByVal MySP As List(Of Pile), ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Integer
        Dim iNo As Integer
        Dim j As Integer, MIndex As Integer = -1
        Try
            ' An empty list gives iNo = -1, a zero-length MyValue and no loop passes, so the
            ' result is -1 with no change.
            iNo = MySP.Count - 1


            Dim MyValue(iNo) As Boolean
            For j = 0 To iNo
                MyValue(j) = MySP(j).MyPile.DetectPath.IsSelected
                MySP(j).MyPile.DetectPath.IsSelected = False
            Next
            For j = 0 To iNo
                Try
                    If MySP(j).MyPile.DetectPath.IsDetected(MyX, MyY) Then
                        MIndex = j : MySP(j).MyPile.DetectPath.IsSelected = True
                        Exit For
                    End If
                Catch ex As Exception
                End Try

            Next
            For j = 0 To iNo
                If MyValue(j) <> MySP(j).MyPile.DetectPath.IsSelected Then
                    ChangeHasOccured = True : Exit For
                End If
            Next

        Catch ex As Exception

        End Try
        Return MIndex
    End Function
    ''' <summary>
    ''' Same pattern over each footing's own DetectPath. This tests the footing outline alone; its
    ''' piles are tested through DetectFootingPilePixel.
    ''' </summary>
    Public Function DetectPileCapPixel(ByVal MySP As List(Of Footing), ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Integer
        Dim iNo As Integer
        Dim j As Integer, MIndex As Integer = -1
        Try
            iNo = MySP.Count - 1


            Dim MyValue(iNo) As Boolean
            For j = 0 To iNo
                MyValue(j) = MySP(j).DetectPath.IsSelected
                MySP(j).DetectPath.IsSelected = False
            Next
            For j = 0 To iNo
                Try
                    If MySP(j).DetectPath.IsDetected(MyX, MyY) Then
                        MIndex = j : MySP(j).DetectPath.IsSelected = True
                        Exit For
                    End If
                Catch ex As Exception
                End Try

            Next
            For j = 0 To iNo
                If MyValue(j) <> MySP(j).DetectPath.IsSelected Then
                    ChangeHasOccured = True : Exit For
                End If
            Next

        Catch ex As Exception

        End Try
        Return MIndex
    End Function

    ''' <summary>
    ''' The first footing with a hit pile wins. Returns its index and puts the pile index in iPile;
    ''' both are -1 when nothing is hit. Each footing tested can set ChangeHasOccured on its own.
    ''' </summary>
    Public Function DetectPileCapandFootingPilePixel(ByVal MySP As List(Of Footing), ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean, ByRef iPile As Integer) As Integer
        iPile = -1
        ' An empty list returns at once, before any flag is touched.
        If MySP.Count = 0 Then Return -1
        Dim j As Integer, MIndex As Integer = -1

        For j = 0 To MySP.Count - 1
            Dim temp As Integer = -1
            ' Once a footing has claimed the hit, later footings are not tested. Any pile still
            ' selected in them is cleared and reported as a change, so at most one footing pile
            ' stays selected across all footings.
            If MIndex >= 0 Then
                For Each FP As FootingPile In MySP(j).Piles
                    ' The Nothing check is needed because these paths are cleared directly here,
                    ' without the Try that DetectFootingPilePixel has.
                    If FP.MyPile.MyPile.DetectPath IsNot Nothing AndAlso FP.MyPile.MyPile.DetectPath.IsSelected Then
                        FP.MyPile.MyPile.DetectPath.IsSelected = False
                        ChangeHasOccured = True
                    End If
                Next
                Continue For
            End If
            ' Example: three footings, and the click lands on pile 3 of footing 1. Footing 0
            ' misses and its flags are cleared, footing 1 gives temp = 3, so iPile = 3 and MIndex
            ' = 1, and footing 2 is only cleared. The result is 1.
            temp = DetectFootingPilePixel(MySP(j).Piles, MyX, MyY, ChangeHasOccured)
            ' temp is -1 both on a miss and on an error inside DetectFootingPilePixel, so a
            ' footing whose piles throw is treated as a miss.
            If temp >= 0 Then
                iPile = temp
                MIndex = j
            End If
        Next

        Return MIndex
    End Function

    ''' <summary>
    ''' Same pattern over FootingPile entries, reaching each path through MyPile.MyPile.
    ''' </summary>
    Public Function DetectFootingPilePixel(ByVal MySP As List(Of FootingPile), ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Integer
        Dim iNo As Integer
        Dim j As Integer, MIndex As Integer = -1
        Try
            iNo = MySP.Count - 1


            Dim MyValue(iNo) As Boolean
            For j = 0 To iNo
                MyValue(j) = MySP(j).MyPile.MyPile.DetectPath.IsSelected
                MySP(j).MyPile.MyPile.DetectPath.IsSelected = False
            Next
            For j = 0 To iNo
                Try
                    If MySP(j).MyPile.MyPile.DetectPath.IsDetected(MyX, MyY) Then
                        MIndex = j : MySP(j).MyPile.MyPile.DetectPath.IsSelected = True
                        Exit For
                    End If
                Catch ex As Exception
                End Try

            Next
            For j = 0 To iNo
                If MyValue(j) <> MySP(j).MyPile.MyPile.DetectPath.IsSelected Then
                    ChangeHasOccured = True : Exit For
                End If
            Next

        Catch ex As Exception

        End Try
        Return MIndex
    End Function

    ''' <summary>
    ''' Same pattern over surcharge paths, which are built in UpdateDetectionPaths with Staging(0)
    ''' and stage MyN.
    ''' </summary>
    Public Function DetectSurchargePixel(ByRef MySP As List(Of Surcharge), ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Integer
        Dim iNo As Integer
        Dim j As Integer, MIndex As Integer = -1
        Try
            iNo = MySP.Count - 1

            Dim MyValue(iNo) As Boolean
            For j = 0 To iNo
                MyValue(j) = MySP(j).DetectPath.IsSelected
                MySP(j).DetectPath.IsSelected = False
            Next
            For j = 0 To iNo
                Try
                    If MySP(j).DetectPath.IsDetected(MyX, MyY) Then
                        MIndex = j : MySP(j).DetectPath.IsSelected = True
                        Exit For
                    End If
                Catch ex As Exception
                End Try

            Next
            For j = 0 To iNo
                If MyValue(j) <> MySP(j).DetectPath.IsSelected Then
                    ChangeHasOccured = True : Exit For
                End If
            Next

        Catch ex As Exception

        End Try
        Return MIndex
    End Function

    ''' <summary>
    ''' Same pattern over line-load paths, which are built with SCLlineLoad, so their hit areas
    ''' follow that scale.
    ''' </summary>
    Public Function DetectLineLoadPixel(ByRef MySP As List(Of LineLoad), ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Integer
        Dim iNo As Integer
        Dim j As Integer, MIndex As Integer = -1
        Try
            iNo = MySP.Count - 1

            Dim MyValue(iNo) As Boolean
            For j = 0 To iNo
                MyValue(j) = MySP(j).DetectPath.IsSelected
                MySP(j).DetectPath.IsSelected = False
            Next
            For j = 0 To iNo
                Try
                    If MySP(j).DetectPath.IsDetected(MyX, MyY) Then
                        MIndex = j : MySP(j).DetectPath.IsSelected = True
                        Exit For
                    End If
                Catch ex As Exception
                End Try

            Next
            For j = 0 To iNo
                If MyValue(j) <> MySP(j).DetectPath.IsSelected Then
                    ChangeHasOccured = True : Exit For
                End If
            Next

        Catch ex As Exception

        End Try
        Return MIndex
    End Function

    ''' <summary>
    ''' Same pattern over each pile's MyLoads.DetectPath, the load-group paths that
    ''' UpdateDetectionPaths builds with SCLlineLoad.
    ''' </summary>
    Public Function DetectLoadGroupPixel(ByRef MySP As List(Of Pile), ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Integer
        Dim iNo As Integer
        Dim j As Integer, MIndex As Integer = -1
        Try
            iNo = MySP.Count - 1

            Dim MyValue(iNo) As Boolean
            For j = 0 To iNo
                MyValue(j) = MySP(j).MyLoads.DetectPath.IsSelected
                MySP(j).MyLoads.DetectPath.IsSelected = False
            Next
            For j = 0 To iNo
                Try
                    If MySP(j).MyLoads.DetectPath.IsDetected(MyX, MyY) Then
                        MIndex = j : MySP(j).MyLoads.DetectPath.IsSelected = True
                        Exit For
                    End If
                Catch ex As Exception
                End Try

            Next
            For j = 0 To iNo
                If MyValue(j) <> MySP(j).MyLoads.DetectPath.IsSelected Then
                    ChangeHasOccured = True : Exit For
                End If
            Next

        Catch ex As Exception

        End Try
        Return MIndex
    End Function

    ''' <summary>
    ''' Tests a single path: returns 1 on a hit and -1 otherwise.
    ''' </summary>
    Public Function DetectLoadGroupTrapPixel(ByRef MySP As BasicLoadTrap, ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Integer
        Dim iNo As Integer
        Dim j As Integer, MIndex As Integer = -1
        Try
            iNo = 0

            Dim MyValue(iNo) As Boolean
            ' j is never assigned, so it stays 0 and MyValue(j) is the single slot of the array
            ' sized by iNo = 0.
            MyValue(j) = MySP.DetectPath.IsSelected
            MySP.DetectPath.IsSelected = False
            Try
                ' If IsDetected throws, the flag stays False. A path that was selected before is
                ' then deselected and ChangeHasOccured is set.
                If MySP.DetectPath.IsDetected(MyX, MyY) Then
                    MIndex = 1 : MySP.DetectPath.IsSelected = True
                End If
            Catch ex As Exception
            End Try

            If MyValue(0) <> MySP.DetectPath.IsSelected Then
                ChangeHasOccured = True
            End If

        Catch ex As Exception

        End Try
        Return MIndex
    End Function
    ''' <summary>
    ''' Returns MyIndex on a hit; the selection flag is set straight from the hit test.
    ''' </summary>
    Public Function DetectBoringPixel(ByRef MySP As Boring, ByRef MyIndex As Integer, ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Integer
        Dim MIndex As Integer = -1
        Try
            Dim MyValue As Boolean
            MyValue = MySP.DetectPath.IsSelected
            Try
                ' Unlike the list tests, the flag is not cleared before testing. If IsDetected
                ' throws, the old flag stays and no change is reported.
                If MySP.DetectPath.IsDetected(MyX, MyY) Then
                    MIndex = MyIndex : MySP.DetectPath.IsSelected = True
                Else
                    MySP.DetectPath.IsSelected = False
                End If
            Catch ex As Exception
            End Try


            If MyValue <> MySP.DetectPath.IsSelected Then
                ChangeHasOccured = True
            End If

        Catch ex As Exception

        End Try
        Return MIndex
    End Function
    ''' <summary>
    ''' Both the left and right water paths are tested, and both can end up selected; any hit
    ''' returns 0. On an error both default paths are replaced with fresh empty ones, which drops
    ''' their selection and shape until the next UpdateDetectionPaths.
    ''' </summary>
    Public Function DetectWaterPixel(ByRef DS As DesignSection, ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean, ByRef MyN As Integer) As Integer
        Dim nCustom As Integer
        Dim MIndex As Integer = -1
        Dim n As Integer
        ' n is 0 here, so MyValue has two slots, one for the left path and one for the right path.
        Dim MyValue(n + 1) As Boolean
        Try
            MyValue(0) = DS.Water().DetectPathL.IsSelected
            DS.Water().DetectPathL.IsSelected = False
            MyValue(1) = DS.Water().DetectPathR.IsSelected
            DS.Water().DetectPathR.IsSelected = False

            ' Both default flags are cleared before this branch. In custom-surface mode they stay
            ' cleared, and a change is reported if either had been selected.
            If DS.Stages(MyN).Water.UseCustomSurface = False Then
                Try
                    If DS.Water().DetectPathL.IsDetected(MyX, MyY) Then
                        MIndex = 0
                        DS.Water().DetectPathL.IsSelected = True
                    End If
                    If DS.Water().DetectPathR.IsDetected(MyX, MyY) Then
                        MIndex = 0
                        DS.Water().DetectPathR.IsSelected = True
                    End If
                Catch ex As Exception
                End Try
            Else
                Dim CustomValue As Boolean
                ' This Try hides a Nothing custom path only at this step. The IsDetected call
                ' below then throws into the outer Catch, which replaces both default paths.
                Try
                    CustomValue = DS.Stages(MyN).Water.CustomSurface.DetectPath.IsSelected
                    DS.Stages(MyN).Water.CustomSurface.DetectPath.IsSelected = False
                Catch ex As Exception
                End Try
                If DS.Stages(MyN).Water.CustomSurface.DetectPath.IsDetected(MyX, MyY) Then
                    MIndex = 0
                    DS.Stages(MyN).Water.CustomSurface.DetectPath.IsSelected = True

                End If
                If CustomValue <> DS.Stages(MyN).Water.CustomSurface.DetectPath.IsSelected Then ChangeHasOccured = True
            End If
            If MyValue(0) <> DS.Water().DetectPathL.IsSelected Then
                ChangeHasOccured = True
            ElseIf MyValue(1) <> DS.Water().DetectPathR.IsSelected Then
                ChangeHasOccured = True
            ElseIf nCustom > 0 Then
                For ii3 As Integer = 1 To n
                    If MyValue(ii3 + 1) <> DS.Water().DetectPathR.IsSelected Then
                        ChangeHasOccured = True
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            ' These replacement paths take 0 for every constructor value, since nDES is not a
            ' parameter of this function.
            DS.Staging(0).Water.DetectPathL = New DetectionPath(0, 0, 0, 0)
            DS.Staging(0).Water.DetectPathR = New DetectionPath(0, 0, 0, 0)
        End Try
        Return MIndex
    End Function
    ''' <summary>
    ''' Unlike the single-item tests, every line under the pixel is selected and listed.
    ''' SelectedIndex and SelectedPointIndex grow in step, and DetectPointPixel on each hit line
    ''' supplies the point index and may also set ChangeHasOccured. Returns True on any hit.
    ''' </summary>
    Public Function DetectSurfaceLineAndPointPixel(ByRef MySP As List(Of SurfaceLine), ByRef MyX As Integer,
                                               ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean,
                                               ByRef SelectedIndex() As Integer, ByRef SelectedPointIndex() As Integer) As Boolean

        Dim iNo As Integer
        Dim j As Integer, MIndex As Integer = -1
        Dim IndexNo As Integer = -1
        Dim MyOut As Boolean = False
        Try
            iNo = MySP.Count - 1

            Dim MyValue(iNo) As Boolean
            ' SelectedIndex is first sized to the line count, but the first hit's ReDim Preserve
            ' shrinks it to one slot. With no hit it keeps iNo + 1 zero entries and
            ' SelectedPointIndex is left as passed, so callers should check the return value
            ' first.
            ReDim SelectedIndex(iNo)
            For j = 0 To iNo
                ' A line with no path gets an empty one, so its flag can be read and cleared like
                ' the others.
                If MySP(j).DetectPath Is Nothing Then
                    MySP(j).DetectPath = New DetectionPath(0, 0, 0, 0)
                End If
                MyValue(j) = MySP(j).DetectPath.IsSelected
                MySP(j).DetectPath.IsSelected = False
            Next
            For j = 0 To iNo
                ' There is no Try per line here. A throwing IsDetected ends the loop and skips the
                ' change check, and the hits found before it stay in the arrays.
                If MySP(j).DetectPath.IsDetected(MyX, MyY) Then
                    IndexNo = IndexNo + 1
                    ReDim Preserve SelectedIndex(IndexNo), SelectedPointIndex(IndexNo)
                    SelectedIndex(IndexNo) = j : SelectedPointIndex(IndexNo) = -1
                    MyOut = True
                    ' DetectPointPixel runs before the line's own flag is set. It may set
                    ' ChangeHasOccured by itself even when the line selection does not change.
                    SelectedPointIndex(IndexNo) = MySP(j).DetectPointPixel(MyX, MyY, ChangeHasOccured)
                    MySP(j).DetectPath.IsSelected = True
                End If

            Next
            For j = 0 To iNo
                If MyValue(j) <> MySP(j).DetectPath.IsSelected Then
                    ChangeHasOccured = True : Exit For
                End If
            Next
        Catch ex As Exception

        End Try
        Return MyOut
    End Function

    ''' <summary>
    ''' Array version of the overload above, with the same rules.
    ''' </summary>
    Public Function DetectSurfaceLineAndPointPixel(ByRef MySP() As SurfaceLine, ByRef MyX As Integer,
                                               ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean,
                                               ByRef SelectedIndex() As Integer, ByRef SelectedPointIndex() As Integer) As Boolean

        Dim iNo As Integer
        Dim j As Integer, MIndex As Integer = -1
        Dim IndexNo As Integer = -1
        Dim MyOut As Boolean = False
        Try
            ' An empty array gives -1 from GetUpperBound, which behaves like an empty list in the
            ' overload above.
            iNo = MySP.GetUpperBound(0)

            Dim MyValue(iNo) As Boolean
            ReDim SelectedIndex(iNo)
            For j = 0 To iNo
                If MySP(j).DetectPath Is Nothing Then
                    MySP(j).DetectPath = New DetectionPath(0, 0, 0, 0)
                End If
                MyValue(j) = MySP(j).DetectPath.IsSelected
                MySP(j).DetectPath.IsSelected = False
            Next
            For j = 0 To iNo
                ' As in the list version, a throw here skips the remaining lines and the change
                ' check, and earlier hits stay recorded.
                If MySP(j).DetectPath.IsDetected(MyX, MyY) Then
                    IndexNo = IndexNo + 1
                    ReDim Preserve SelectedIndex(IndexNo), SelectedPointIndex(IndexNo)
                    SelectedIndex(IndexNo) = j : SelectedPointIndex(IndexNo) = -1
                    MyOut = True
                    SelectedPointIndex(IndexNo) = MySP(j).DetectPointPixel(MyX, MyY, ChangeHasOccured)
                    MySP(j).DetectPath.IsSelected = True
                End If

            Next
            For j = 0 To iNo
                If MyValue(j) <> MySP(j).DetectPath.IsSelected Then
                    ChangeHasOccured = True : Exit For
                End If
            Next
        Catch ex As Exception

        End Try
        Return MyOut
    End Function
End Module
