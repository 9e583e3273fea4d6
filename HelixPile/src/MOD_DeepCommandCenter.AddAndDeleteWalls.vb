' Builds and removes walls in a multi-wall design section, where each wall has a stage holder in
' DS.Staging that carries its own wall, its per-stage ground surfaces and its water settings.
' Adding on the right (ADD_RIGHTWALL for the second wall, ADD_WALL_TO_RIGHT for any later one)
' places the new wall at the far end of the previous wall's right-hand ground. It mirrors that
' ground to become the new wall's left side, crosses over the water levels Z and Zexc, and widens
' the section's right extent. Adding on the left clones the first holder, inserts it at index 0
' and raises stored wall indices by one. Deleting removes a holder, lowers indices, relinks
' neighbouring surfaces and restores the section's horizontal extents.
Option Explicit On
Option Strict Off
Imports System.Math
Imports HelixPile.GlobalVariables
Imports HelixPile.ModBorings
Imports HelixPile.MODframe

Partial Module MOD_DeepCommandCenter
    Partial Public Class DeepCommandCenters
        ''' <summary>
        ''' Makes the second wall from the first: ST holds the first wall's stages and STR receives
        ''' the new wall's stages. Each phase has its own Try, so a failure in one phase does not
        ''' stop the later ones; only the first phase reports its error, in a message box.
        ''' </summary>
        Public Sub ADD_RIGHTWALL(ByRef ST As Generic.List(Of MOD_StageClass.Stage), ByRef STR As Generic.List(Of MOD_StageClass.Stage), ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

            Dim UseSprings As Boolean = DS.UseSprings
            Dim UseConventional As Boolean = DS.UseConventional

            Try
                'RIGHT WALL IS VIRTUAL
                'Left wall is actual --> copy to right side !

                DS.UseRightWall = True
                Dim i As Integer
                Dim iWall As Integer
                Dim NumI As Integer
                Dim CompI As Integer
                Dim sectL As Double  'right surface L to left
                ' iWall is never assigned, so it is 0 and this block always runs, reading holder 0
                ' and writing holder 1 and DS.MyWall(1).
                If iWall >= 0 Then
                    Copy_RT_Wall(DS.Staging(0).RT_Wal, DS.Staging(1).RT_Wal)
                    ' The first wall is copied into DS.MyWall(1); its X, L, name and Nd are
                    ' overwritten further down.
                    DS.Staging(iWall).MyWall.Copy(DS.MyWall(iWall + 1), False)

                    'REVERSE STAGE WALL !!!!
                    If ST(0).SurfaceL Is Nothing Then
                        ReDim ST(0).SurfaceL(1)
                        ST(0).SurfaceL(0).X = DS.ProjectInfo.Left
                        ST(0).SurfaceL(0).Y = DS.MyWall(0).Top
                        ST(0).SurfaceL(1).X = DS.MyWall(0).X
                        ST(0).SurfaceL(1).Y = DS.MyWall(0).Top
                    End If
                    If ST(0).SurfaceR Is Nothing Then
                        ReDim ST(0).SurfaceR(1)
                        ST(0).SurfaceR(0).X = Round(DS.MyWall(0).X + DS.GetWallSection(0, P3).W, 5)
                        ST(0).SurfaceR(0).Y = DS.MyWall(0).Top
                        ST(0).SurfaceR(1).X = DS.ProjectInfo.Right
                        ST(0).SurfaceR(1).Y = DS.MyWall(0).Top
                    End If

                    For i = 1 To ST.Count - 1
                        If ST(i).SurfaceL Is Nothing Then
                            ReDim ST(i).SurfaceL(1)
                            ST(i).SurfaceL(0).X = DS.ProjectInfo.Left
                            ST(i).SurfaceL(0).Y = DS.MyWall(0).Top
                            ST(i).SurfaceL(1).X = DS.MyWall(0).X
                            ST(i).SurfaceL(1).Y = DS.MyWall(0).Top
                        End If
                        If ST(i).SurfaceR Is Nothing Then
                            ReDim ST(i).SurfaceR(1)
                            ST(i).SurfaceR(0).X = Round(DS.MyWall(0).X + DS.GetWallSection(0, P3).W, 5)
                            ST(i).SurfaceR(0).Y = DS.MyWall(0).Top
                            ST(i).SurfaceR(1).X = DS.ProjectInfo.Right
                            ST(i).SurfaceR(1).Y = DS.MyWall(0).Top
                        End If
                    Next


                    'REVERSE STAGE WALL !!!!
#Region "ADD THE Virtual right surface reverse left:"
                    ' The second wall stands at the last point of stage 0's right surface, i.e. at
                    ' the far end of the first wall's right-hand ground; right ground ending at 40
                    ' puts the new wall at X=40.
                    CompI = ST(0).SurfaceR.GetUpperBound(0)
                    sectL = ST(0).SurfaceR(CompI).X
                    DS.MyWall(iWall + 1).X = sectL
                    DS.MyWall(iWall + 1).L = DS.Staging(iWall).MyWall.L
                    DS.MyWall(iWall + 1).Name = "Right wall"
                    DS.MyWall(iWall + 1).Nd = DS.Staging(iWall).MyWall.Nd

                    ' Path errors are swallowed so the stage copying below still runs.
                    Try
                        Set_RT_WallPath(DS.Staging(1).RT_Wal, DS.Staging(1).MyWall, DS.ProjectInfo, P3)
                    Catch ex As Exception
                    End Try
#End Region
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, , lstr(5253))
            End Try

            'BASE HASN'T MOVED NO WATER TO CHECK YET....

            'First add the left stage
            Try
                Dim iSL As Integer
                Dim iStage As Integer = ST.Count - 1

                ' STR is rebuilt from scratch with one stage per stage in ST, so its earlier
                ' content is discarded.
                STR.Clear()
                For iSL = 0 To iStage
                    STR.Add(New Stage)
                    ST(iSL).Copy(STR(iSL), True, True, True, True)
                    ' The new wall's left ground is a point-by-point copy of the first wall's
                    ' right ground, so both walls see the same ground between them.
                    Dim NumI As Integer = ST(iSL).SurfaceR.GetUpperBound(0)
                    ReDim Preserve STR(iSL).SurfaceL(NumI)
                    Dim NJ As Integer
                    For NJ = 0 To NumI
                        STR(iSL).SurfaceL(NJ).X = ST(iSL).SurfaceR(NJ).X
                        STR(iSL).SurfaceL(NJ).Y = ST(iSL).SurfaceR(NJ).Y
                    Next
                    ' L is the width of ground outside the first wall on its left; the right wall
                    ' gets the same outer width. Example: first wall X=10 with left ground
                    ' starting at 0 gives L=10; with the right wall at X=40 and W=0.6, its right
                    ' ground runs from 40.6 to 50, both points at that wall's top.
                    Dim L As Double = DS.Staging(0).MyWall.X - ST(iSL).SurfaceL(0).X
                    ReDim Preserve STR(iSL).SurfaceR(1)


                    STR(iSL).SurfaceR(0).X = DS.Staging(1).MyWall.X + DS.Staging(1).MyWall.W
                    STR(iSL).SurfaceR(1).X = DS.Staging(1).MyWall.X + L

                    STR(iSL).SurfaceR(0).Y = DS.Staging(1).MyWall.Top
                    STR(iSL).SurfaceR(1).Y = DS.Staging(1).MyWall.Top

                    ' Pressure data is taken through Clone rather than assigned by reference.
                    STR(iSL).DR_PRESS = ST(iSL).DR_PRESS.Clone
                    STR(iSL).RES_PRESS = ST(iSL).RES_PRESS.Clone
                    STR(iSL).UPRESSL = ST(iSL).UPRESSL.Clone
                    STR(iSL).UPRESSR = ST(iSL).UPRESSR.Clone
                Next

                ' The section's right extent follows stage 0's new outer edge (50 in the example
                ' above) and is kept in step across ProjectInfo, MyInfo and GlobalXY.
                DS.ProjectInfo.Right = STR(0).SurfaceR(1).X
                DS.MyInfo.Right = STR(0).SurfaceR(1).X
                DS.GlobalXY.Xmax = STR(0).SurfaceR(1).X

            Catch ex As Exception

            End Try


            Try
                ' Reads holder 1's stage-0 right edge, so holder 1 must already have stages with a
                ' right surface.
                AddPointsFor2ndWall(DS)
            Catch

            End Try


            'AUG 2017
            Try
                'PASS COPY OF WATER TO NEXT RIGHT WALL
                Dim Ist As Integer
                Dim iSL As Integer
                Ist = 0 'ACTIVE STAGE
                'FIRST WATERLEVELS

                Ist = DS.GetNumberOfStages

                DS.Staging(1).Water.g = DS.Staging(0).Water.g
                ' GetNumberOfStages is used as the last index, so stages 0 through that value
                ' inclusive are copied.
                For iSL = 0 To Ist

                    DS.Staging(1).S(iSL).Water.Dexc = DS.Staging(0).S(iSL).Water.Dexc
                    DS.Staging(1).S(iSL).Water.Type = DS.Staging(0).S(iSL).Water.Type
                    DS.Staging(1).S(iSL).Water.Mode = DS.Staging(0).S(iSL).Water.Mode
                    ' Z and Zexc are crossed over to match the mirrored surfaces. Example: Z=-2
                    ' and Zexc=-6 on holder 0 give Z=-6 and Zexc=-2 on holder 1.
                    DS.Staging(1).S(iSL).Water.Z = DS.Staging(0).S(iSL).Water.Zexc
                    DS.Staging(1).S(iSL).Water.Zexc = DS.Staging(0).S(iSL).Water.Z
                    DS.Staging(1).S(iSL).Water.UseLining = DS.Staging(0).S(iSL).Water.UseLining

                    'AUG 2017 NEW CUSTOM SURFACE ENTERED LEFT SIDE
                    DS.Staging(1).S(iSL).Water.UseCustomSurface = DS.Staging(0).S(iSL).Water.UseCustomSurface
                    Try
                        ' A fresh SurfaceLine is created and filled by Copy so the new wall gets
                        ' its own object; if copying fails, the error is ignored and the new line
                        ' stays as created.
                        DS.Staging(1).S(iSL).Water.CustomSurface = New ModBorings.SurfaceLine
                        DS.Staging(1).S(iSL).Water.CustomSurface.Copy(DS.Staging(0).S(iSL).Water.CustomSurface, DS.Staging(1).S(iSL).Water.CustomSurface)
                    Catch
                    End Try


                    DS.Staging(1).S(iSL).Water.ConstantHead = DS.Staging(0).S(iSL).Water.ConstantHead
                    DS.Staging(1).S(iSL).Water.UsePorePressureLines = DS.Staging(0).S(iSL).Water.UsePorePressureLines
                    DS.Staging(1).S(iSL).Water.UpdatePressures = DS.Staging(0).S(iSL).Water.UpdatePressures
                Next
            Catch

            End Try

        End Sub
        ''' <summary>
        ''' Appends a wall after the current last one with the same steps as ADD_RIGHTWALL. Holder
        ''' iW is the source and the new holder nW is the target, and the stages live in
        ''' DS.Staging(...).S rather than in passed-in lists.
        ''' </summary>
        Public Sub ADD_WALL_TO_RIGHT(ByRef DS As DesignSection, ByRef p3 As Project3D_Deep)

            Dim UseSprings As Boolean = DS.UseSprings
            Dim UseConventional As Boolean = DS.UseConventional

            ' GetNumberOfWalls acts as the last wall index: with walls 0 and 1, iW=1 and the new
            ' holder is nW=2.
            Dim iW As Integer = DS.GetNumberOfWalls
            Dim nW As Integer = iW + 1
            ' Must come before the Staging(nW) reads below, since those need holder nW to exist.
            DS.SetNumberOfWalls(nW) 'incr # of walls on DS --> calls copymembers
            'note new wall index is nW !

            Dim ls As Generic.List(Of Stage) = DS.Staging(nW).S
            Dim l As Generic.List(Of Stage) = DS.Staging(iW).S

            Dim i As Integer = iW
            Dim NumI As Integer
            Dim CompI As Integer
            Dim sectL As Double  'right surface L to left


            Try
                DS.UseRightWall = True

                If i >= 0 Then
                    Copy_RT_Wall(DS.Staging(iW).RT_Wal, DS.Staging(nW).RT_Wal)
                    DS.Staging(i).MyWall.Copy(DS.MyWall(i + 1), False)


#Region "ADD THE Virtual right surface reverse left:"

                    ' The new wall's X is the end of holder iW's stage-0 right ground.
                    CompI = l(0).SurfaceR.GetUpperBound(0)
                    sectL = l(0).SurfaceR(CompI).X
                    DS.MyWall(i + 1).X = sectL
                    DS.MyWall(i + 1).L = DS.Staging(i).MyWall.L
                    ' + binds tighter than &, so nW=2 gives the name "Wall 3".
                    DS.MyWall(i + 1).Name = "Wall " & nW + 1
                    DS.MyWall(i + 1).Nd = DS.Staging(i).MyWall.Nd

                    Try
                        Set_RT_WallPath(DS.Staging(nW).RT_Wal, DS.Staging(nW).MyWall, DS.ProjectInfo, p3)
                    Catch ex As Exception
                    End Try

#End Region
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, , lstr(5253))
            End Try

            'BASE HASN'T MOVED NO WATER TO CHECK YET....

            'First add the left stage
            Try
                Dim iSL As Integer
                Dim iStage As Integer = l.Count - 1

                ' Holder nW's stages are rebuilt from holder iW's. The left ground mirrors the old
                ' right ground, and the right ground becomes a flat two-point line at the new
                ' wall's top.
                ls.Clear()
                For iSL = 0 To iStage
                    ls.Add(New Stage)
                    l(iSL).Copy(ls(iSL), True, True, True, True)
                    NumI = l(iSL).SurfaceR.GetUpperBound(0)
                    ReDim Preserve ls(iSL).SurfaceL(NumI)
                    Dim NJ As Integer
                    For NJ = 0 To NumI
                        ls(iSL).SurfaceL(NJ).X = l(iSL).SurfaceR(NJ).X
                        ls(iSL).SurfaceL(NJ).Y = l(iSL).SurfaceR(NJ).Y
                    Next
                    ' Lw is the width of ground left of the old wall; it is reused as the new
                    ' wall's outer ground width, measured from the new wall's X.
                    Dim Lw As Double = DS.Staging(iW).MyWall.X - l(iSL).SurfaceL(0).X
                    ReDim Preserve ls(iSL).SurfaceR(1)

                    ls(iSL).SurfaceR(0).X = DS.Staging(nW).MyWall.X + DS.Staging(nW).MyWall.W
                    ls(iSL).SurfaceR(1).X = DS.Staging(nW).MyWall.X + Lw

                    ls(iSL).SurfaceR(0).Y = DS.Staging(nW).MyWall.Top
                    ls(iSL).SurfaceR(1).Y = DS.Staging(nW).MyWall.Top

                    ls(iSL).DR_PRESS = l(iSL).DR_PRESS.Clone
                    ls(iSL).RES_PRESS = l(iSL).RES_PRESS.Clone
                    ls(iSL).UPRESSL = l(iSL).UPRESSL.Clone
                    ls(iSL).UPRESSR = l(iSL).UPRESSR.Clone

                Next

                ' The right extent follows the new wall's outer ground end.
                DS.ProjectInfo.Right = ls(0).SurfaceR(1).X
                DS.MyInfo.Right = ls(0).SurfaceR(1).X
                DS.GlobalXY.Xmax = ls(0).SurfaceR(1).X
            Catch ex As Exception

            End Try


            'AUG 2017
            Try
                'PASS COPY OF WATER TO NEXT RIGHT WALL
                Dim Ist As Integer
                Dim iSL As Integer
                Ist = 0 'ACTIVE STAGE
                'FIRST WATERLEVELS

                Ist = DS.GetNumberOfStages

                DS.Staging(nW).Water.g = DS.Staging(iW).Water.g
                For iSL = 0 To Ist

                    DS.Staging(nW).S(iSL).Water.Dexc = DS.Staging(iW).S(iSL).Water.Dexc
                    DS.Staging(nW).S(iSL).Water.Type = DS.Staging(iW).S(iSL).Water.Type
                    DS.Staging(nW).S(iSL).Water.Mode = DS.Staging(iW).S(iSL).Water.Mode
                    ' Z and Zexc are crossed over as in ADD_RIGHTWALL.
                    DS.Staging(nW).S(iSL).Water.Z = DS.Staging(iW).S(iSL).Water.Zexc
                    DS.Staging(nW).S(iSL).Water.Zexc = DS.Staging(iW).S(iSL).Water.Z
                    DS.Staging(nW).S(iSL).Water.UseLining = DS.Staging(iW).S(iSL).Water.UseLining

                    'AUG 2017 NEW CUSTOM SURFACE ENTERED LEFT SIDE
                    DS.Staging(nW).S(iSL).Water.UseCustomSurface = DS.Staging(iW).S(iSL).Water.UseCustomSurface
                    Try
                        DS.Staging(nW).S(iSL).Water.CustomSurface = New ModBorings.SurfaceLine
                        DS.Staging(nW).S(iSL).Water.CustomSurface.Copy(DS.Staging(iW).S(iSL).Water.CustomSurface, DS.Staging(nW).S(iSL).Water.CustomSurface)
                    Catch
                    End Try


                    DS.Staging(nW).S(iSL).Water.ConstantHead = DS.Staging(iW).S(iSL).Water.ConstantHead
                    DS.Staging(nW).S(iSL).Water.UsePorePressureLines = DS.Staging(iW).S(iSL).Water.UsePorePressureLines
                    DS.Staging(nW).S(iSL).Water.UpdatePressures = DS.Staging(iW).S(iSL).Water.UpdatePressures
                Next
            Catch

            End Try

        End Sub

        ''' <summary>
        ''' Extends lines that stop short of R1. Two kinds qualify: custom layer lines (only in
        ''' custom-line mode) and each stage's custom water surface on holder 0. Any whose last
        ''' point lies left of R1 gets one extra point at X=R1 with the last point's Y, i.e. a
        ''' horizontal run. Example: a line ending at (25, -3) with R1=40 gains (40, -3). Lines
        ''' already reaching R1 are untouched; nothing is trimmed.
        ''' </summary>
        Public Shared Sub AddPointsFor2ndWall(ByRef DS As DesignSection)
            ' R1 is the last X of holder 1's stage-0 right surface, so holder 1 must exist with
            ' that surface set.
            Dim R1 As Double = DS.Staging(1).S(0).SurfaceR(DS.Staging(1).S(0).SurfaceR.GetUpperBound(0)).X

            If DS.UseCustomLineMode Then
                If DS.LayerLines IsNot Nothing Then
                    Dim NL = DS.LayerLines.Count - 1
                    Dim iL As Integer
                    For iL = 0 To NL
                        If DS.LayerLines(iL).PT IsNot Nothing Then
                            Dim nPt As Integer = DS.LayerLines(iL).PT.GetUpperBound(0)
                            If DS.LayerLines(iL).PT(nPt).X < R1 Then
                                ReDim Preserve DS.LayerLines(iL).PT(nPt + 1)
                                DS.LayerLines(iL).PT(nPt + 1).X = R1
                                DS.LayerLines(iL).PT(nPt + 1).Y = DS.LayerLines(iL).PT(nPt).Y
                            End If
                        End If
                    Next
                End If
            End If


            Dim NS As Integer = DS.GetNumberOfStages
            Dim iSt As Integer
            For iSt = 0 To NS
                If DS.Staging(0).S(iSt).Water.UseCustomSurface AndAlso DS.Staging(0).S(iSt).Water.CustomSurface IsNot Nothing Then
                    Dim nPt As Integer = DS.Staging(0).S(iSt).Water.CustomSurface.PT.GetUpperBound(0)
                    If DS.Staging(0).S(iSt).Water.CustomSurface.PT(nPt).X < R1 Then
                        ReDim Preserve DS.Staging(0).S(iSt).Water.CustomSurface.PT(nPt + 1)
                        DS.Staging(0).S(iSt).Water.CustomSurface.PT(nPt + 1).X = R1
                        DS.Staging(0).S(iSt).Water.CustomSurface.PT(nPt + 1).Y = DS.Staging(0).S(iSt).Water.CustomSurface.PT(nPt).Y
                    End If
                End If
            Next
        End Sub


        ''' <summary>
        ''' Puts a new first wall left of the current first wall, as a clone of holder 0 whose right
        ''' ground is the old wall's left ground.
        ''' </summary>
        Public Sub ADD_WALL_TO_LEFTSIDE(ByRef DS As DesignSection)

            Dim DSS As New StageHolder
            DSS = DS.Staging(0).Clone

            Dim WL As Double 'Left wall position...
            ' SurfaceR(0).X minus the wall X is the wall width, so WL sits one width left of where
            ' the old left ground starts. LX then repeats the old left-ground length further out.
            ' Example: wall X=10, right ground starting at 10.6, left ground starting at 0 gives
            ' WL=-0.6 and LX=-10.6.
            WL = DS.Staging(0).S(0).SurfaceL(0).X - (DS.Staging(0).S(0).SurfaceR(0).X - DS.Staging(0).MyWall.X)
            Dim LX As Double = WL - (DS.Staging(0).MyWall.X - DS.Staging(0).S(0).SurfaceL(0).X)

            DSS.MyWall.X = WL
            DSS.MyWall.Y = DS.Staging(0).S(0).SurfaceL(0).Y

            Dim Ist As Integer = DS.GetNumberOfStages
            Dim iSL As Integer
            For iSL = 0 To Ist
                ' Copy_Surface gets the old wall's left ground and the new wall's right ground.
                ' The new left ground becomes a flat line from LX to WL at the height of the old
                ' left ground's first point.
                Copy_Surface(DS.Staging(0).S(iSL).SurfaceL, DSS.S(iSL).SurfaceR)
                Dim YV As Double = DS.Staging(0).S(iSL).SurfaceL(0).Y
                ReDim DSS.S(iSL).SurfaceL(1)

                DSS.S(iSL).SurfaceL(0).X = LX
                DSS.S(iSL).SurfaceL(1).X = WL

                DSS.S(iSL).SurfaceL(0).Y = YV
                DSS.S(iSL).SurfaceL(1).Y = YV

            Next


            ' Inserting at index 0 moves every existing holder up by one, so stored wall indices
            ' are raised to match. Negative indices on support ends, surcharges, line loads and
            ' moment loads are kept as they are. Support start, wall element and prescribed load
            ' indices are raised without that check.
            Dim sp As MOD_Supports.Support
            For Each sp In DS.Supports
                sp.WallIndex += 1
                If sp.WallIndexEnd >= 0 Then sp.WallIndexEnd += 1
            Next

            Dim Sur As MOD_StripSurcharges.Surcharge
            If DS.Surcharges IsNot Nothing Then
                For Each Sur In DS.Surcharges
                    If Sur.WallIndex >= 0 Then Sur.WallIndex += 1
                Next
            End If

            Dim ll As MOD_LineLoads.LineLoad
            If DS.LineLoads IsNot Nothing Then
                For Each ll In DS.LineLoads
                    If ll.WallIndex >= 0 Then ll.WallIndex += 1
                Next
            End If

            Dim w As MOD_WallElements.WallElement
            'WALL ELEMENTS / BRACKETS
            For Each w In DS.WallElements
                w.WallIndex += 1 'cannot add more than 1..
            Next

            Dim Pr As MOD_PrescribedConditions.PrescribedLoad
            If DS.PrescribedLoads IsNot Nothing Then
                For Each Pr In DS.PrescribedLoads
                    Pr.WallIndex += 1
                Next
            End If

            Dim ml As MOD_MomentLoads.MomentLoad
            For Each ml In DS.MomentLoads
                If ml.WallIndex >= 0 Then ml.WallIndex += 1
            Next

            ' The new holder becomes wall 0 only after the index shifts above.
            DS.Staging.Insert(0, DSS)
            DS.UseRightWall = True

            ' The section now starts at the new outer ground's left end.
            DS.ProjectInfo.Left = LX
            DS.MyInfo.Left = LX
            DS.GlobalXY.Xmin = LX

        End Sub


        ''' <summary>
        ''' Removes wall iW and its holder, renumbers items that refer to later walls, and rebuilds
        ''' the links between neighbouring holders.
        ''' </summary>
        Public Sub DELETE_WALL(ByRef iW As Integer, ByRef DS As DesignSection, ByRef nDES As Integer, ByRef P3 As Project3D_Deep)

            Dim NW = DS.GetNumberOfWalls
            Dim RRX As Double

            ' Walls are indexed 0..NW, so NW=0 means a single wall, which is never deleted;
            ' out-of-range indices also return without change.
            If NW = 0 OrElse iW < 0 Or iW > NW Then Exit Sub

            RRX = DS.ProjectInfo.Right
            ' Deleting the last wall pulls the right extent back to the right limit of the new
            ' last holder's stage 0; otherwise the current right extent is kept. Example: walls
            ' 0..2 with iW=2 use holder 1's limit.
            If iW = NW Then RRX = DS.Staging(NW - 1).S(0).GetRightXLimit

            DS.Staging.RemoveAt(iW)

            NW = DS.GetNumberOfWalls

            ' Called with the count as it stands after the holder is removed.
            DS.RemoveWallItems(iW, nDES, P3)


            ' With one wall left, the section drops back to single-wall mode and returns before
            ' renumbering and surface rechecks.
            If NW = 0 Then
                DS.UseRightWall = False
                Exit Sub
            End If

            'PASS FEATURES TO NEXT StageHolder
            Dim i As Integer
            Dim sp As MOD_Supports.Support
            ' Indices at or above iW move down by one: with walls 0..2 and iW=1, a support on wall
            ' 2 moves to wall 1. The end index keeps -1 as its lowest value.
            For Each sp In DS.Supports
                If sp.WallIndex >= iW Then sp.WallIndex -= 1
                If sp.WallIndexEnd >= iW Then sp.WallIndexEnd -= 1
                If sp.WallIndexEnd < -1 Then sp.WallIndexEnd = -1
            Next

            Dim ll As MOD_LineLoads.LineLoad
            For Each ll In DS.LineLoads
                ' Line loads and surcharges are renumbered only when IsOnWall is set.
                If ll.WallIndex >= iW And ll.IsOnWall Then ll.WallIndex -= 1
            Next

            Dim sur As MOD_StripSurcharges.Surcharge
            For Each sur In DS.Surcharges
                If sur.IsOnWall And sur.WallIndex >= iW Then sur.WallIndex -= 1
            Next

            Dim Pr As MOD_PrescribedConditions.PrescribedLoad
            For Each Pr In DS.PrescribedLoads
                If Pr.WallIndex >= iW Then Pr.WallIndex -= 1
            Next

            Dim ml As MOD_MomentLoads.MomentLoad
            For Each ml In DS.MomentLoads
                If ml.WallIndex >= iW Then ml.WallIndex -= 1
            Next

            ' Each holder from 1 upward is rechecked against wall record i-1, and its stages are
            ' paired with those of the holder on its left.
            For i = 1 To NW
                Recheck_StagePoints_OneWall(DS.Staging(i).S, DS.Staging(i).MyWall, DS.MyWall(i - 1), Nothing, P3.WallSections, DS.Staging(i).RT_Wal)
                CopyStageSurfaceLeftSideToRight(DS.Staging(i).S, DS.Staging(i - 1).S)
            Next


            ' Runs only when a wall other than the first was removed. If a holder now sits at iW,
            ' its water is relinked with holder iW-1, then each holder's surfaces are passed to
            ' the next wall.
            If iW > 0 Then
                If iW <= NW Then PassLeftZSideWaterToRightZexc(DS.Staging(iW).S, DS.Staging(iW - 1).S)
                For i = 0 To NW
                    DS.PassStageSurfaceToNextWall(i)
                Next
            End If


            ' Stages are rechecked and calculated results reset because the wall layout changed.
            Recheck_Stages(DS.ProjectInfo, DS, P3)
            ResetCalculatedDesignSection(DS, False)

            ' The left extent comes from holder 0's stage-0 left ground, which changes when wall 0
            ' was deleted; the right extent uses RRX, taken before the removal.
            DS.ProjectInfo.Left = DS.Staging(0).S(0).SurfaceL(0).X
            DS.MyInfo.Left = DS.ProjectInfo.Left
            DS.GlobalXY.Xmin = DS.ProjectInfo.Left

            DS.ProjectInfo.Right = RRX
            DS.MyInfo.Right = RRX
            DS.GlobalXY.Xmax = RRX

        End Sub

    End Class

End Module
