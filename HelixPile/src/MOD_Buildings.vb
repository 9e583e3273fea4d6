' Draws buildings on a 2D view and works out the self-weight of building walls, beams, columns and
' floors, each weight being zero when the item is inactive. It tests whether a building's
' footprint reaches an analysis section, writes and reads section properties as delimited text,
' and converts section and material values between unit systems. It also finds the Y range covered
' by footings or supports for 3D limits. The section reader only works on text laid out in exactly
' the field order the writer produces, and it advances the caller's position so records can be
' read one after another.
Partial Module MOD_Buildings
Public Sub Draw_Buildings2D(ByRef MyN As Integer, ByRef g As System.Drawing.Graphics, ByRef B As List(Of Building), ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Zo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Ysection As Double, ByRef ShowALL As Boolean, ByRef Viewwidth As Double, ByRef Xwall As Double, ByRef THETAdeg As Double, ByRef DS As DesignSection)
    Dim i As Integer
    Dim nB As Integer = B.Count - 1
    Dim n As Integer
    Dim j As Integer
    Dim Ind() As Integer
    Dim a As Integer
    Dim t As Integer
    Dim c As Integer
    Dim z As Integer
    Dim Y0, X0 As Double
    If nB < 0 Then Exit Sub
    ' Orders indices, not the list itself, by descending Y0 with a pairwise exchange sort, so
    ' buildings are drawn from largest Y0 down; for example Y0 values 2, 5, 3 give the drawing
    ' order 5, 3, 2.
    ReDim Ind(nB)
    For i = 0 To nB
        Ind(i) = i
    Next i
    If nB > 0 Then
        For n = 0 To nB - 1
            For j = n + 1 To nB
                If B(Ind(n)).Y0 < B(Ind(j)).Y0 Then
                    a = Ind(n)
                    Ind(n) = Ind(j)
                    Ind(j) = a
                End If
            Next j
        Next n
    End If
    ' ShowALL draws every active building; otherwise only buildings whose perimeter is crossed by
    ' the section line are drawn, as a cut at that section.
    If ShowALL = True Then
        For n = 0 To nB
            ' An exception from one building is swallowed so the remaining buildings still draw.
            Try
                If B(Ind(n)).IsActive(MyN) = True Then
                    B(Ind(n)).Draw2D(MyN, g, MyG, Xo, Zo, 0, 0, MyI, RAD(THETAdeg), DS)
                End If
            Catch ex As Exception
            End Try
        Next n
    Else
        For n = 0 To nB
            Try
                Dim V As List(Of MitaRen.Vertex) = B(Ind(n)).GeneratePerimeterNodes(False)
                ' Repeats the first vertex so the closing edge of the perimeter is also tested.
                V.Add(V(0).Clone)
                Dim XX1 As Double
                Dim YY1 As Double
                Dim XX2 As Double
                Dim YY2 As Double
                Dim Lext As Double = 1000
                ' Builds a 2000-unit line centred on (Xwall, Ysection) along THETAdeg; with
                ' THETAdeg 0, Xwall 10 and Ysection 5 it runs from (1010, 5) to (-990, 5).
                XX1 = Xwall + Lext * Math.Cos(RAD(THETAdeg))
                YY1 = Ysection + Lext * Math.Sin(RAD(THETAdeg))
                XX2 = Xwall - Lext * Math.Cos(RAD(THETAdeg))
                YY2 = Ysection - Lext * Math.Sin(RAD(THETAdeg))
                Dim X1, Y1 As Double
                If Path_Segment_Intersect(V, XX1, YY1, XX2, YY2, X1, Y1) Then
                    B(Ind(n)).Draw2D_AtRotatedSection(MyN, g, MyG, Xo, Zo, Ysection, 0,
                                                  MyI, Xwall, Ysection, THETAdeg, Viewwidth)
                End If
            Catch ex As Exception
            End Try
        Next n
    End If
End Sub
Public Function CALC_BuildingWallWeight(ByRef MyN As Integer, ByRef W As BuildingWall, ByRef IsActive As Boolean) As Double
    Dim out As Double
    If IsActive = True Then
        ' Weight is plan length times height times density times thickness, reduced by the open
        ' percentage; length 5, H 3, DENS 24, T 0.2 and 25 percent open give 5*3*24*0.2*0.75 = 54.
        ' Inactive walls return the default 0.
        out = Math.Sqrt((W.xb1 - W.xb2) ^ 2 + (W.yb1 - W.yb2) ^ 2) * W.H * W.DENS * W.T * (1 - W.PERcentOpen / 100)
    End If
    Return out
End Function

Public Function CALC_BuildingBeamWeight(ByRef MyN As Integer, ByRef B As BuildingBeam, ByRef IsActive As Boolean) As Double
    Dim out As Double
    If IsActive = True Then
        ' Three-dimensional member length times section area times the material's unit weight g.
        out = Math.Sqrt((B.X1 - B.X2) ^ 2 + (B.Y1 - B.Y2) ^ 2 + (B.Z1 - B.Z2) ^ 2) * B.SEC.A * B.MAT.g
    End If
    Return out
End Function
Public Function CALC_BuildingColumnWeight(ByRef MyN As Integer, ByRef C As BuildingColumn, ByRef IsActive As Boolean)
    Dim out As Double
    If IsActive = True Then
        ' Same length-times-area-times-unit-weight rule, measured from base point to top point.
        out = Math.Sqrt((C.Xb - C.Xt) ^ 2 + (C.Yb - C.Yt) ^ 2 + (C.Zb - C.Zt) ^ 2) * C.SEC.A * C.MAT.g
    End If
    Return out
End Function
Public Function CALC_BuildingFloorWeight(ByRef MyN1 As Integer, ByRef F As Floor, ByRef WDL As Double, ByRef WLL As Double, ByRef IsActive As Boolean) As Double
    Dim out As Double
    If IsActive = True Then
        Dim A, DLi, LLi As Double
        A = Region_Area(F.X, F.Y, True)
        ' Clamps the stage index to the last dead-load entry, so MyN1 = 7 with an upper bound of 3
        ' uses entry 3; the same index is used for LL. WDL and WLL are returned through the
        ' parameters only when active.
        Dim n3 As Integer = Math.Min(MyN1, F.DL.GetUpperBound(0))
        DLi = F.DL(n3)
        LLi = F.LL(n3)
        WDL = A * DLi
        WLL = A * LLi
        out = WDL + WLL
    End If
    Return out
End Function

Public Function BuildingIntersectsDS(ByRef BL As Building, ByRef DS As DesignSection, ByRef Winst As MOD_WallResults.WallResults) As Boolean
    Dim sOut As Boolean
    Dim XX(1) As Double
    Dim YY(1) As Double
    Dim X() As Double
    Dim Y() As Double
    Dim X0 As Double = Winst.x
    Dim Xi As Double
    Dim Yi As Double
    Dim THETA0 As Double = Winst.RES.xAxisRAD
    ' The test line is 2000 units long, centred on the analysis point and running along the
    ' result's x-axis angle.
    XX(0) = X0 - 1000 * Math.Cos(THETA0)
    XX(1) = X0 + 1000 * Math.Cos(THETA0)
    YY(0) = Winst.y - 1000 * Math.Sin(THETA0)
    YY(1) = Winst.y + 1000 * Math.Sin(THETA0)


    Dim Vert As List(Of MitaRen.Vertex) = BL.GeneratePerimeterNodes(False)
    Vert.Add(Vert(0).Clone)
    ' With no edge crossing, the building still counts if its reference point falls in a zone
    ' around the analysis point, sized 15, or 5 when UnitSystem is above 1.
    If Path_Segment_Intersect_List(Vert, XX(0), YY(0), XX(1), YY(1), X, Y) = False Then
        Dim mm As Double = 15
        If DS.ProjectInfo.UnitSystem > 1 Then mm = 5
        If PointIsWithinZone(Winst.x, Winst.y, THETA0, mm, mm, BL.X0, BL.Y0) = False Then '//SEE IF THE POINT OF ANALYSIS intersects the section when extended along the slope stability cut
            sOut = False
        Else
            sOut = True
        End If
        Return sOut
    End If

    ' Crossing points are expressed relative to the analysis point using the section angle, and
    ' the building counts only if their X span overlaps Left to Right; crossings at X 30 to 40
    ' with Right at 25 give False.
    TransformCoordinatesXref(X, Y, X0, Winst.y, DS.AngleFromY, False)

    Dim Xmax As Double = Array_FindMax(X)

    If Array_FindMin(X) > DS.ProjectInfo.Right Then
        sOut = False
    ElseIf Xmax < DS.ProjectInfo.Left Then
        sOut = False
    Else
        sOut = True
    End If
    Return sOut
End Function



Public Sub Section_ToString(ByRef S As Section, ByRef e As String, ByRef DIVS As String)
    ' Writes A, bx, by, IsCircular and r separated by DIVS, ending the record with CRLF.
    e = e & CStr(S.A) & DIVS & CStr(S.bx) & DIVS & CStr(S.by) & DIVS & CStr(S.IsCircular) & DIVS & CStr(S.r) & vbCrLf
End Sub
Public Sub String_ToBuildingSection(ByRef S As Section, ByRef e As String, ByRef n As Integer, ByRef DIVS As String)
    Dim sTemp As String
    Dim i As Integer
    ' Each field runs from n to the next delimiter, and n then moves past it by one character, so
    ' DIVS must be a single character; a missing delimiter makes Substring throw.
    i = e.IndexOf(DIVS, n)
    sTemp = e.Substring(n, i - n)
    S.A = CDbl(sTemp)
    n = n + sTemp.Length + 1

    i = e.IndexOf(DIVS, n)
    sTemp = e.Substring(n, i - n)
    S.bx = CDbl(sTemp)
    n = n + sTemp.Length + 1

    i = e.IndexOf(DIVS, n)
    sTemp = e.Substring(n, i - n)
    S.by = CDbl(sTemp)
    n = n + sTemp.Length + 1

    i = e.IndexOf(DIVS, n)
    sTemp = e.Substring(n, i - n)
    S.IsCircular = CBool(sTemp)
    n = n + sTemp.Length + 1

    i = e.IndexOf(vbCrLf, n)
    sTemp = e.Substring(n, i - n)
    S.r = CDbl(sTemp)
    ' Adds 2 for the CRLF, leaving n at the start of the next record.
    n = n + sTemp.Length + 2
End Sub
Public Sub ModifyUnits_BuildingSection(ByRef S As Section, ByRef U As UnitConversion, ByVal DoRound As Boolean)
    ' Area scales by the length factor squared and dimensions by the length factor; rounding keeps
    ' twice rL decimals for A, bx and by, and rL for r.
    S.A *= (U.L * U.L)
    S.bx *= U.L
    S.by *= U.L
    S.r *= U.L
    If DoRound = True Then
        S.A = Math.Round(S.A, U.rL * 2)
        S.bx = Math.Round(S.bx, U.rL * 2)
        S.by = Math.Round(S.by, U.rL * 2)
        S.r = Math.Round(S.r, U.rL)
    End If
End Sub
Public Sub ModifyUnits_STRMaterial(ByRef M As StructuralMaterial, ByRef U As UnitConversion, ByRef DoROund As Boolean)
    Dim i, N As Integer
    M.E *= U.E
    M.Fc *= U.fc
    ' With no Ft array, single-element arrays are created and Ft(0) is seeded from Fb before Fb is
    ' converted, so it gets the same stress factor in the loop below.
    If M.Ft Is Nothing Then
        ReDim M.Ft(0)
        ReDim M.Fut(0)
        ReDim M.Fta(0)
        ReDim M.TH(0)
        M.Ft(0) = M.Fb
    End If
    M.Fb *= U.fc
    N = M.Ft.GetUpperBound(0)
    For i = 0 To N
        M.Ft(i) *= U.fc
        M.Fut(i) *= U.fc
        M.TH(i) *= U.Dx
    Next
    M.Fv *= U.fc
    ' Unit weight converts as force over length cubed.
    M.g *= (U.F / (U.L ^ 3))

    If DoROund = True Then
        M.E = Math.Round(M.E, U.rE)
        M.Fb = Math.Round(M.Fb, U.rfc)
        M.Fc = Math.Round(M.Fc, U.rfc)
        For i = 0 To N
            M.Ft(i) = Math.Round(M.Ft(i), U.rfc)
            M.Fut(i) = Math.Round(M.Fut(i), U.rfc)
            M.TH(i) = Math.Round(M.TH(i), U.rfc)
        Next
        M.Fv = Math.Round(M.Fv, U.rfc)
        M.g = Math.Round(M.g, U.rg)
    End If
End Sub
Public Sub Find_Ylimits_BuildingFootings(ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallInstance, ByRef SP As List(Of Support), ByRef F1(,) As Footing,
                                         ByRef y1 As Double, ByRef y2 As Double, ByRef SL As SlopeSearch, ByRef ExaminePreviousLimits As Boolean)
    Dim i, j, n1, n2 As Integer
    Dim yy1, yy2 As Double
    Dim DidFindFoot As Boolean = False
    ' L3D_Type 0 uses the wall spacing S centred on the wall Y; any type other than 0 to 3 leaves
    ' both limits at 0.
    If SL.L3D_Type = 0 Then
        yy1 = MyW.Y - MyW.S / 2
        yy2 = MyW.Y + MyW.S / 2
    ElseIf SL.L3D_Type = 1 Then
        yy1 = MyW.Y
        yy2 = MyW.Y
        Try
            n1 = F1.GetUpperBound(0)
            n2 = F1.GetUpperBound(1)
            ' Type 1 widens the range to cover each active footing's y ± By/2, starting from the
            ' wall Y itself; wall Y 0 and a footing at y 2 with By 1 give 0 to 2.5. With no active
            ' footing or on error, it falls back to the S span.
            For i = 0 To n1
                For j = 0 To n2
                    If F1(i, j).IsActive(MyN) = True Then
                        yy1 = Math.Min(yy1, F1(i, j).y - (F1(i, j).By / 2))
                        yy2 = Math.Max(yy2, F1(i, j).y + (F1(i, j).By / 2))
                        DidFindFoot = True
                    End If
                Next j
            Next i
            If DidFindFoot = False Then
                yy1 = MyW.Y - MyW.S / 2
                yy2 = MyW.Y + MyW.S / 2
            End If
        Catch ex As Exception
            yy1 = MyW.Y - MyW.S / 2
            yy2 = MyW.Y + MyW.S / 2
        End Try
    ElseIf SL.L3D_Type = 2 Then
        Dim S As Double = MyW.S
        yy1 = MyW.Y - MyW.S / 2
        yy2 = MyW.Y + MyW.S / 2
        Try
            n1 = SP.Count - 1
            ' An empty support list throws straight to the S-span fallback; otherwise the widest
            ' active support spacing, never less than the wall's S, sets the span.
            If n1 < 0 Then Throw New Exception
            For i = 0 To n1
                If SP(i).IsActive(MyN) = True Then
                    S = Math.Max(S, SP(i).S)
                    DidFindFoot = True
                End If
            Next i
            yy1 = MyW.Y - S / 2
            yy2 = MyW.Y + S / 2
        Catch ex As Exception
            yy1 = MyW.Y - MyW.S / 2
            yy2 = MyW.Y + MyW.S / 2
        End Try
    ElseIf SL.L3D_Type = 3 Then
        ' Type 3 uses fixed offsets from the wall Y, ordered so y1 is never above y2.
        yy1 = MyW.Y + Math.Min(SL.L3D_Ymin, SL.L3D_Yplus)
        yy2 = MyW.Y + Math.Max(SL.L3D_Yplus, SL.L3D_Ymin)
    End If
    ' When ExaminePreviousLimits is set, the incoming y1 and y2 are only widened, which lets
    ' results from several calls be combined.
    If ExaminePreviousLimits = False Then
        y1 = yy1
        y2 = yy2
    Else
        y1 = Math.Min(y1, yy1)
        y2 = Math.Max(y2, yy2)
    End If
End Sub
End Module
