Imports HelixPile.MODgraphs
Imports HelixPile.MOD_NodeClass
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_Struts
Imports MathNet.Numerics
Imports DeepEx
Imports HelixPile.MODprojectInfo
Imports System.Math
Imports System.Drawing
Imports HelixPile.MOD_Struts3D
Imports HelixPile.MOD_WallPerimeters
Imports HelixPile.MOD_SteelConnectionInstance
Imports HelixPile.ModMain
Imports HelixPile.MOD_Perimeters3D
Imports HelixPile.MOD_Anchors3D
Imports HelixPile.MOD_Wales3D
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Tiebacks
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_Concrete
Imports HelixPile.MOD_Draw2DPlan
Imports HelixPile.MOD_RT_WALL

Partial Module MOD_3D_ProjectDraw


    Partial Public Class ProjectPlanDraw
        ''' <summary>
        ''' Draws the plan symbol of each waler-to-waler connection, meaning connections whose strut
        ''' tag is looked up among wale segments, for the selection mode chosen by OptShowAll and
        ''' OptShowZoomExtends.
        ''' </summary>
        Public Shared Sub DrawPlan_ConnectionsWalerToWaler(ByRef g As System.Drawing.Graphics, ByRef MyN As Integer, ByRef CL As List(Of SteelConnectionInstance), ByRef WS As List(Of WaleSegment), ByRef MyG As GraphSetting, ByRef Xo As Double, ByRef Yo As Double, ByRef OptShowAll As Boolean, ByRef Zlowest As Double, ByRef OptDrawBlackWhite As Boolean, ByRef Frame3DisCalculated As Boolean, ByRef P3 As Project3D_Deep, ByVal OptShowZoomExtends As Boolean)
            ' Nothing to draw for an empty list. The zoom-extents branch reads P3's lists rather
            ' than CL, so it is skipped too.
            If CL.Count = 0 Then Exit Sub
            ' The results flag is read once and handed unchanged to every DrawConnectionPlan call
            ' below.
            Dim OPTdrawResults As Boolean = ModMain.DrawMyResults(25)
            ' Any exception ends the whole loop silently, so connections after the failing one are
            ' not drawn.
            Try
                ' Show-all still requires both segments to resolve and be active at stage MyN, but
                ' applies no elevation filter.
                If OptShowAll Then
                    For Each CL_Instance In CL
                        ' Type 1 is the only case handled. Both WALER_TAG and STRUT_TAG are
                        ' resolved in the wale segment list WS.
                        If CL_Instance.STRUT_TAG_TYPE = 1 Then
                            Dim strW As WaleSegment = WaleSegment.ReturnFromTag(WS, CL_Instance.WALER_TAG)
                            Dim strS As WaleSegment = WaleSegment.ReturnFromTag(WS, CL_Instance.STRUT_TAG)
                            ' A tag with no matching wale segment skips that connection instead of
                            ' failing.
                            If strW Is Nothing Or strS Is Nothing Then Continue For
                            Dim strW_Active As Boolean = strW.ReturnIsActive(MyN)
                            Dim strS_active As Boolean = strS.ReturnIsActive(MyN)
                            ' `And` does not short-circuit, so both activity lookups run even when
                            ' the first is False.
                            If strW_Active And strS_active Then
                                Dim drawPhysicalConnection As Boolean = True
                                SteelConnectionDraw.DrawConnectionPlan(CL_Instance, drawPhysicalConnection, g, MyG, Xo, Yo, MyN, OPTdrawResults, Frame3DisCalculated)
                            End If
                        End If
                    Next
                Else
                    ' Zoom-extents draws every type-1 entry whose index is in
                    ' P3.SteelConnectionsVisible, without resolving segments or checking activity
                    ' or elevation.
                    If OptShowZoomExtends Then
                        For Each i In P3.SteelConnectionsVisible
                            Dim conn = P3.SteelConnections(i)
                            If conn.STRUT_TAG_TYPE = 1 Then
                                Dim drawPhysicalConnection As Boolean = True
                                SteelConnectionDraw.DrawConnectionPlan(conn, drawPhysicalConnection, g, MyG, Xo, Yo, MyN, OPTdrawResults, Frame3DisCalculated)
                            End If
                        Next
                    Else
                        ' Height of the band above Zlowest that counts as the current viewing
                        ' level.
                        Dim ViewingHeight As Double = P3.ViewingHeight
                        For Each CL_Instance In CL
                            If CL_Instance.STRUT_TAG_TYPE = 1 Then
                                Dim strW As WaleSegment = WaleSegment.ReturnFromTag(WS, CL_Instance.WALER_TAG)
                                Dim strS As WaleSegment = WaleSegment.ReturnFromTag(WS, CL_Instance.STRUT_TAG)
                                If strW Is Nothing Or strS Is Nothing Then Continue For
                                Dim strW_Active As Boolean = strW.ReturnIsActive(MyN)
                                Dim strS_active As Boolean = strS.ReturnIsActive(MyN)
                                If strW_Active And strS_active Then
                                    ' Only the waler segment's Z is tested against the band; the
                                    ' strut segment's elevation is not checked.
                                    If Mod_Math.VAL_IsWithinTolerance(strW.Z, Zlowest, ViewingHeight) Then
                                        Dim drawPhysicalConnection As Boolean = True
                                        SteelConnectionDraw.DrawConnectionPlan(CL_Instance, drawPhysicalConnection, g, MyG, Xo, Yo, MyN, OPTdrawResults, Frame3DisCalculated)
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Catch myEX As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Draws 3D struts in plan. It calls each strut's own DrawPlan with the same drawing
        ''' context and differs only in which struts it selects.
        ''' </summary>
        Public Shared Sub DrawPlan_3DStruts(ByRef g As System.Drawing.Graphics, ByRef MyN As Integer, ByRef STR3D As List(Of Strut3DD), ByRef NN As List(Of NODE), ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef MyHeight As Integer, ByRef MyWidth As Integer, ByRef Xo As Double, ByRef Yo As Double, ByRef SCLP As Double, ByRef SCL As Double, ByRef WLS As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef PER As List(Of Perimeter3D), ByRef NV As List(Of NODE_VAR), ByRef OptShowAll As Boolean, ByRef Zlowest As Double, ByRef MyDrawResults() As Boolean, ByRef OptDrawBlackWhite As Boolean, ByRef OptShowName As Boolean, ByRef OptShowSTRsec As Boolean, ByRef P3 As Project3D_Deep, ByVal OptShowOnlyInLimits As Boolean)
            Dim PL_N As Double
            Dim i As Integer
            ' Used only by the elevation-filtered branch.
            Dim ViewingHeight As Double = P3.ViewingHeight
            If OptShowAll Then
                Try
                    ' Show-all draws every strut with no activity or elevation test. One exception
                    ' stops the remaining struts.
                    For i = 0 To STR3D.Count - 1
                        STR3D(i).DrawPlan(MyN, PL_N, g, NN, MyG, MyI, MyHeight, MyWidth, Xo, Yo, SCLP, SCL, PL_N, 0R, True, WLS, WP, PER, NV, MyDrawResults, OptDrawBlackWhite, OptShowName, OptShowSTRsec, P3)
                    Next
                Catch ex As Exception

                End Try
            Else
                ' Only-in-limits walks the precomputed P3.Struts3Dvisible indices. This branch has
                ' no Try, so an exception propagates to the caller.
                If OptShowOnlyInLimits Then
                    For i = 0 To P3.Struts3Dvisible.Count - 1
                        Dim STR3D_i = STR3D(P3.Struts3Dvisible(i))
                        ' Clamps the stage to the last stored activity entry. With IsActive upper
                        ' bound 5 and MyN = 8, n = 5, so later stages reuse the last known state.
                        Dim n As Integer = Min(MyN, STR3D_i.IsActive.GetUpperBound(0))
                        If STR3D_i.IsActive(n) Then
                            STR3D_i.DrawPlan(MyN, PL_N, g, NN, MyG, MyI, MyHeight, MyWidth, Xo, Yo, SCLP, SCL, PL_N, 0R, True, WLS, WP, PER, NV, MyDrawResults, OptDrawBlackWhite, OptShowName, OptShowSTRsec, P3)
                        End If
                    Next
                Else
                    Try
                        For i = 0 To STR3D.Count - 1
                            ' Same stage clamp as the visible-list branch.
                            Dim n As Integer = System.Math.Min(MyN, STR3D(i).IsActive.GetUpperBound(0))
                            If STR3D(i).IsActive(n) Then
                                ' The elevation test is delegated to the strut, which also
                                ' receives the wale and strut lists.
                                If STR3D(i).IsWithinElevation(WLS, Zlowest, ViewingHeight, STR3D) Then
                                    STR3D(i).DrawPlan(MyN, PL_N, g, NN, MyG, MyI, MyHeight, MyWidth, Xo, Yo, SCLP, SCL, PL_N, 0R, True, WLS, WP, PER, NV, MyDrawResults, OptDrawBlackWhite, OptShowName, OptShowSTRsec, P3)
                                End If
                            End If
                        Next
                    Catch ex As Exception

                    End Try
                End If

            End If
        End Sub

        Public Shared Sub DrawPlan_3DAnchors(ByRef g As System.Drawing.Graphics, ByRef MyN As Integer, ByRef MySP As List(Of Anchor3D), ByRef MyTBS() As Tieback, ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef WS As List(Of WaleSegment), ByRef NN As List(Of NODE), ByRef MyStage As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef NV As List(Of NODE_VAR), ByRef MyDrawResults() As Boolean, ByRef OptShowAll As Boolean, ByRef Zlowest As Double, ByRef P3 As Project3D_Deep, ByRef OptShowZoomExtends As Boolean)

            Dim i As Integer
            Dim j As Integer
            Dim n As Integer
            Dim maxN As Integer
            Dim B As Integer
            Dim iSeg As Integer
            Dim PER_INDEX As Integer
            Dim DS_INDEX As Integer
            Dim WP_INDEX As Integer
            Dim SP_INDEX As Integer
            Dim L As Double
            Dim S As Double
            Dim A As Integer
            Dim M As Integer
            Dim ii As Integer
            Dim TB_INDEX As Integer
            Dim n1 As Integer
            Dim n2 As Integer
            Dim X0W1() As Double
            Dim Y0W1() As Double
            Dim S0W1() As Double
            Dim X0W2() As Double
            Dim Y0W2() As Double
            Dim S0W2() As Double
            Dim X1() As Double
            Dim Y1() As Double
            Dim X2() As Double
            Dim Y2() As Double
            Dim SL() As Double
            Dim minI As Integer
            Dim ZLayer1() As Double
            Dim ZLayer2() As Double
            Dim kount As Integer
            Dim RF As New Rebar
            Dim NN1A As New NODE(False)
            Dim NN1B As New NODE(False)
            Dim NN2A As New NODE(False)
            Dim NN2B As New NODE(False)
            Dim ActiveIndex As Integer
            ' Half-height of the elevation window used when OptShowAll is off.
            Dim ViewingHeight As Double = P3.ViewingHeight
            ' Outer guard; each anchor also has its own Try, so a bad anchor normally does not
            ' stop the others.
            Try
                ' A VB For evaluates its end value once, so later reuse of maxN inside the loop
                ' does not change the number of anchors visited.
                maxN = MySP.Count - 1
                If OptShowZoomExtends Then
                    ' Zoom-extents draws only anchors listed in P3.Anchors3DVisible, each once at
                    ' repeat index 0.
                    For Each kvp In P3.Anchors3DVisible
                        Dim ANX = P3.Anchors3D(kvp)
                        ' Clamps the stage to the IsActive array length, as for struts.
                        ActiveIndex = Min(MyN, ANX.IsActive.GetUpperBound(0))
                        If ANX.IsActive(ActiveIndex) Then
                            ANX.DrawPlan(g, MyTBS, DS, NN, 0, WS, MyN, Xo, Yo, MyG, MyI, ActiveIndex, MyDrawResults, WP, P3)
                        End If
                    Next
                Else
                    For i = 0 To maxN
                        ' Activity comes from SupportIsActive, which is given the wall perimeters,
                        ' wale segments and design sections.
                        If MySP(i).SupportIsActive(MyN, WP, WS, DS) Then
                            ' OrElse skips the elevation test entirely when OptShowAll is set.
                            If OptShowAll OrElse VAL_IsWithinTolerance(MySP(i).X_START.Z, Zlowest, ViewingHeight) Then
                                Try
                                    ' Two-wale auto anchors spanning two different perimeters are
                                    ' drawn as lines between matching points on both perimeters
                                    ' instead of as single anchors.
                                    If MySP(i).UseWale1 And MySP(i).UseWale2 And MySP(i).AutoGEN Then
                                        'Draw distribution between connection access stresses

                                        If MySP(i).WS_Index1 <> MySP(i).WS_Index2 AndAlso (WS(MySP(i).WS_Index1).UseWallSegment And WS(MySP(i).WS_Index2).UseWallSegment) Then
                                            ' Both wall perimeters must be perimeter-only and
                                            ' belong to different 3D perimeters; otherwise control
                                            ' falls through to the single-wale logic below.
                                            If WP(WS(MySP(i).WS_Index1).WP_Index).UsePerimeterOnly And WP(WS(MySP(i).WS_Index2).WP_Index).UsePerimeterOnly Then
                                                If WP(WS(MySP(i).WS_Index1).WP_Index).PER_Index <> WP(WS(MySP(i).WS_Index2).WP_Index).PER_Index Then
                                                    ' Converts each 3D perimeter into planar point lists
                                                    ' for stage MyN, using NV for variable nodes.
                                                    PassPerimeter3D_ToPoints(MyN, P3.Perimeters3D(WP(WS(MySP(i).WS_Index1).WP_Index).PER_Index), NN, NV, X0W1, Y0W1, S0W1)
                                                    PassPerimeter3D_ToPoints(MyN, P3.Perimeters3D(WP(WS(MySP(i).WS_Index2).WP_Index).PER_Index), NN, NV, X0W2, Y0W2, S0W2)
                                                    WP_INDEX = WS(MySP(i).WS_Index1).WP_Index
                                                    DS_INDEX = WP(WP_INDEX).DS_Index
                                                    SP_INDEX = WS(MySP(i).WS_Index1).SP_Index
                                                    ' The line thickness is the strand diameter times
                                                    ' the strand count of the anchor's tieback.
                                                    RF.D = P3.Tiebacks(MySP(i).TB_Index).Dstrand * P3.Tiebacks(MySP(i).TB_Index).Nstrands
                                                    ' A missing design section or support makes the
                                                    ' lookup throw; spacing then defaults to 1.
                                                    Try
                                                        S = DS(DS_INDEX).Supports(SP_INDEX).S
                                                    Catch ex_err As Exception
                                                        S = 1
                                                    End Try
                                                    minI = X0W1.GetUpperBound(0)
                                                    maxN = Y0W1.GetUpperBound(0)
                                                    '          Arrange X0W and Y0W
                                                    Find_PathIntervalPoints(X0W1, Y0W1, MySP(i).Xoff1, S, X1, Y1, SL, False)
                                                    Find_PathIntervalPoints(X0W2, Y0W2, MySP(i).Xoff2, S, X2, Y2, SL, True)
                                                    ReDim ZLayer1(X1.GetUpperBound(0))
                                                    ReDim ZLayer2(X2.GetUpperBound(0))
                                                    ' Pairs are formed up to the shorter list. With 6
                                                    ' points on the first path (upper bound 5) and 4 on
                                                    ' the second (upper bound 3), M = 3 and four lines
                                                    ' are drawn.
                                                    M = Min(X1.GetUpperBound(0), X2.GetUpperBound(0))
                                                    For ii = 0 To M
                                                        ZLayer1(ii) = WS(MySP(i).WS_Index1).Z
                                                        ZLayer2(ii) = WS(MySP(i).WS_Index2).Z
                                                        Draw_Reinforcement(g, MyG, RF, X1(ii), X2(ii), Y1(ii), Y2(ii), 0, 0, 0, Xo, Yo, MyI.UnitSystem, MyI)
                                                    Next
                                                    ' Skips the single-wale drawing below for this
                                                    ' anchor.
                                                    Continue For
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' Auto anchors on wale 1 repeat along it. This also covers
                                    ' two-wale anchors that failed the perimeter conditions above.
                                    If MySP(i).UseWale1 And MySP(i).AutoGEN Then
                                        If WS(MySP(i).WS_Index1).UseWallSegment = False Then
                                            n1 = WS(MySP(i).WS_Index1).N1
                                            n2 = WS(MySP(i).WS_Index1).N2
                                            ' Usable length is the planar length of wale segment 1
                                            ' minus the start offset Xoff1.
                                            L = Math.Sqrt((NN(n2).X - NN(n1).X) ^ 2 + (NN(n2).Y - NN(n1).Y) ^ 2) - MySP(i).Xoff1
                                            WP_INDEX = WS(MySP(i).WS_Index1).WP_Index
                                            DS_INDEX = WP(WP_INDEX).DS_Index
                                            SP_INDEX = WS(MySP(i).WS_Index1).SP_Index
                                            ' Repeats are computed only for support type 0 with a
                                            ' valid support index; otherwise a single anchor is
                                            ' drawn.
                                            If SP_INDEX >= 0 AndAlso DS(DS_INDEX).Supports(SP_INDEX).Type = 0 Then
                                                S = DS(DS_INDEX).Supports(SP_INDEX).S
                                                A = 0
                                                ' A zero spacing makes CInt throw, and the
                                                ' per-anchor Try then skips this anchor.
                                                B = CInt(L / S)
                                                ' Removes a last anchor that would land at or past
                                                ' the end. For L = 11 and S = 4, CInt gives 3 and 12
                                                ' >= 11 drops it to 2. For L = 10 and S = 3, B stays
                                                ' 3.
                                                If B * S >= L Then B = B - 1
                                                If MySP(i).UseNode2 And MySP(i).UseWale2 Then
                                                    n1 = WS(MySP(i).WS_Index2).N1
                                                    n2 = WS(MySP(i).WS_Index2).N2
                                                    ' Count that fits along wale 2 after its offset.
                                                    ' Length 8, Xoff2 = 0 and S = 3 give CInt(1.67) = 2,
                                                    ' and B is capped to it.
                                                    kount = CInt((Math.Sqrt((NN(n2).X - NN(n1).X) ^ 2 + (NN(n2).Y - NN(n1).Y) ^ 2) - MySP(i).Xoff2) / S - 1)
                                                    B = Min(B, kount)
                                                End If
                                            Else
                                                A = 0
                                                B = 0
                                            End If

                                            ' The clamps keep the range non-negative, for example
                                            ' when wale 2 is shorter than Xoff2 + S and kount goes
                                            ' negative.
                                            A = Max(A, 0)
                                            B = Max(B, 0)

                                            TB_INDEX = MySP(i).TB_Index

                                            ActiveIndex = Min(MyN, MySP(i).IsActive.GetUpperBound(0))

                                            ' Each n is one repeat index; the anchor's DrawPlan
                                            ' places it along the wale.
                                            For n = A To B
                                                MySP(i).DrawPlan(g, MyTBS, DS, NN, n, WS, MyN, Xo, Yo, MyG, MyI, ActiveIndex, MyDrawResults, WP, P3)
                                            Next
                                        Else

                                            Try
                                                ' maxN is reused here as the wale 1 segment index.
                                                maxN = MySP(i).WS_Index1
                                                WP_INDEX = WS(maxN).WP_Index
                                                ' For wall-segment wales, each segment of the wall
                                                ' perimeter gets its own row of repeats.
                                                For iSeg = 0 To WP(WP_INDEX).SEGS.Count - 1
                                                    n1 = WP(WP_INDEX).SEGS(iSeg).N1
                                                    n2 = WP(WP_INDEX).SEGS(iSeg).N2
                                                    ' Variable endpoints take X/Y from NV and Z from the
                                                    ' wale, because NV carries no elevation here.
                                                    If WP(WP_INDEX).SEGS(iSeg).IsVar1 = False Then
                                                        NN1A = NN(n1)
                                                    Else
                                                        NN1A.X = NV(n1).X
                                                        NN1A.Y = NV(n1).Y
                                                        NN1A.Z = WS(maxN).Z
                                                    End If
                                                    If WP(WP_INDEX).SEGS(iSeg).IsVar2 = False Then
                                                        NN1B = NN(n2)
                                                    Else
                                                        NN1B.X = NV(n2).X
                                                        NN1B.Y = NV(n2).Y
                                                        NN1B.Z = WS(maxN).Z
                                                    End If
                                                    ' Xoff1 is subtracted for every segment, so each
                                                    ' segment starts its repeats at the same offset.
                                                    L = Math.Sqrt((NN1B.X - NN1A.X) ^ 2 + (NN1B.Y - NN1A.Y) ^ 2) - MySP(i).Xoff1
                                                    WP_INDEX = WS(maxN).WP_Index
                                                    DS_INDEX = WP(WP_INDEX).DS_Index
                                                    SP_INDEX = WS(maxN).SP_Index
                                                    If SP_INDEX >= 0 AndAlso DS(DS_INDEX).Supports(SP_INDEX).Type = 0 Then
                                                        S = DS(DS_INDEX).Supports(SP_INDEX).S
                                                        A = 0
                                                        B = CInt(L / S)
                                                        ' Same end-trim rule as above, per segment.
                                                        If B * S >= L Then B = B - 1
                                                        If MySP(i).UseNode2 And MySP(i).UseWale2 Then
                                                            n1 = WS(MySP(i).WS_Index2).N1
                                                            n2 = WS(MySP(i).WS_Index2).N2

                                                            ' The endpoints for wale 2 are chosen with the IsVar
                                                            ' flags of the current wale 1 perimeter segment.
                                                            If WP(WP_INDEX).SEGS(iSeg).IsVar1 = False Then
                                                                NN2A = NN(n1)
                                                            Else
                                                                NN2A.X = NV(n1).X
                                                                NN2A.Y = NV(n1).Y
                                                                NN2A.Z = WS(MySP(i).WS_Index2).Z
                                                            End If

                                                            If WP(WP_INDEX).SEGS(iSeg).IsVar2 = False Then
                                                                NN2B = NN(n2)
                                                            Else
                                                                NN2B.X = NV(n2).X
                                                                NN2B.Y = NV(n2).Y
                                                                NN2B.Z = WS(MySP(i).WS_Index2).Z
                                                            End If
                                                            ' Caps the per-segment count by what fits along wale
                                                            ' 2, as in the plain wale case.
                                                            kount = CInt((Math.Sqrt((NN2B.X - NN2A.X) ^ 2 + (NN2B.Y - NN2A.Y) ^ 2) - MySP(i).Xoff2) / S - 1)
                                                            B = Min(B, kount)
                                                        End If
                                                    Else
                                                        A = 0
                                                        B = 0
                                                    End If

                                                    A = Max(A, 0)
                                                    B = Max(B, 0)

                                                    TB_INDEX = MySP(i).TB_Index
                                                    ' Repeat indices are drawn against this segment's
                                                    ' endpoints rather than the wale node list.
                                                    For j = A To B

                                                        MySP(i).DrawPlan_Single(g, MyTBS, DS, NN1A, NN1B, j, WS, MyN, Xo, Yo, MyG, MyI, P3)
                                                    Next
                                                Next
                                            Catch exKK As Exception

                                            End Try
                                        End If
                                    Else
                                        ' Non-generated anchors are drawn once at repeat index 0.
                                        ActiveIndex = Min(MyN, MySP(i).IsActive.GetUpperBound(0))
                                        MySP(i).DrawPlan(g, MyTBS, DS, NN, 0, WS, MyN, Xo, Yo, MyG, MyI, ActiveIndex, MyDrawResults, WP, P3)
                                    End If

                                Catch ex As Exception

                                End Try
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' Draws the zigzag flange bracing between the two members of a braced double strut.
        ''' NN1A→NN1B is the first member line and NN2A is the start of the second.
        ''' </summary>
        Public Shared Sub DrawPlan_StrutFlangeBracesDoubleStrut(ByRef g As System.Drawing.Graphics, ByRef ST As Strut, Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, ByRef SCLP As Double, ByRef SCL As Double, ByRef NN1A As NODE, ByRef NN1B As NODE, ByRef NN2A As NODE, ByRef NN2B As NODE)

            Dim Y0 As Double, X0 As Double
            Dim DX As Double, DY As Double
            Dim X1 As Double, Y1 As Double
            Dim X2 As Double, Y2 As Double
            Dim i As Integer
            Dim PIX1 As Point, PIX2 As Point
            ' On any error control jumps to errH, which only disposes the pen.
            On Error GoTo errH
            If ST.IsDoubleMember = False Then Exit Sub
            If ST.FlangeIsBraced = False Then Exit Sub

            ' Pen width is a quarter of the flange width scaled by SCL, but never below 1 pixel.
            Dim wPEN As Single = Math.Max(0.25 * ST.BM.bf * SCL, 1)
            ' Number of bays is the member length over Lb, rounded. Length 12 with Lb 3 gives 4
            ' bays.
            Dim N_BRACES As Integer = CInt(Math.Sqrt((NN1A.X - NN1B.X) ^ 2 + (NN1A.Y - NN1B.Y) ^ 2) / ST.Lb)
            ' COSa and SINa are the X and Y step of one bay along the first member, not unit
            ' direction values.
            Dim COSa As Double = (NN1B.X - NN1A.X) / N_BRACES
            Dim SINa As Double = (NN1B.Y - NN1A.Y) / N_BRACES
            X0 = NN1A.X
            Y0 = NN1A.Y
            ' Points on the second member start half a bay in, so each bay forms a V. With 4 bays
            ' of 3, those points sit at 1.5, 4.5, 7.5 and 10.5 from NN2A.
            Dim X1b As Double = NN2A.X + COSa / 2
            Dim Y1b As Double = NN2A.Y + SINa / 2
            Dim MPEN As New Pen(Color.DarkOrange, wPEN)
            For i = 0 To N_BRACES - 1
                ' World to pixel: X is offset from MyG.Xmin and Y is measured down from MyG.Ymax,
                ' because screen Y grows downward.
                PIX1.X = CInt(Xo + (X0 - MyG.Xmin) * SCLP)
                PIX1.Y = CInt(Yo + (MyG.Ymax - Y0) * SCLP)
                PIX2.X = CInt(Xo + (X1b - MyG.Xmin) * SCLP)
                PIX2.Y = CInt(Yo + (MyG.Ymax - Y1b) * SCLP)
                ' First leg of the bay, from the first member to the midpoint on the second.
                g.DrawLine(MPEN, PIX1, PIX2)
                X0 += COSa
                Y0 += SINa
                PIX1.X = CInt(Xo + (X0 - MyG.Xmin) * SCLP)
                PIX1.Y = CInt(Yo + (MyG.Ymax - Y0) * SCLP)
                ' Second leg returns to the next point on the first member, completing the zigzag.
                g.DrawLine(MPEN, PIX2, PIX1)
                X1b += COSa
                Y1b += SINa
            Next

errH:
        ' Reached on both normal completion and error. The Nothing check covers errors raised
        ' before the pen was created.
        If MPEN IsNot Nothing Then MPEN.Dispose()
        End Sub

    End Class
End Module
