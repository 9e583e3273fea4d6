' Recomputes where each support meets its wall after wall geometry changes, and holds small
' helpers that copy surfaces and water levels between two lists of stages. Recheck_SupportLengths
' walks the support list once. For each support it picks a placement rule from the wall count,
' whether the wall uses RT_Wal, the support type and the sign of the cosine of its angle, then
' adds a shift for inclined walls. Every support then goes through
' CheckSupportCoordinatesWithSlaveWallElements and CheckSupportCoordinatesForSoldierPileCut, which
' start from the X and Lfree just set, and qualifying anchors and prestressed piles are reattached
' to their heel block. DS.CheckSupportElementCoordinates runs once after the loop, so it sees
' every updated support.
Partial Module MOD_Stages

    ''' <summary>
    ''' Updates X, and for some types Lfree and Lfix, of each support in SP in place. S supplies
    ''' only the first stage's right surface, and MyI is not read here. An empty SP returns before
    ''' any wall section is fetched.
    ''' </summary>
    Public Sub Recheck_SupportLengths(ByRef SP As List(Of Support), ByRef S As List(Of Stage), ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

        'Support Length might change if wall length has change
        If SP.Count = 0 Then Exit Sub
        Dim j As Integer
        Dim Index1 As Integer
        Dim Index2 As Integer

        ' Width and offset of wall section 0 are read once and reused for every support, including
        ' supports on other walls in several branches below.
        Dim Offset1 As Double = DS.GetWallSection(0, P3).PileOffset
        Dim W1 As Double = DS.GetWallSection(0, P3).W
        Dim Offset2 As Double
        Dim W2 As Double
        ' Values for the second wall are read only when GetNumberOfWalls is positive; otherwise W2
        ' and Offset2 stay zero.
        If DS.GetNumberOfWalls > 0 Then
            Offset2 = DS.GetWallSection(1, P3).PileOffset
            W2 = DS.GetWallSection(1, P3).GetSectionWidth
        End If

        DS.CheckEmptyTags()
        Dim IndexR1 As Integer = S(0).SurfaceR.GetUpperBound(0) 'Top Right
        ' Distance from the far face of wall 0 to the last point of the first stage's right
        ' surface. Example: surface X 20, wall X 10, W1 0.6, Offset1 0.4 gives L1 = 9.
        Dim L1 As Double = S(0).SurfaceR(IndexR1).X - DS.Staging(0).MyWall.X - W1 - Offset1 'free length

        Dim Ls As Double
        Dim i, c As Integer

        'Now handle cases
        For i = 0 To SP.Count - 1

            'Get length change of first wall
            'If wall length has increased, supports add at fist beyond second at last wall
            Index1 = SP(i).WallIndex
            Index2 = SP(i).WallIndexEnd
            ' Ls is the cosine of the support angle, positive for angles between -90 and 90.
            ' Example: 15 degrees gives 0.966, 165 degrees gives -0.966.
            Ls = Math.Cos(SP(i).Angle * Math.PI / 180)

            ' A support tied to neither wall is assigned to wall 0, and Index1 follows so later
            ' lookups use Staging(0).
            If SP(i).WallIndex < 0 And SP(i).WallIndexEnd < 0 Then
                SP(i).WallIndex = 0
                Index1 = 0
            End If

            ' c stays 0, so AutoLength is read only at its first entry.
            c = 0

            ' With GetNumberOfWalls at zero, every support is placed against the wall of
            ' Staging(0).
            If DS.GetNumberOfWalls = 0 Then

                'NO Walls or Soil Nails
                If DS.Staging(0).MyWall.UseRT_Wall = False Then
                    ' Auto-length supports get the same X rules as the manual branch below, but
                    ' rakers and struts also have Lfree reset from L1.
                    If SP(i).AutoLength(c) = True Then

                        If DS.Staging(0).MyWall.UseRT_Wall = True Then GoTo NoWalls
                        j = SP(i).Type

                        Select Case j

                            Case SupportType.PrestressedPile

                                ' Prestressed piles use the opposite side from anchors: the far
                                ' face when the cosine is not negative, the wall X when it is.
                                SP(i).X = DS.Staging(0).MyWall.X + W1 + Offset1
                                If Math.Cos(SP(i).Angle * Math.PI / 180) < 0 Then
                                    SP(i).X = DS.Staging(0).MyWall.X
                                End If

                            Case SupportType.HelicalTieBackAnchor, SupportType.InternalTensionStrut, SupportType.HorizontalBearingPile
                                If Math.Cos(SP(i).Angle * Math.PI / 180) > 0 Then
                                    SP(i).X = DS.Staging(0).MyWall.X
                                Else
                                    SP(i).X = DS.Staging(0).MyWall.X + W1 + Offset1
                                End If

                                ' If the support's wall uses RT_Wal, the straight-wall X just set
                                ' is replaced by where a horizontal line at the support elevation
                                ' crosses RT_Wal. If no crossing is found, the straight-wall X
                                ' stays.
                                If DS.Staging(SP(i).WallIndex).MyWall.UseRT_Wall = True Then

                                    Index1 = SP(i).WallIndex
                                    Dim x1, x2 As Double
                                    Dim Yc As Double = SP(i).Z
                                    ' For compound RT_Wal shapes the crossing line is taken 0.001
                                    ' below the support elevation instead of exactly at it.
                                    If DS.Staging(SP(i).WallIndex).RT_Wal.Type = WallTypes.Compound Then Yc = Yc - 0.001

                                    If Inter_ClosedPath_Y(DS.Staging(Index1).RT_Wal.x, DS.Staging(Index1).RT_Wal.y, x1, x2, Yc) Then

                                        If Math.Cos(SP(i).Angle * Math.PI / 180) > 0 Then
                                            SP(i).X = x1
                                        Else
                                            SP(i).X = x2
                                        End If
                                    End If

                                End If

                            Case SupportType.Raker
                                ' Angles strictly between -90 and 90 sit at the wall X. Exactly
                                ' plus or minus 90 falls to the far face.
                                If SP(i).Angle > -90 And SP(i).Angle < 90 Then

                                    SP(i).X = DS.Staging(0).MyWall.X

                                Else
                                    SP(i).X = DS.Staging(0).MyWall.X + W1 + Offset1
                                End If
                                ' Free length is twice L1, rounded to two decimals. With L1 = 9
                                ' this gives 18.
                                SP(i).Lfree = Math.Round(2 * L1, 2)

                            Case SupportType.Anchor
                                If SP(i).Angle > -90 And SP(i).Angle < 90 Then
                                    SP(i).X = DS.Staging(0).MyWall.X
                                Else
                                    SP(i).X = DS.Staging(0).MyWall.X + W1 + Offset1
                                End If

                            Case SupportType.Strut
                                ' The strut starts on the far face and moves back to the wall X
                                ' when Ls is positive, so an angle of exactly 90 degrees keeps the
                                ' far face here.
                                SP(i).X = DS.Staging(0).MyWall.X + W1 + Offset1
                                SP(i).Lfree = Math.Round(2 * L1, 2)
                                If Ls > 0 Then
                                    SP(i).X = DS.Staging(0).MyWall.X
                                End If

                            Case SupportType.Berm
                                ' Berms and walers sit midway across W1 + Offset1. Example: 0.6 +
                                ' 0.4 puts them 0.5 past the wall X.
                                SP(i).X = DS.Staging(0).MyWall.X + (W1 + Offset1) * 1 / 2

                            Case SupportType.Waler
                                SP(i).X = DS.Staging(0).MyWall.X + (W1 + Offset1) * 1 / 2

                        End Select
                    Else
                        ' Manual-length supports keep their Lfree. Only X is recomputed, and soil
                        ' nails are handled together with anchors.
                        j = SP(i).Type

                        Select Case j

                            Case SupportType.PrestressedPile
                                If Math.Cos(SP(i).Angle * Math.PI / 180) < 0 Then
                                    SP(i).X = DS.Staging(0).MyWall.X
                                Else
                                    SP(i).X = DS.Staging(0).MyWall.X + W1 + Offset1
                                End If

                            Case SupportType.HelicalTieBackAnchor, SupportType.InternalTensionStrut, SupportType.HorizontalBearingPile
                                If Math.Cos(SP(i).Angle * Math.PI / 180) > 0 Then
                                    SP(i).X = DS.Staging(0).MyWall.X
                                Else
                                    SP(i).X = DS.Staging(0).MyWall.X + W1 + Offset1
                                End If


                                If DS.Staging(SP(i).WallIndex).MyWall.UseRT_Wall = True Then

                                    Index1 = SP(i).WallIndex
                                    Dim x1, x2 As Double
                                    Dim Yc As Double = SP(i).Z

                                    If DS.Staging(SP(i).WallIndex).RT_Wal.Type = WallTypes.Compound Then Yc = Yc - 0.001

                                    If Inter_ClosedPath_Y(DS.Staging(Index1).RT_Wal.x, DS.Staging(Index1).RT_Wal.y, x1, x2, Yc) = True Then

                                        If Math.Cos(SP(i).Angle * Math.PI / 180) > 0 Then
                                            SP(i).X = x1
                                        Else
                                            SP(i).X = x2
                                        End If
                                    End If

                                End If

                            Case SupportType.Raker
                                If SP(i).Angle > -90 And SP(i).Angle < 90 Then
                                    SP(i).X = DS.Staging(0).MyWall.X
                                Else
                                    SP(i).X = DS.Staging(0).MyWall.X + W1 + Offset1
                                End If

                            Case SupportType.Anchor, SupportType.SoilNail
                                If SP(i).Angle > -90 And SP(i).Angle < 90 Then
                                    SP(i).X = DS.Staging(0).MyWall.X
                                Else
                                    SP(i).X = DS.Staging(0).MyWall.X + W1 + Offset1
                                End If

                            Case SupportType.Strut
                                SP(i).X = DS.Staging(0).MyWall.X + W1 + Offset1
                                If Ls > 0 Then
                                    SP(i).X = DS.Staging(0).MyWall.X
                                End If

                            Case SupportType.Berm
                                SP(i).X = DS.Staging(0).MyWall.X + (W1 + Offset1) * 1 / 2

                            Case SupportType.Waler
                                SP(i).X = DS.Staging(0).MyWall.X + (W1 + Offset1) * 1 / 2

                        End Select
                    End If

                    ' Inclined walls shift X by the height below the wall top times the tangent of
                    ' BetaWall. Example: Top 0, Z -3, BetaWall 5 adds about 0.262.
                    If DS.Staging(0).MyWall.WallIsInclined = True Then
                        SP(i).X += (DS.Staging(0).MyWall.Top - SP(i).Z) * Math.Tan(DS.Staging(0).MyWall.BetaWall * Math.PI / 180)
                    End If

                End If

            Else

                ' With several walls, a start wall using RT_Wal takes X from crossings of its
                ' RT_Wal outline. Types not listed keep their X.
                If DS.MyWall(SP(i).WallIndex).UseRT_Wall = True Then

                    j = SP(i).Type
                    Select Case j
                        Case SupportType.Raker, SupportType.Strut
                            ' Rakers and struts need RT_Wal on both end walls. Otherwise X and
                            ' Lfree are left unchanged.
                            If DS.Staging(SP(i).WallIndex).MyWall.UseRT_Wall = False Or DS.Staging(SP(i).WallIndexEnd).MyWall.UseRT_Wall = False Then Exit Select
                            Dim xArr() As Double
                            ' X becomes the largest crossing on the start wall, and Lfree the
                            ' smallest crossing on the end wall minus that X. Example: crossings
                            ' 9.4 and 10.0 then 30.0 and 30.6 give X 10.0 and Lfree 20.0. When a
                            ' call finds nothing, the earlier value stays.
                            If Inter_ClosedPath_MultiYatX(DS.Staging(SP(i).WallIndex).RT_Wal.y, DS.Staging(SP(i).WallIndex).RT_Wal.x, xArr, SP(i).Z, True) = True Then
                                If xArr Is Nothing = False Then
                                    SP(i).X = Array_FindMax(xArr)
                                End If
                            End If
                            If Inter_ClosedPath_MultiYatX(DS.Staging(SP(i).WallIndexEnd).RT_Wal.y, DS.Staging(SP(i).WallIndexEnd).RT_Wal.x, xArr, SP(i).Z, True) = True Then
                                If xArr Is Nothing = False Then
                                    SP(i).Lfree = Array_FindMin(xArr) - SP(i).X
                                End If
                            End If

                        Case SupportType.HelicalTieBackAnchor, SupportType.InternalTensionStrut, SupportType.HorizontalBearingPile
                            If DS.Staging(SP(i).WallIndex).MyWall.UseRT_Wall = True Then
                                Index1 = SP(i).WallIndex
                                Dim xs1, xs2 As Double
                                Dim Yc As Double = SP(i).Z

                                If DS.Staging(SP(i).WallIndex).RT_Wal.Type = WallTypes.Compound Then Yc = Yc - 0.001

                                If Inter_ClosedPath_Y(DS.Staging(Index1).RT_Wal.x, DS.Staging(Index1).RT_Wal.y, xs1, xs2, Yc) = True Then

                                    If Math.Cos(SP(i).Angle * Math.PI / 180) > 0 Then
                                        SP(i).X = xs1
                                    Else
                                        SP(i).X = xs2
                                    End If
                                End If

                            End If

                    End Select

                Else
                    ' A non-pile anchor sits at the wall X when the cosine is positive, otherwise
                    ' at the wall X plus its section width with no offset. X is left as is if
                    ' WallIndex is negative.
                    If SP(i).Type = SupportType.Anchor And SP(i).IsPile = False Then
                        If Ls > 0 Then
                            SP(i).X = DS.MyWall(SP(i).WallIndex).X
                        ElseIf SP(i).WallIndex >= 0 Then
                            SP(i).X = DS.MyWall(SP(i).WallIndex).X + DS.GetWallSection(SP(i).WallIndex, P3).GetSectionWidth
                        End If
                    ElseIf SP(i).Type = SupportType.Strut And SP(i).IsPile = False AndAlso SP(i).WallIndexEnd < 0 Then
                        If Ls > 0 Then
                            SP(i).X = DS.Staging(Index1).MyWall.X
                        Else
                            Select Case SP(i).WallIndex
                                Case 0
                                    SP(i).X = DS.Staging(Index1).MyWall.X + W1 + Offset1
                                Case 1
                                    SP(i).X = DS.Staging(Index1).MyWall.X + W2 + Offset2
                            End Select
                        End If
                        If DS.Staging(Index1).MyWall.WallIsInclined = True Then
                            SP(i).X += (DS.Staging(Index1).MyWall.Top - SP(i).Z) * Math.Tan(DS.Staging(Index1).MyWall.BetaWall * Math.PI / 180)
                        End If

                    Else
                        'Check coordinates
                        If SP(i).WallIndex >= 0 And SP(i).WallIndexEnd < 0 Then
                            'Check Supports on 1 Wall
                            Dim W As Double = DS.GetWallSection(Index1, P3).GetSectionWidth
                            ' The section width W comes from the support's own wall, but it is
                            ' combined with Offset1 read from wall section 0.
                            j = SP(i).Type

                            Select Case j

                                Case SupportType.PrestressedPile
                                    If Math.Cos(SP(i).Angle * Math.PI / 180) < 0 Then
                                        SP(i).X = DS.Staging(Index1).MyWall.X
                                    Else
                                        SP(i).X = DS.Staging(Index1).MyWall.X + W + Offset1
                                    End If

                                Case SupportType.HelicalTieBackAnchor, SupportType.InternalTensionStrut, SupportType.HorizontalBearingPile
                                    If Math.Cos(SP(i).Angle * Math.PI / 180) > 0 Then
                                        SP(i).X = DS.Staging(Index1).MyWall.X
                                    Else
                                        SP(i).X = DS.Staging(Index1).MyWall.X + W + Offset1
                                    End If

                                    If DS.Staging(SP(i).WallIndex).MyWall.UseRT_Wall = True Then

                                        Dim x1, x2 As Double
                                        Dim Yc As Double = SP(i).Z
                                        If DS.Staging(SP(i).WallIndex).RT_Wal.Type = WallTypes.Compound Then Yc = Yc - 0.001

                                        If Inter_ClosedPath_Y(DS.Staging(Index1).RT_Wal.x, DS.Staging(Index1).RT_Wal.y, x1, x2, Yc) = True Then

                                            If Math.Cos(SP(i).Angle * Math.PI / 180) > 0 Then
                                                SP(i).X = x1
                                            Else
                                                SP(i).X = x2
                                            End If
                                        End If

                                    End If

                                Case SupportType.Raker
                                    ' Rakers here use a non-negative cosine, so an angle of
                                    ' exactly 90 degrees stays at the wall X.
                                    If Math.Cos(SP(i).Angle * Math.PI / 180) >= 0 Then
                                        SP(i).X = DS.Staging(Index1).MyWall.X
                                    Else
                                        SP(i).X = DS.Staging(Index1).MyWall.X + W + Offset1
                                    End If

                                Case SupportType.Anchor, SupportType.SoilNail
                                    ' On a single wall, anchors and soil nails always sit on the
                                    ' far face, whatever their angle.
                                    SP(i).X = DS.Staging(Index1).MyWall.X + W + Offset1

                                Case SupportType.Strut
                                    SP(i).X = DS.Staging(Index1).MyWall.X
                                    ' Struts move to the far face only for a strictly negative
                                    ' cosine.
                                    If Ls < 0 Then SP(i).X = DS.Staging(Index1).MyWall.X + W + Offset1

                                Case SupportType.Berm
                                    SP(i).X = DS.Staging(Index1).MyWall.X + (W + Offset1) * 1 / 2

                                Case SupportType.Waler
                                    SP(i).X = DS.Staging(Index1).MyWall.X + (W + Offset1) * 1 / 2

                            End Select

                            If DS.Staging(Index1).MyWall.WallIsInclined = True Then
                                SP(i).X += (DS.Staging(Index1).MyWall.Top - SP(i).Z) * Math.Tan(DS.Staging(Index1).MyWall.BetaWall * Math.PI / 180)
                            End If

                        End If

                        If SP(i).WallIndex >= 0 And SP(i).WallIndexEnd >= 0 Then
                            ' A support spanning two different walls starts at the first wall and
                            ' measures Lfree to the second. Lfix is cleared for piles, rakers and
                            ' struts.
                            If Index1 <> Index2 Then
                                'Check Supports on 2 Larger Walls
                                Dim WS1 As Double = DS.GetWallSection(Index1, P3).GetSectionWidth
                                Dim WS2 As Double = DS.GetWallSection(SP(i).WallIndexEnd, P3).GetSectionWidth

                                j = SP(i).Type
                                Select Case j

                                    Case SupportType.PrestressedPile
                                        SP(i).X = DS.Staging(Index1).MyWall.X
                                        SP(i).Lfix = 0
                                        ' Example: start wall X 0, end wall X 20, WS2 0.6 gives X
                                        ' 0 and Lfree 20.6.
                                        SP(i).Lfree = DS.Staging(SP(i).WallIndexEnd).MyWall.X + WS2 - DS.Staging(Index1).MyWall.X

                                    Case SupportType.Raker, SupportType.Strut
                                        SP(i).X = DS.Staging(Index1).MyWall.X + WS1
                                        SP(i).Lfix = 0
                                        ' Example: start wall X 0, WS1 0.6, end wall X 20 gives X
                                        ' 0.6 and Lfree 19.4.
                                        SP(i).Lfree = DS.Staging(SP(i).WallIndexEnd).MyWall.X - DS.Staging(Index1).MyWall.X - WS1

                                    Case SupportType.Anchor
                                        SP(i).X = DS.Staging(Index1).MyWall.X + Offset1

                                    Case SupportType.Berm

                                    Case SupportType.Waler

                                End Select
                                ' The type test relies on enum order, so it covers only support
                                ' types whose value is not above Strut. After shifting X, Lfree is
                                ' recomputed from the end wall X without its width.
                                If DS.Staging(Index1).MyWall.WallIsInclined = True And SP(i).Type <= SupportType.Strut Then
                                    Dim DZtx = (DS.Staging(Index1).MyWall.Top - SP(i).Z) * Math.Tan(DS.Staging(Index1).MyWall.BetaWall * Math.PI / 180)
                                    SP(i).X += DZtx
                                    SP(i).Lfree = DS.Staging(Index2).MyWall.X - SP(i).X
                                End If
                                ' The end wall's own inclination lengthens Lfree by its shift at
                                ' the support elevation.
                                If DS.Staging(Index2).MyWall.WallIsInclined = True And SP(i).Type <= SupportType.Strut Then
                                    Dim DZtx = (DS.Staging(Index2).MyWall.Top - SP(i).Z) * Math.Tan(DS.Staging(Index2).MyWall.BetaWall * Math.PI / 180)
                                    SP(i).Lfree += DZtx
                                End If
                            End If
                        End If

                        ' This also runs when both indices are equal. When WallIndex exceeds
                        ' WallIndexEnd, the block above has already run, and the values set here
                        ' replace its X, Lfix and Lfree for the types handled.
                        If SP(i).WallIndex >= SP(i).WallIndexEnd And SP(i).WallIndexEnd >= 0 Then
                            'Suporte to the right
                            j = SP(i).Type
                            Select Case j
                                Case SupportType.PrestressedPile
                                    SP(i).X = DS.Staging(Index2).MyWall.X + W2
                                    SP(i).Lfix = 0
                                    ' Widths and offset come from wall sections 0 and 1 read at
                                    ' the top. Example: end X 30, W2 0.6, start X 10, W1 0.6,
                                    ' Offset1 0.4 gives Lfree 19.6.
                                    SP(i).Lfree = DS.Staging(Index2).MyWall.X + W2 - DS.Staging(Index1).MyWall.X - W1 - Offset1
                                Case SupportType.Raker
                                    SP(i).X = DS.Staging(Index2).MyWall.X
                                    SP(i).Lfix = 0
                                    SP(i).Lfree = DS.Staging(Index2).MyWall.X - DS.Staging(Index1).MyWall.X - W1 - Offset1
                                Case SupportType.Anchor
                                    SP(i).X = DS.Staging(Index2).MyWall.X
                                Case SupportType.Strut
                                    SP(i).X = DS.Staging(Index2).MyWall.X
                                    SP(i).Lfix = 0
                                    SP(i).Lfree = DS.Staging(Index2).MyWall.X - DS.Staging(Index1).MyWall.X - W1 - Offset1

                                    ' When both walls use RT_Wal, X and Lfree are taken from
                                    ' outline crossings instead, replacing the straight-wall
                                    ' values just set.
                                    If DS.Staging(SP(i).WallIndex).MyWall.UseRT_Wall = True And DS.Staging(SP(i).WallIndexEnd).MyWall.UseRT_Wall = True Then
                                        'Support is between two walls
                                        Dim xArr() As Double
                                        If Inter_ClosedPath_MultiYatX(DS.Staging(SP(i).WallIndex).RT_Wal.x, DS.Staging(SP(i).WallIndex).RT_Wal.y, xArr, SP(i).Z, True) = True Then
                                            If xArr Is Nothing = False Then
                                                SP(i).X = Array_FindMax(xArr) 'Second is bigger one'
                                            End If
                                        End If
                                        If Inter_ClosedPath_MultiYatX(DS.Staging(SP(i).WallIndexEnd).RT_Wal.x, DS.Staging(SP(i).WallIndexEnd).RT_Wal.y, xArr, SP(i).Z, True) = True Then
                                            If xArr Is Nothing = False Then
                                                SP(i).Lfree = Array_FindMin(xArr) - SP(i).X
                                            End If
                                        End If
                                    End If
                                Case SupportType.Berm
                                Case SupportType.Waler
                                Case SupportType.Spring
                                Case SupportType.SoilNail
                            End Select
                            ' Inclination of the end wall moves X and Lfree by the same amount.
                            If DS.Staging(Index2).MyWall.WallIsInclined = True And SP(i).Type <= SupportType.Strut Then
                                Dim DZtx = (DS.Staging(Index2).MyWall.Top - SP(i).Z) * Math.Tan(DS.Staging(Index2).MyWall.BetaWall * Math.PI / 180)
                                SP(i).X += DZtx
                                SP(i).Lfree += DZtx
                            End If
                            ' Inclination of the start wall shortens Lfree by its shift at the
                            ' support elevation.
                            If DS.Staging(Index1).MyWall.WallIsInclined = True And SP(i).Type <= SupportType.Strut Then
                                Dim DZtx = (DS.Staging(Index1).MyWall.Top - SP(i).Z) * Math.Tan(DS.Staging(Index1).MyWall.BetaWall * Math.PI / 180)
                                SP(i).Lfree += -DZtx
                            End If

                        End If
                    End If
                End If
            End If

NoWalls:
            ' Every support reaches these checks, whichever branch ran above. Both start from the
            ' X and Lfree just computed.
            CheckSupportCoordinatesWithSlaveWallElements(SP(i), DS.WallElements, P3.WallSections)
            CheckSupportCoordinatesForSoldierPileCut(SP(i), DS, P3)

            Try

                ' Only anchors and prestressed piles with a non-negative connection index are
                ' reattached, after their coordinates are final.
                If (SP(i).Type = SupportType.Anchor Or SP(i).Type = SupportType.PrestressedPile) AndAlso (SP(i).IsConnectedToHeelBlock = True And SP(i).HeelBlockConnectionIndex >= 0) Then
                    DS.HeelBlocks(SP(i).HeelBlockConnectionIndex).ConnectRakerSupportToHeelBlock(SP(i), DS.ProjectInfo)
                End If
            Catch ex As Exception
                ' A failing heel block connection is dropped rather than stopping the loop. The
                ' index resets to 0 with the flag cleared, so later passes skip the link.
                SP(i).IsConnectedToHeelBlock = False
                SP(i).HeelBlockConnectionIndex = 0
                Continue For
            End Try
        Next

        ' Runs once after every support has been updated.
        DS.CheckSupportElementCoordinates()

    End Sub

    ''' <summary>
    ''' Copies each ST1 stage's right surface into the ST2 stage at the same index through
    ''' Copy_Surface. ST2 must hold at least as many stages as ST1.
    ''' </summary>
    Public Sub CopyStageSurfaceRightSideToLeft(ByRef ST1 As List(Of Stage), ByRef ST2 As List(Of Stage))
        Dim i As Integer
        For i = 0 To ST1.Count - 1
            'Right Side is ST1, Left Side is ST2
            Copy_Surface(ST1(i).SurfaceR, ST2(i).SurfaceL)
        Next
    End Sub
    ''' <summary>
    ''' Mirror of the routine above: each ST1 left surface goes into ST2's right surface at the same
    ''' index.
    ''' </summary>
    Public Sub CopyStageSurfaceLeftSideToRight(ByRef ST1 As List(Of Stage), ByRef ST2 As List(Of Stage))
        Dim i As Integer
        For i = 0 To ST1.Count - 1
            'Right Side is ST1, Left Side is ST2
            Copy_Surface(ST1(i).SurfaceL, ST2(i).SurfaceR)
        Next
    End Sub
    ''' <summary>
    ''' For each stage, ST2's excavation water level is set to ST1's water level, and its separate
    ''' center water elevation is switched off.
    ''' </summary>
    Public Sub PassLeftZSideWaterToRightZexc(ByRef ST1 As List(Of Stage), ByRef ST2 As List(Of Stage))
        Dim i As Integer
        For i = 0 To ST1.Count - 1
            'Left Side is ST1, Right Side is ST2
            ST2(i).Water.Zexc = ST1(i).Water.Z
            ST2(i).UseDifferentCenterWaterEL = False
        Next
    End Sub

    ''' <summary>
    ''' Adjusts a support for a soldier pile wall whose section is wider than its beam. It acts only
    ''' when TrimWall reports true for the wall section that the support's start wall maps to
    ''' through MyWallIndex.
    ''' </summary>
    Public Sub CheckSupportCoordinatesForSoldierPileCut(ByRef S As Support, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

        If TrimWall(P3.WallSections(DS.Staging(S.WallIndex).MyWall.MyWallIndex), P3.GeneralInfo) = False Then
            Exit Sub
        End If

        Dim DX As Double
        With DS.GetWallSection(S.WallIndex, P3)
            ' Both sides are rounded to three decimals, so tiny width differences are ignored. DX
            ' is half the gap. Example: W 0.9, beam D 0.6 with ConvDX 1 gives DX 0.15.
            If Math.Round(.W, 3) > Math.Round(.Beam.D * DS.ProjectInfo.ConvDX, 3) Then
                DX = (.W - .Beam.D * DS.ProjectInfo.ConvDX) / 2
                ' Applies to types with enum value up to Strut, plus springs.
                If S.Type <= SupportType.Strut Or S.Type = SupportType.Spring Then
                    Dim A = S.Angle * Math.PI / 180

                    If DS.UseRT_Wall(S.WallIndex) = False Then

                        ' Slave supports leave the whole routine here, before any Lfree change
                        ' below.
                        If S.IsSlave Then Exit Sub

                        If S.Type = SupportType.PrestressedPile Then
                            ' Cosine divided by its absolute value is plus or minus 1, so X moves
                            ' by DX toward the angle's side. Prestressed piles move the opposite
                            ' way.
                            S.X += -DX * Math.Cos(A) / Math.Abs(Math.Cos(A))
                        Else
                            S.X += DX * Math.Cos(A) / Math.Abs(Math.Cos(A))
                        End If

                    End If

                    ' Pile, raker and strut supports spanning to a different end wall without
                    ' RT_Wal get Lfree corrected by the start wall's DX.
                    If DS.UseRightWall = True Then
                        If S.Type = SupportType.PrestressedPile Or S.Type = SupportType.Raker Or S.Type = SupportType.Strut Then
                            If S.WallIndexEnd >= 0 And S.WallIndexEnd <> S.WallIndex Then
                                If DS.UseRT_Wall(S.WallIndexEnd) = False Then
                                    If S.Type = SupportType.PrestressedPile Then
                                        ' Prestressed piles lose DX from Lfree, while rakers and
                                        ' struts gain it, matching the opposite X shifts above.
                                        S.Lfree += -DX
                                    Else
                                        S.Lfree += DX
                                    End If

                                    ' An unreinforced pile end wall adds its own half gap as well.
                                    ' DX is overwritten with the end wall's value. Example: end W
                                    ' 1.0, D 0.6 adds 0.2.
                                    If DS.GetWallSection(S.WallIndexEnd, P3).WallType = PileWallType.Pile AndAlso DS.GetWallSection(S.WallIndexEnd, P3).UseReinforcement <> True AndAlso S.IsSlave = False Then
                                        With DS.GetWallSection(S.WallIndexEnd, P3)
                                            If Math.Round(.W, 3) > Math.Round(.Beam.D * DS.ProjectInfo.ConvDX, 3) Then
                                                DX = (.W - .Beam.D * DS.ProjectInfo.ConvDX) / 2
                                                S.Lfree += DX
                                            End If
                                        End With
                                    End If

                                Else
                                    'Left Side...
                                    DX = DX
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End With

    End Sub

End Module
