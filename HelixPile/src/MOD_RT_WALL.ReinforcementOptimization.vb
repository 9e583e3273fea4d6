' Sizes concrete reinforcement for a retaining-wall section and writes the chosen rebar sets back
' into the wall objects. It also classifies where a point lies against the wall outline and draws
' the wall. The stem routine cuts two slab sections at critical elevations, loads each with one
' factored case, optimizes it with RCsolver and copies the layers into both R and RSEC. The
' toe/heel routine gathers every calculated design section that uses the same wall and takes
' envelope moments over active stages. It optimizes the toe first, because the heel's bottom layer
' depends on the toe result when both share one rebar set. The point tests and the drawing both
' work on the closed outline held in R.x/R.y.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic

Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Results in MyWres.RES are indexed by (elevation index, stage index), so iCritL/nCritL pick
    ''' the left critical point and iCritR/nCritR the right one.
    ''' </summary>
    Function OptimizeReinforcementBasedOnPoint(ByRef MyWres As WallResults, ByRef DS As DesignSection, ByRef R As RT_Wall, ByRef MyWsec As Wall, ByRef iCritL As Integer, ByRef nCritL As Integer, ByRef iCritR As Integer, ByRef nCritR As Integer, MyR As DEEP_Redesign, ByRef P3 As Project3D_Deep, ByRef RSEC As RT_Wall)
        Dim noO As Boolean = False
        Dim FB As Double
        Dim iL As Integer, iR As Integer
        Dim RL As ConcreteSection
        Dim Ok1 As Boolean
        Dim RR As ConcreteSection
        Dim iL_base As Integer, iR_base As Integer
        Dim SR As Beam_Check
        Dim RL_mat() As BeamLoad
        Dim RR_mat() As BeamLoad
        Dim OkR As Boolean
        Dim FSl() As Double
        Dim FSr() As Double
        Dim RO_L As ConcreteSection
        Dim RO_R As ConcreteSection
        Dim RCobj As RCsolver
        Dim MaxB As Double
        Dim MinB As Double
        Dim cS As Integer

        Dim cap As String
        Dim OkL As Boolean

        '\\crea la sezione a contorno
        cS = 0
        ' RL is the slab cut at the left critical elevation; it is reset to empty layers before
        ' RT_Wall_GetSlabAtZ fills it.
        RL = New ConcreteSection(cS)
        cS = 0
        Dim tp As Integer = 0
        SlabResetReinforcementLayers(RL, cS, tp)
        Dim FC, FY, EC, ES As Double


        FC = P3.Concrete(R.ConcMatIndex).Fc
        FY = P3.RebarSteel(R.ConcSteelIndex).Fb
        EC = P3.Concrete(R.ConcMatIndex).E
        ES = P3.Steel(0).E

        ' The left elevation is offset by 0.001 while the right one is not. The iL and iL_base
        ' values returned here later choose which rebar sets are overwritten.
        Call RT_Wall_GetSlabAtZ(R, MyWres.RES.EL(iCritL) + 0.001, RL, DS.ProjectInfo.UnitSystem, FC, FY, EC, ES, DS.ProjectInfo, iL, iL_base)

        cS = 0
        RR = New ConcreteSection(cS)
        cS = 0
        tp = 0
        SlabResetReinforcementLayers(RR, cS, tp)
        Call RT_Wall_GetSlabAtZ(R, MyWres.RES.EL(iCritR), RR, DS.ProjectInfo.UnitSystem, FC, FY, EC, ES, DS.ProjectInfo, iR, iR_base)


        SR = New Beam_Check
        ReDim RL_mat(0)
        ReDim RR_mat(0)
        RL_mat(0) = New BeamLoad
        RR_mat(0) = New BeamLoad


        ' Each side gets exactly one load case, with the structural factor of safety of its own
        ' critical stage.
        ReDim FSl(0)
        ReDim FSr(0)

        FB = ConcreteCodes(DS.ConcCodeIndex).Fb
        FSl(0) = DS.ReturnWallFS_STR(nCritL)
        FSr(0) = DS.ReturnWallFS_STR(nCritR)

        ' Moments are stored as absolute values, so the optimizer always receives a non-negative
        ' Mx; the axial force keeps its sign.
        RL_mat(0).Mx = System.Math.Abs(MyWres.RES.M(iCritL, nCritL))
        RL_mat(0).P = MyWres.RES.P(iCritL, nCritL)
        RR_mat(0).Mx = System.Math.Abs(MyWres.RES.M(iCritR, nCritR))
        RR_mat(0).P = MyWres.RES.P(iCritR, nCritR)

        SR.Kx = 1
        SR.Ky = 1
        SR.CmX = 1
        SR.CmY = 1
        SR.Cb = 1
        SR.AnA = 90
        SR.AnB = 0
        SR.Lx = 1
        SR.Ly = 0
        SR.Lb = 0
        SR.IncludeWeight = False

        cS = 0
        RO_L = New ConcreteSection(cS)
        cS = 0
        RO_R = New ConcreteSection(cS)
        ' Both working copies start from RL, so the right-side optimization also begins from the
        ' left slab's geometry and layers.
        RL.Copy(RO_L)
        RL.Copy(RO_R)

        RCobj = New RCsolver

        ' Named minimum and maximum bars are refreshed from the rebar catalog, and their diameters
        ' bound the bar search; without a named minimum, MinB stays 0.
        If DS.DEEP_RED.WL_MinBar.Name IsNot Nothing Then
            DS.DEEP_RED.WL_MinBar = RebarFrom(Rebars(), DS.DEEP_RED.WL_MinBar.Name)
            MinB = DS.DEEP_RED.WL_MinBar.D
        End If

        If DS.DEEP_RED.WL_MaxBar.Name IsNot Nothing Then
            DS.DEEP_RED.WL_MaxBar = RebarFrom(Rebars(), DS.DEEP_RED.WL_MaxBar.Name)
            MaxB = DS.DEEP_RED.WL_MaxBar.D
        End If

        ' Without a maximum bar, the largest catalog diameter is used; for example, catalog
        ' diameters 10, 16 and 25 give MaxB = 25.
        If MaxB = 0 Then
            For Each ry As Rebar In Rebars()
                MaxB = System.Math.Max(MaxB, ry.D)
            Next
        End If


        cap = ""

        OkL = False
        OkR = False

        ' The optimizer runs only when the slab was found and the moment is non-zero; a zero
        ' moment leaves OkL False and no set is changed.
        If iL >= 0 Then

            If RL_mat(0).Mx > 0 Then
                cap = "Left side reinforcement at EL. " & System.Math.Round(MyWres.RES.EL(iCritL), 3)
                OkL = RCobj.OptimizeConcreteSection(RO_L, False, ConcreteCodes(DS.ConcCodeIndex), DS.ConcCodeIndex, noO, DS.ProjectInfo, 0, False, FSl, RL_mat, MinB, MaxB, P3.RebarSteel, P3.Concrete, cap, DS.SizeStandard, False, False, 1, -1, -1, False)
            End If
        End If

        If iR_base >= 0 Then

            If RR_mat(0).Mx > 0 Then
                cap = "Right side reinforcement at EL. " & System.Math.Round(MyWres.RES.EL(iCritL), 3)
                OkR = RCobj.OptimizeConcreteSection(RO_R, False, ConcreteCodes(DS.ConcCodeIndex), DS.ConcCodeIndex, noO, DS.ProjectInfo, 0, False, FSr, RR_mat, MinB, MaxB, P3.RebarSteel, P3.Concrete, cap, DS.SizeStandard, False, False, 1, -1, -1, False)
            End If
        End If

        ' A successful left result fills set iL from its top layer. It also fills iL_base from its
        ' bottom layer, but only when the right side failed, so a right-side result takes
        ' precedence for the base set.
        If OkL Then
            Call R.SetReinforcementSetFromReinforcementLayer(iL, RO_L.RStop(0), RO_L.Bf)
            ' RSEC receives R's updated set through clone, keeping the two wall objects in step.
            RSEC.RebarSets(iL) = R.RebarSets(iL).clone

            If OkR = False Then
                Call R.SetReinforcementSetFromReinforcementLayer(iL_base, RO_L.RSbot(0), RO_L.Bf)
                RSEC.RebarSets(iL_base) = R.RebarSets(iL_base).clone

            End If

        End If


        ' A successful right result writes its bottom layer into set iR_base.
        If OkR Then
            Call R.SetReinforcementSetFromReinforcementLayer(iR_base, RO_R.RSbot(0), RO_R.Bf)
            RSEC.RebarSets(iR_base) = R.RebarSets(iR_base).clone

        End If
        Return Ok1

    End Function


    ''' <summary>
    ''' Returns a boxed True when either the toe or the heel optimization succeeded, otherwise
    ''' False.
    ''' </summary>
    Function OptimizeRTheelToeReinforcement(ByRef DS() As DesignSection, ByRef iW As Integer, ByRef dsIndex As Integer, ByRef P3 As Project3D_Deep) As Object
        Dim ot As Object

        ' The parent design section supplies the wall index, the concrete code and the bar limits
        ' for every later step.
        Dim MyparD As Integer = GetMyDSparent(DS, dsIndex)
        Dim myList As New List(Of PairItemSelection)
        Dim Rindex As Integer = DS(MyparD).Staging(iW).MyWall.MyRT_WallIndex
        Dim CC As ConcreteCode = ConcreteCodes(DS(MyparD).ConcCodeIndex)
        Dim R As RT_Wall = P3.RT_WallSections(Rindex)

        ' A section qualifies if it is the parent, links to the parent, or has any wall using the
        ' same RT wall index. Only calculated sections contribute, with one (section, wall) pair
        ' per matching wall.
        For i As Integer = 0 To DS.GetUpperBound(0)
            Dim SamePil As Boolean = False
            If i = MyparD Then
                SamePil = True
            Else
                If DS(i).LinkToDesignSection And DS(i).LinkIndex = MyparD Then
                    SamePil = True
                Else
                    ' The upper bound is used inclusively, so GetNumberOfWalls serves as the last
                    ' wall index.
                    For k As Integer = 0 To DS(i).GetNumberOfWalls
                        If DS(i).Staging(k).MyWall.UseRT_Wall AndAlso DS(i).Staging(k).MyWall.MyRT_WallIndex = Rindex Then
                            SamePil = True
                            Exit For
                        End If
                    Next
                End If
            End If
            If SamePil Then
                If DS(i).IsCalculated Then
                    For k As Integer = 0 To DS(i).GetNumberOfWalls
                        If DS(i).Staging(k).MyWall.UseRT_Wall AndAlso DS(i).Staging(k).MyWall.MyRT_WallIndex = Rindex Then
                            myList.Add(New PairItemSelection With {.Index1 = i, .Index2 = k})
                        End If
                    Next
                End If
            End If
        Next

        ' The envelopes start at 0, so negative moments never raise them, and an empty list leaves
        ' every maximum at 0.
        Dim maxAxialForce As Double = 0
        Dim maxHeelMymentAboveBase As Double = 0
        Dim maxHeelMymentBelowBase As Double = 0
        Dim maxToemoment As Double = 0
        Dim maxHeelFactoredMoment As Double = 0
        ' Only stages whose base wall is active count. Toe and heel moments are scaled by the
        ' stage factor of safety; for example, Mtoe 40 with FS 1.5 gives 60. The factored heel
        ' moment is used as stored.
        For Each ry As PairItemSelection In myList
            Dim DSr As DesignSection = DS(ry.Index1)
            Dim Windex As Integer = ry.Index2
            For sIndex As Integer = 0 To DSr.GetNumberOfStages
                If DSr.Staging(Windex).S(sIndex).BaseWallIsActive Then
                    Dim FS As Double = DSr.ReturnWallFS_STR(sIndex)
                    maxToemoment = Math.Max(maxToemoment, DSr.Staging(Windex).RT_Wal.Mtoe(sIndex) * FS)
                    maxHeelMymentAboveBase = Math.Max(maxHeelMymentAboveBase, DSr.Staging(Windex).RT_Wal.Mheel(sIndex) * FS)
                    maxHeelMymentBelowBase = Math.Max(maxHeelMymentBelowBase, DSr.Staging(Windex).RT_Wal.MheelNoBase(sIndex) * FS)
                    maxHeelFactoredMoment = Math.Max(maxHeelFactoredMoment, DSr.Staging(Windex).RT_Wal.MheelFactoredNoBase(sIndex))
                End If
            Next
        Next

        Dim iToeTOP As Integer = -1
        Dim iToeBOT As Integer = -1
        Dim tp As Integer = -1
        Dim IsFlipped As Boolean
        Dim noO As Boolean
        Dim OkToe As Boolean
        Dim OkHeel As Boolean
        Dim MinB As Double
        Dim MaxB As Double


        ' Same bar-limit refresh as the stem routine, using the parent section's limits.
        If DS(MyparD).DEEP_RED.WL_MinBar.Name IsNot Nothing Then
            DS(MyparD).DEEP_RED.WL_MinBar = RebarFrom(Rebars(), DS(MyparD).DEEP_RED.WL_MinBar.Name)
            MinB = DS(MyparD).DEEP_RED.WL_MinBar.D
        End If

        If DS(MyparD).DEEP_RED.WL_MaxBar.Name IsNot Nothing Then
            DS(MyparD).DEEP_RED.WL_MaxBar = RebarFrom(Rebars(), DS(MyparD).DEEP_RED.WL_MaxBar.Name)
            MaxB = DS(MyparD).DEEP_RED.WL_MaxBar.D
        End If


        If MaxB = 0 Then
            For Each ry As Rebar In Rebars()
                MaxB = Math.Max(MaxB, ry.D)
            Next
        End If


        ' toe---------------
        Dim SlabTOE As New ConcreteSection(0)
        ' ReturnToeSlabSection supplies the section, the indices of the top and bottom rebar sets
        ' it maps to, and whether the section is flipped.
        If R.UseToe Then
            SlabTOE = DS(MyparD).Staging(iW).RT_Wal.ReturnToeSlabSection(DS(dsIndex).ProjectInfo, tp, P3, iToeTOP, iToeBOT, IsFlipped)

            Dim Rmats(0) As BeamLoad
            Rmats(0) = New BeamLoad
            ' The moment is negated, then negated back on a flipped section; maxToemoment 60 gives
            ' Mx = -60 normally and +60 when flipped. FS is 1 because the envelope is already
            ' factored.
            Rmats(0).Mx = -maxToemoment

            If IsFlipped Then
                Rmats(0).Mx *= -1
            End If
            Dim RCobj As New RCsolver
            Dim FS(0) As Double
            FS(0) = 1
            OkToe = RCobj.OptimizeConcreteSection(SlabTOE, False, CC, DS(MyparD).ConcCodeIndex, noO, P3.GeneralInfo, 1, False, FS, Rmats, MinB, MaxB, P3.RebarSteel, P3.Concrete, "Toe reinforcement optimization ", DS(MyparD).SizeStandard, False, False, 1, -1, -1, False)

            ' The toe layers are written to both the staging wall copy and the project wall
            ' section at Rindex, so the two stay consistent.
            If OkToe AndAlso SlabTOE IsNot Nothing Then
                Call DS(MyparD).Staging(iW).RT_Wal.SetReinforcementSetFromReinforcementLayer(iToeTOP, SlabTOE.RStop(0), SlabTOE.Bf)

                Call DS(MyparD).Staging(iW).RT_Wal.SetReinforcementSetFromReinforcementLayer(iToeBOT, SlabTOE.RSbot(0), SlabTOE.Bf)
                Call P3.RT_WallSections(Rindex).SetReinforcementSetFromReinforcementLayer(iToeTOP, SlabTOE.RStop(0), SlabTOE.Bf)

                Call P3.RT_WallSections(Rindex).SetReinforcementSetFromReinforcementLayer(iToeBOT, SlabTOE.RSbot(0), SlabTOE.Bf)

            End If
        End If

        Dim iHeelTOP As Integer = -1
        Dim iHeelbot As Integer = -1

        If R.UseHeel Then

            Dim SlabH As ConcreteSection = DS(MyparD).Staging(iW).RT_Wal.ReturnHeelSlabSection(DS(dsIndex).ProjectInfo, tp, P3, iHeelTOP, iHeelbot, IsFlipped)

            ' The heel is checked under two load cases, the factored heel envelope and a case
            ' built from maxAxialForce. Each case has FS 1.
            Dim Rmats(1) As BeamLoad
            Rmats(0) = New BeamLoad
            Rmats(0).Mx = -maxHeelFactoredMoment
            Rmats(1) = New BeamLoad
            Rmats(1).Mx = -maxAxialForce

            If IsFlipped Then
                Rmats(0).Mx *= -1

            End If

            Dim RCobj As New RCsolver
            Dim FS(1) As Double
            FS(0) = 1
            FS(1) = 1
            OkHeel = RCobj.OptimizeConcreteSection(SlabH, False, CC, DS(MyparD).ConcCodeIndex, noO, P3.GeneralInfo, 1, False, FS, Rmats, MinB, MaxB, P3.RebarSteel, P3.Concrete, "Heel reinforcement optimization ", DS(MyparD).SizeStandard, False, False, 1, -1, -1, False)
            ' On success, the heel top layer is always written. How the bottom layer is written
            ' depends on the toe result.
            If OkHeel AndAlso SlabH IsNot Nothing Then
                Call P3.RT_WallSections(Rindex).SetReinforcementSetFromReinforcementLayer(iHeelTOP, SlabH.RStop(0), SlabH.Bf)
                Call DS(MyparD).Staging(iW).RT_Wal.SetReinforcementSetFromReinforcementLayer(iHeelTOP, SlabH.RStop(0), SlabH.Bf)
                ' When the toe also succeeded and shares the same bottom set, the heel bottom
                ' replaces it only if its total steel area (bar area × count) is larger. For
                ' example, toe 5 × 200 = 1000 against heel 6 × 200 = 1200 keeps the heel layer.
                If OkToe Then
                    If iHeelbot = iToeBOT Then
                        Dim Ast As Double = SlabTOE.RSbot(0).R.Ast * SlabTOE.RSbot(0).N
                        If SlabH.RSbot(0).R.Ast * SlabH.RSbot(0).N > Ast Then
                            Call P3.RT_WallSections(Rindex).SetReinforcementSetFromReinforcementLayer(iHeelbot, SlabH.RSbot(0), SlabH.Bf)
                            Call DS(MyparD).Staging(iW).RT_Wal.SetReinforcementSetFromReinforcementLayer(iHeelbot, SlabH.RSbot(0), SlabH.Bf)
                        End If

                    Else
                        Call P3.RT_WallSections(Rindex).SetReinforcementSetFromReinforcementLayer(iHeelbot, SlabH.RSbot(0), SlabH.Bf)
                        Call DS(MyparD).Staging(iW).RT_Wal.SetReinforcementSetFromReinforcementLayer(iHeelbot, SlabH.RSbot(0), SlabH.Bf)

                    End If
                Else
                    Call P3.RT_WallSections(Rindex).SetReinforcementSetFromReinforcementLayer(iHeelbot, SlabH.RSbot(0), SlabH.Bf)
                    Call DS(MyparD).Staging(iW).RT_Wal.SetReinforcementSetFromReinforcementLayer(iHeelbot, SlabH.RSbot(0), SlabH.Bf)
                End If
            End If
        End If

        If OkHeel Or OkToe Then
            ot = True
        Else
            ot = False
        End If
        Return ot
    End Function

    ''' <summary>
    ''' True when X lies within the left and right crossings of the outline at elevation Y, bounds
    ''' included; False if the elevation has no crossing.
    ''' </summary>
    Function Detect_RT_Wall(ByRef R As RT_Wall, X As Double, Y As Double) As Boolean
        Dim XL, XR As Double
        Dim ReturnValue As Boolean = False
        If Find_RT_Xlimits_AtEL(R, Y, XL, XR) = True Then
            If X >= XL And X <= XR Then
                ReturnValue = True
            End If
        End If
        Return ReturnValue
    End Function


    ''' <summary>
    ''' Returns a position code: -1 when the point is outside the horizontal range or the elevation
    ''' has no crossing. A positive index from the re-entrant test is returned as is. Otherwise the
    ''' top, bottom, corner and edge codes used below apply.
    ''' </summary>
    Function Detect_RT_Wall_POS(ByRef R As RT_Wall, X As Double, Y As Double) As Integer
        Dim ReturnValue, i As Integer
        Dim XL, XR As Double
        ReturnValue = -1

        ' The bounding box of all vertices gives the outline's extreme elevations and X values,
        ' which the corner tests compare against.
        Dim Emin As Double = R.y(0)
        Dim Emax As Double = R.y(0)
        Dim Xmin As Double = R.x(0)
        Dim Xmax As Double = R.x(0)

        For i = 1 To R.x.GetUpperBound(0)
            Dim ys As Double = R.y(i)
            Emin = Math.Min(Emin, ys)
            Emax = Math.Max(Emax, ys)

            Dim xs As Double = R.x(i)
            Xmin = Math.Min(Xmin, xs)
            Xmax = Math.Max(Xmax, xs)
        Next


        If Find_RT_Xlimits_AtEL(R, Y, XL, XR) = True Then
            If X >= XL And X <= XR Then
                ' Errors from the re-entrant test are swallowed, and the point then falls through
                ' to the edge classification below.
                Try

                    i = Inter_ClosePath_ReEntrant(R.x, R.y, X, Y)
                    If i > 0 Then
                        ReturnValue = i
                        Return ReturnValue
                    End If
                Catch ex As Exception

                End Try


                Dim YTfree, YBfree As Double
                ' YTfree and YBfree are the outline's top and bottom crossings at this X; every
                ' comparison below uses exact equality, so a point off them by rounding is not
                ' matched to those crossings.
                If Find_RT_Ylimits_AtX(R, X, YTfree, YBfree) Then
                    ReturnValue = 0   'outside
                    If Y = YTfree Then
                        ReturnValue = 1    ' on the top
                        If Y = Emax And X = XR Then
                            ReturnValue = 2
                            Return ReturnValue
                        End If


                        If Y = YTfree And X = Xmax Then
                            ' Walks the vertices backwards to find the one equal to the point. It
                            ' returns 2 if the previous vertex has the same elevation and 3
                            ' otherwise, and stops at 1 so that i - 1 stays valid.
                            For i = R.x.GetUpperBound(0) To 1 Step -1
                                If X = R.x(i) And Y = R.y(i) Then
                                    If R.y(i) = R.y(i - 1) Then
                                        ReturnValue = 2    ' on the top edge corner
                                    Else
                                        ReturnValue = 3    ' on the top edge corner
                                    End If
                                    Return ReturnValue
                                End If
                            Next
                            ReturnValue = 2
                            Return ReturnValue
                        End If
                        If Y = YTfree And X = Xmin Then
                            ' Reads vertices 1 and 2, so this branch assumes the outline has at
                            ' least three vertices.
                            If X = R.x(1) And Y = R.y(1) Then
                                If R.y(2) = R.y(1) Then
                                    ReturnValue = 8
                                Else
                                    ReturnValue = 7
                                End If
                            Else
                                ReturnValue = 8
                            End If
                            Return ReturnValue
                        End If

                        If Y = Emax And X = XL Then
                            ReturnValue = 8
                            Return ReturnValue
                        End If

                        ' A top point at XL is set to 7 without returning, so the bottom and edge
                        ' checks below can still replace it; at XR it returns 3 at once.
                        Select Case X
                            Case XL
                                ReturnValue = 7
                            Case XR
                                ReturnValue = 3  ' right edge corner
                                Return ReturnValue
                            Case Else
                                Exit Select
                        End Select

                    End If


                    ' On the bottom crossing, code 5 becomes 4 at the right limit or 6 at the left
                    ' limit, whether or not Y is the lowest elevation.
                    If Y = YBfree Then
                        ReturnValue = 5    ' on the bottom
                        If X = XR And Y = Emin Then

                            ReturnValue = 4 ' bottom right edge conrer

                        ElseIf X = XL And Y = Emin Then

                            ReturnValue = 6 ' bottom left edg conre

                        ElseIf X = XL Then

                            ReturnValue = 6
                        ElseIf X = XR Then
                            ReturnValue = 4
                        End If

                    Else

                        If X = XL Then
                            ReturnValue = 7
                        ElseIf X = XR Then
                            ReturnValue = 3
                            Return ReturnValue
                        Else


                            ' For points strictly between the crossings, horizontal segments at
                            ' elevation Y are scanned. A segment running left to right that
                            ' strictly contains X returns 1. A point at the segment end equal to
                            ' R.x(0) + R.Xh returns 12. A right-to-left segment sets 5 but the
                            ' scan continues.
                            For i = 0 To R.x.GetUpperBound(0) - 1
                                If R.y(i) = R.y(i + 1) Then
                                    If R.y(i) = Y Then
                                        If R.x(i) < X And X < R.x(i + 1) Then
                                            ReturnValue = 1 ' on the segment of the top 
                                            Return ReturnValue
                                        ElseIf X = R.x(i + 1) And X = R.x(0) + R.Xh Then
                                            ReturnValue = 12 ' on the segment of the top 
                                            Return ReturnValue
                                        ElseIf R.x(i) > X And X > R.x(i + 1) Then
                                            ReturnValue = 5   ' on the bottom
                                        End If
                                    End If
                                End If
                            Next
                            ReturnValue = ReturnValue
                        End If

                    End If

                End If

            End If
        End If


        Return ReturnValue

    End Function
    ''' <summary>
    ''' Delegates to the closed-path crossing helper; XL and XR come back through ByRef.
    ''' </summary>
    Function Find_RT_Xlimits_AtEL(ByRef R As RT_Wall, ByRef EL As Double, ByRef XL As Double, ByRef XR As Double) As Boolean
        Return Inter_ClosedPath_Y(R.x, R.y, XL, XR, EL)

    End Function
    Function Find_RT_Ylimits_AtX(ByRef R As RT_Wall, ByRef X As Double, ByRef YT As Double, ByRef YB As Double) As Boolean
        Return Inter_ClosedPath_X(R.x, R.y, YT, YB, X)

    End Function
    ''' <summary>
    ''' Draws the wall outline, filled when active and dashed grey when not. It then adds segmental
    ''' blocks, piles, dimensions and rebar, plus infill zones and galleries when the wall has them.
    ''' </summary>
    Sub Draw_RetainingWall(ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As Double, ByVal R As RT_Wall, ByRef ShowRebB As Boolean, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef IsActiveB As Boolean, ByRef OptionShowDim As Boolean, ByRef yMIN As Double, ByRef yMAX As Double, ByRef Soils As List(Of Soil), ByRef HelicalAnchors() As Helical_Anchor, ByRef NonHelicalSections As List(Of Object), Optional MyN As Integer = 0, Optional DS As DesignSection = Nothing, Optional Windex As Integer = 0, Optional ByVal xWallUser As Double = 0)
        Dim jj, a, ifrom, iTo As Integer

        Dim MyPen As New Pen(Color.Black)
        MyPen.Width = 1
        Dim x2, y2 As Integer
        '// craete font for rebars labesll

        Dim MyFont As New Font("Arial", 8, FontStyle.Regular)

        Dim mybrush As New SolidBrush(Color.LightGray)

        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY
        Dim GP As New System.Drawing.Drawing2D.GraphicsPath
        Dim XO1 As Integer, YO1 As Integer


        GP.StartFigure()
        ifrom = R.x.GetUpperBound(0)
        Dim Points(ifrom) As Point
        ' World to screen mapping inverts Y. For example, Ymax 10, y 4, ScaleY 20 and Yo 50 give
        ' 50 + 6 × 20 = 170.
        YO1 = Yo + (MyG.Ymax - R.y(0)) * ScaleY
        XO1 = Xo + (R.x(0) - MyG.Xmin) * ScaleX
        Points(0).X = XO1
        Points(0).Y = YO1

        '//regular shape
        For a = 1 To ifrom
            y2 = Yo + (MyG.Ymax - R.y(a)) * ScaleY
            x2 = Xo + (R.x(a) - MyG.Xmin) * ScaleX
            Points(a).X = x2
            Points(a).Y = y2

            g.DrawLine(MyPen, XO1, YO1, x2, y2)
            GP.AddLine(XO1, YO1, x2, y2)
            XO1 = x2
            YO1 = y2
        Next


        ' Closing segment from the last vertex back to vertex 0, which completes the path used for
        ' filling.
        y2 = Yo + (MyG.Ymax - R.y(0)) * ScaleY
        x2 = Xo + (R.x(0) - MyG.Xmin) * ScaleX
        g.DrawLine(MyPen, XO1, YO1, x2, y2)
        GP.AddLine(XO1, YO1, x2, y2)

        If IsActiveB Then
            g.FillPath(mybrush, GP)
        End If

        ' The pen is restyled after the fill but before DrawPath, so the dashed grey style applies
        ' to the outline of an inactive wall.
        If IsActiveB = False Then
            MyPen.DashStyle = Drawing2D.DashStyle.Dash
            MyPen.Color = Color.DarkGray
        End If

        If R.Type = 14 And IsActiveB Then
            Dim MyPenI As New Pen(Color.DarkGray)
            MyPenI.DashStyle = Drawing2D.DashStyle.Dash
            For Each B As SegmentalBlock In R.Blocks
                B.Draw(g, MyPenI, Xo, Yo, MyG)
            Next
            MyPenI.Dispose()
        End If

        g.DrawPath(MyPen, GP)

        jj = 0

        R.DrawSideViewPiles(g, MyG, 0, Xo, Yo, MyI, NonHelicalSections, HelicalAnchors, False, ShowTransparentLevel, ModMain.MyFontSmall, jj, yMIN, yMAX)

        If OptionShowDim Then
            Call RT_Wall_DrawDimensions(g, MyFont, MyG, R, Xo, Yo, MyI, MyFont)
        End If


        If ShowRebB And IsActiveB AndAlso R.RL IsNot Nothing Then
            ' Rebar set a is drawn along the edge from vertex a to a + 1, wrapping to vertex 0
            ' when a equals the upper bound of R.RL.
            ifrom = R.RL.GetUpperBound(0)
            If R.RebarSets IsNot Nothing Then
                For a = 0 To R.RebarSets.Count - 1
                    If R.REB_Use(a) Then
                        iTo = a + 1
                        If a = ifrom Then
                            iTo = 0
                        End If
                        Call Draw_Reinforcement(g, MyG, R.REB(a), R.x(a), R.x(iTo), R.y(a), R.y(iTo), R.REB_C(a), -R.REB_C(a), -R.REB_C(a), Xo, Yo, MyU, MyI)
                        ' Errors while drawing the shrinkage reinforcement are swallowed, so the
                        ' remaining sets are still drawn.
                        Try
                            If R.REB_ShrX IsNot Nothing Then
                                Call Draw_ReinforcementNormal(g, R.REB_ShrX(a), MyG, R.REB_Shrink, Xo, Yo, MyU)
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                Next
            End If
        End If

        '-------------------
        '  gallery


        If R.GeneralType = 3 Then

            If R.InfillZones.Count > 0 Then

                Dim CurrXwall As Double = 0
                ' The wall's X offset comes from the staging data when a design section and a
                ' valid wall index are given, otherwise it is 0.
                If Windex >= 0 And DS IsNot Nothing Then
                    CurrXwall = DS.Staging(Windex).MyWall.X
                End If

                ' With a design section, infill zones are drawn only when the base wall is active
                ' in stage MyN; without one, the user-supplied xWallUser positions them.
                If DS IsNot Nothing And Windex >= 0 Then

                    If DS.Staging(Windex).S(MyN).BaseWallIsActive Then
                        Draw_RetainingWallInfillZones(g, MyG, Xo, Yo, R, OptionShowDim, yMIN, yMAX, MyN, CurrXwall, Soils, DS, Windex)

                    End If
                Else
                    CurrXwall = xWallUser
                    'draw in the user soils
                    Draw_RetainingWallInfillZones(g, MyG, Xo, Yo, R, OptionShowDim, yMIN, yMAX, MyN, CurrXwall, Soils, DS, Windex)

                End If

            End If

        End If

        If R.Galleries.Count > 0 Then
            Dim CurrXwall As Double = 0
            If Windex >= 0 And DS IsNot Nothing Then
                CurrXwall = DS.Staging(Windex).MyWall.X
            End If

            Draw_RetainingDrainageGalleries(g, MyG, Xo, Yo, R, CurrXwall)

        End If

        ' The pen, font, brush and path are all created in this method and are disposed here.
        MyPen.Dispose()
        MyFont.Dispose()
        mybrush.Dispose()
        GP.Dispose()

    End Sub
End Module
