' Works out the forces and stresses that rectangular footings place on slip-surface slices and on
' soil points, and draws footings with their piles. For slices, P_FootingWithinSlice turns a
' footing's contact pressure and plan overlap into a vertical force. Qy_footings adds that force
' over all footings into the surface's Qy, and MP_FootingWithinSlice turns the same force into a
' moment about a point. Footing_Sx, Footing_Sz and Footing_Sz3D give horizontal or vertical stress
' at a 3D point, using point-load solutions or integration. Per-stage footing arrays are read with
' the stage number clamped to their length, and Footings_RecheckStages resizes those arrays to the
' largest stage count among the design sections.
Partial Module MOD_Footings
    ''' <summary>
    ''' Module-level shared list; the routines below take their footing lists as parameters and do
    ''' not read it.
    ''' </summary>
    Public Footings As New List(Of Footing)

#Region "Subroutines"
    Public Sub Draw_Footings(ByRef g As Graphics, ByRef FF As List(Of Footing), ByRef MyN As Integer, ByRef MyG As GraphSetting, Xo As Double, Yo As Double, ByRef MyI As MODprojectInfo.ProjectInformation,
                             ByRef DS As DesignSection, ConsiderYlims As Boolean, y1Min As Double, y1Max As Double)
        Dim alphaH As Double
        Dim zC As Double
        Dim xC As Double
        Dim Cos_Theta As Double
        Dim Sin_Theta As Double
        For I = 0 To FF.Count - 1
            If FF(I).IsActive(MyN) Then
                alphaH = FF(I).THETA * Math.PI / 180
                zC = FF(I).y + FF(I).By
                Cos_Theta = Math.Cos(alphaH)
                xC = FF(I).x + FF(I).Bx / 2
                Sin_Theta = Math.Sin(alphaH)
                zC = FF(I).y + FF(I).By / 2
                Cos_Theta = Math.Cos(alphaH)
                xC = FF(I).x - FF(I).Bx / 2
                Sin_Theta = Math.Sin(alphaH)
            End If
            ' Every footing is passed to DrawOnRotatedAxis, whether or not it is active in stage
            ' MyN, together with the section's AngleFromY; only the pile side view below depends
            ' on the footing being active.
            FF(I).DrawOnRotatedAxis(g, MyG.ScaleX, MyG.ScaleY, MyG, MyN, Xo, Yo, MyI, True, True, DS.AngleFromY, 0, 0)
            If FF(I).IsActive(MyN) And FF(I).Piles.Count > 0 Then
                FF(I).DrawSideViewPiles(g, MyG, MyN, Xo, Yo, MyI, MOD_3D_Project.NonHelicalSections, MOD_3D_Project.HelicalAnchors, ShowTransparentModel, ShowTransparentLevel, MyFontSmall, 0, ConsiderYlims, y1Min, y1Max, False)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the vertical force a footing puts on one slice: contact pressure q times the
    ''' footing's plan area inside the x1..x2 / y1..y2 window, reduced when the slice base cuts
    ''' through the footing level. It returns 0 for an inactive footing, and also when any step
    ''' throws, because the exception is swallowed.
    ''' </summary>
    Public Function P_FootingWithinSlice(ByRef F1 As Footing, ByRef MyN As Integer, ByRef y1 As Double, ByRef y2 As Double, ByRef x1 As Double, ByRef x2 As Double,                                     ByRef DS As DesignSection,                                     ByRef zB1 As Double, ByRef zB2 As Double                                     , ByRef P3 As MOD_3D_Project.Project3D_Deep                                    ) As Double
        P_FootingWithinSlice = 0
        Dim A As Double
        Dim q As Double
        Dim FootingStart As Double
        Dim FootingEnd As Double
        Dim XF1_2 As Double
        Dim XF1_1 As Double
        Dim ix As Double
        Dim iz As Double
        Dim S_Slope As Double
        Dim HH As Double
        If F1.IsActive(MyN) = False Then Exit Function
        ' Uniform contact pressure. Example: P = 100, Bx = 2, By = 5 gives q = 10; a plan overlap
        ' A = 4 then gives a force of 40.
        q = F1.P(MyN) / (F1.Bx * F1.By)
        Try
            ' A surface footing loads the slice over its full overlap; the base elevations zB1 and
            ' zB2 are not consulted.
            If F1.IsSurface Then
                A = F1.A_FootingWithinXY(x1, x2, y1, y2)
                P_FootingWithinSlice = q * A
                Exit Function
            Else
                ' A buried footing counts only when the ground at its centre x is at or above its
                ' level z.
                If Y_SurfaceGeneral(MyN, F1.x, DS) >= F1.z Then
                    A = F1.A_FootingWithinXY(x1, x2, y1, y2)
                    If A > 0 Then
                        ' The footing level must be at or above the lower end of the slice base;
                        ' otherwise the result stays 0.
                        If F1.z >= Math.Min(zB1, zB2) Then
                            'beneath slice
                            If zB1 = zB2 And F1.z >= zB1 Then
                                P_FootingWithinSlice = A * q
                            Else
                                ' The footing level is above the whole sloping base, so the full
                                ' overlap is loaded. Otherwise the base crosses the footing level,
                                ' and only the part on the side where the base lies below the
                                ' footing carries load.
                                If F1.z >= Math.Max(zB1, zB2) Then
                                    P_FootingWithinSlice = A * q
                                Else
                                    XF1_2 = F1.x + F1.Bx / 2
                                    XF1_1 = F1.x - F1.Bx / 2
                                    ' LinesIntersect fills ix and iz; ix is then used as the point
                                    ' along the footing where the base line crosses the footing
                                    ' level.
                                    If LinesIntersect(XF1_2, F1.z, 0, x1, zB1, x2, zB2, ix, iz) Then
                                        If zB1 > zB2 Then 'opens to the left- footing must be to the left
                                            If ix < XF1_2 Then 'view is to the right
                                                If XF1_1 <= XF1_2 And XF1_2 > ix Then  'insersection is within footing
                                                    ' Worked case: footing x = 10, Bx = 2 gives edges 9
                                                    ' and 11; slice 8..12 and ix = 10. HH = min(11,12) -
                                                    ' max(10,9) = 1, and the denominator is min(11,12) -
                                                    ' max(9,8) = 2, so half of q*A is returned.
                                                    HH = Math.Min(XF1_2, x2) - Math.Max(ix, XF1_1)
                                                    P_FootingWithinSlice = q * A * HH / (Math.Min(XF1_2, x2) - Math.Max(XF1_1, x1))
                                                    Exit Function
                                                End If
                                            End If
                                        End If
                                        If zB1 < zB2 Then 'opens to the left- footing must be to the left
                                            If ix > XF1_1 Then 'view is to the left
                                                If ix > XF1_1 And ix <= XF1_2 Then  'insersection is within footing
                                                    ' Mirror case for a base rising to the right: the
                                                    ' loaded part runs from the left footing edge to
                                                    ' ix, clipped to the slice.
                                                    HH = Math.Min(ix, x2) - Math.Max(XF1_1, x1)
                                                    ' Same fraction as the falling-base case, with the
                                                    ' denominator being the footing width clipped to the
                                                    ' slice. This branch does not exit early, but
                                                    ' nothing after it changes the result.
                                                    P_FootingWithinSlice = q * A * HH / (Math.Min(XF1_2, x2) - Math.Max(XF1_1, x1))
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Adds the footing forces on each slice of surface S into S.Qy. Each slice is the segment
    ''' between consecutive S.xs points, with base elevations from S.ys, and every footing
    ''' contributes to every slice.
    ''' </summary>
    Public Sub Qy_footings(ByRef MyN As Integer, ByRef S As SlopeSurface, ByRef DS As DesignSection, ByRef F1 As List(Of Footing),
                           ByRef y1 As Double, ByRef y2 As Double, ModifyToLinear As Boolean, ByRef LFP As Double                               , ByRef P3 As MOD_3D_Project.Project3D_Deep                              )
        If F1.Count = 0 Then Exit Sub
        Dim j As Integer
        Dim i As Integer
        Dim MyUP As Integer = S.xs.GetUpperBound(0)
        Dim myNF As Integer = F1.Count - 1
        ' One entry per segment: with xs(0..MyUP) there are MyUP slices, indexed 0..MyUP-1.
        Dim Qi(MyUP - 1) As Double
        For j = 0 To myNF
            For i = 0 To MyUP - 1
                Try
                    ' LFP scales every footing's force. A failure for one footing and slice pair
                    ' is skipped, so that pair adds nothing.
                    Qi(i) = Qi(i) + LFP * P_FootingWithinSlice(F1(j), MyN, y1, y2, S.xs(i), S.xs(i + 1), DS, S.ys(i), S.ys(i + 1)                                                                     , P3                                                                    )
                Catch ex As Exception
                End Try
            Next
        Next
        ' Turns the total force into a load per unit width across the y1..y2 strip. Example: Qi =
        ' 40 with y1 = 0 and y2 = 4 gives 10.
        If ModifyToLinear Then
            For i = 0 To MyUP - 1
                Qi(i) = Qi(i) / Math.Abs(y2 - y1)
            Next
        End If
        ' Adds to the existing Qy values rather than replacing them, so loads from other sources
        ' already in Qy are kept.
        For i = 0 To MyUP - 1
            S.Qy(i) = S.Qy(i) + Qi(i)
        Next
    End Sub
    ''' <summary>
    ''' Moment about xC of the slice force from a footing. The force is found as in
    ''' P_FootingWithinSlice, but the ground check uses Y_SurfaceNoWalls on the stage. The force is
    ''' multiplied by the lever arm from xC to the midpoint of the loaded strip.
    ''' </summary>
    Public Function MP_FootingWithinSlice(ByRef F1 As Footing, ByRef MyN As Integer, ByRef y1 As Double, ByRef y2 As Double, ByRef x1 As Double, ByRef x2 As Double,                                      ByRef ST As Stage, ByRef myW As MOD_WallResults.WallInstance,                                      ByRef zB1 As Double, ByRef zB2 As Double,                                      ByRef xC As Double, ByRef zC As Double,                                     ByRef P3 As MOD_3D_Project.Project3D_Deep                                     ) As Double
        MP_FootingWithinSlice = 0
        Dim A As Double
        Dim q As Double
        Dim FootingStart As Double
        Dim FootingEnd As Double
        Dim XF1_2, XF1_1 As Double
        Dim ix As Double
        Dim iz As Double
        Dim Xm As Double
        If F1.IsActive(MyN) Then
            XF1_2 = F1.x + F1.Bx / 2
            XF1_1 = F1.x - F1.Bx / 2
            q = F1.P(MyN) / (F1.Bx * F1.By)
            Try

                ' For a surface footing the loaded strip is the footing's width clipped to the
                ' slice. The force is q*A whether or not A is positive; A = 0 simply gives 0.
                If F1.IsSurface Then
                    A = F1.A_FootingWithinXY(x1, x2, y1, y2)
                    MP_FootingWithinSlice = q * A
                    If A > 0 Then A = A
                    FootingStart = Math.Min(XF1_2, x2)
                    FootingEnd = Math.Max(XF1_1, x1)
                Else
                    'no walls
                    If Y_SurfaceNoWalls(MyN, F1.x, ST) >= F1.z Then
                        A = F1.A_FootingWithinXY(x1, x2, y1, y2)
                        If A > 0 Then
                            If F1.z >= Math.Min(zB1, zB2) Then
                                'beneath slice
                                If zB1 = zB2 And F1.z >= zB1 Then
                                    MP_FootingWithinSlice = A * q
                                    FootingStart = Math.Min(XF1_2, x2)
                                    FootingEnd = Math.Max(XF1_1, x1)
                                Else
                                    If F1.z >= Math.Max(zB1, zB2) Then
                                        MP_FootingWithinSlice = A * q
                                        FootingStart = Math.Min(XF1_2, x2)
                                        FootingEnd = Math.Max(XF1_1, x1)
                                    ElseIf LinesIntersect(XF1_2, F1.z, 0, x1, zB1, x2, zB2, ix, iz) Then
                                        If zB1 > zB2 Then 'opens to the left- footing must be to the left
                                            If ix < XF1_2 Then 'view is to the right
                                                If XF1_1 <= XF1_2 And XF1_2 > ix Then  'insersection is within footing
                                                    Xm = Math.Min(XF1_2, x2) - Math.Max(ix, XF1_1)
                                                    MP_FootingWithinSlice = q * A * Xm / (Math.Min(XF1_2, x2) - Math.Max(XF1_1, x1))
                                                    FootingStart = Math.Min(XF1_2, x2)
                                                    FootingEnd = Math.Max(XF1_1, ix)
                                                    ' Skips the rising-base check and goes straight to
                                                    ' the lever-arm step.
                                                    GoTo Hell
                                                End If
                                            End If
                                        End If
                                        If zB1 < zB2 Then 'opens to the left- footing must be to the left
                                            If ix > XF1_1 Then 'view is to the left
                                                If ix > XF1_1 And ix <= XF1_2 Then  'insersection is within footing
                                                    Xm = Math.Min(ix, x2) - Math.Max(XF1_1, x1)
                                                    MP_FootingWithinSlice = q * A * Xm / (Math.Min(XF1_2, x2) - Math.Max(XF1_1, x1))
                                                    FootingStart = Math.Min(ix, x2)
                                                    ' The strip runs from the left footing edge, clipped
                                                    ' to the slice, up to ix.
                                                    FootingEnd = Math.Max(XF1_1, x1)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                'footing above
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
' Reached on every path. When no branch has set a force, the result is still 0 whatever
' FootingStart and FootingEnd hold.
Hell:
        Dim LeverArm As Double
        ' Example: xC = 10 and a loaded strip from 6 to 8 give a midpoint of 7 and a lever arm of
        ' 3; a force of 40 then gives a moment of 120. The sign is positive when the strip lies
        ' left of xC.
        LeverArm = xC - (FootingStart + FootingEnd) / 2
        MP_FootingWithinSlice = MP_FootingWithinSlice * LeverArm
    End Function
    ''' <summary>
    ''' Removes the footing at index n; an index out of range raises an error that is swallowed,
    ''' leaving the list unchanged.
    ''' </summary>
    Public Sub EraseFooting(ByRef F As List(Of Footing), ByVal n As Integer)
        Try
            F.RemoveAt(n)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Makes every footing's per-stage arrays match the largest stage count found in any design
    ''' section. Stages that are added copy the footing's last existing stage, using that section.
    ''' </summary>
    Public Sub Footings_RecheckStages(ByRef DS() As DesignSection, ByRef F As List(Of Footing))
        If F Is Nothing Then Exit Sub

        Dim i As Integer
        Dim j As Integer
        Dim MyMax As Integer = -1
        Dim SectWithMaxStages As Integer = -1
        Dim k As Integer
        'find the design section with the maximum number of stages
        For i = 0 To DS.GetUpperBound(0)
            ' The strict comparison keeps the first section reaching the maximum when several
            ' sections tie.
            If MyMax < DS(i).GetNumberOfStages Then
                SectWithMaxStages = i
                MyMax = DS(i).GetNumberOfStages
            End If
        Next
        For i = 0 To F.Count - 1
            ' k is the upper bound of the footing's IsActive array and is compared directly with
            ' the stage count MyMax.
            k = F(i).IsActive.GetUpperBound(0)
            If k > MyMax Then
                F(i).RedimStages(MyMax, True)
            ElseIf k < MyMax Then
                ' Grows the arrays, then fills each new slot from stage k. Example: k = 2 and
                ' MyMax = 5 copy stage 2 into stages 3, 4 and 5.
                F(i).RedimStages(MyMax, True)
                For j = k + 1 To MyMax
                    F(i).CopyStage(k, j, DS(SectWithMaxStages))
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Redesigns the reinforcement of footing iFT in section DSindex after a yes/no confirmation.
    ''' It then copies the result into the same footing index of every linked section that is
    ''' already calculated.
    ''' </summary>
    Public Sub FootingOptimizeReinforcement(ByRef DS() As DesignSection, ByRef iFT As Integer, ByRef DSindex As Integer                                            , ByRef P3 As MOD_3D_Project.Project3D_Deep                                           )
        ' Without the pile cap design flag the routine only shows a message and returns, whatever
        ' the user answers.
        If Not EnablePileCapDesign Then MsgBox("Pile cap design module not active. Please visit www.software-vendor.example to purchase",
                                               MsgBoxStyle.YesNo, MyProgName & ": Warning") : Exit Sub
        Dim myStr As String = "This action will optimize the pile cap reinforcement. Would you like to proceed?"
        Dim doLoop As Boolean
        If MsgBox(myStr, MsgBoxStyle.YesNo, MyProgName & ": Warning") = MsgBoxResult.Yes Then
            Try
                ' doLoop holds Redesign_FootingReinforcement's result. It stays False if that call
                ' throws, so the completion message appears only when the redesign returned True.
                doLoop = SlabStripGenerator.Redesign_FootingReinforcement(DS(DSindex).Footings(iFT), myStr, DS(DSindex)                                                          , P3                                                         )
                Dim CC As List(Of Integer) = DS(DSindex).GetListOfLinkedDesignSections(DSindex, DS)
                For Each k In CC
                    ' The source section itself is skipped. Linked sections must hold a footing at
                    ' the same index iFT.
                    If k <> DSindex Then
                        If DS(k).IsCalculated Then
                            DS(DSindex).Footings(iFT).CopySlabStripReinforcementsToFooting(DS(k).Footings(iFT))
                        End If
                    End If
                Next
            Catch ex As Exception
                MsgBox("Error with pile cap optimization.", MsgBoxStyle.OkOnly, MyProgName)
            End Try
            If doLoop Then MsgBox("Optimization complete", MsgBoxStyle.OkOnly, MyProgName)
        End If
    End Sub
#End Region

#Region "Footings"

    ''' <summary>
    ''' Horizontal stress at point (X, Y, Z) from footing F, returned in qX with sign xDIR and
    ''' scaled by MyLF. Only points at or below the footing level get a pressure term. When the
    ''' footing has no piles, its horizontal shears add a Mindlin term.
    ''' </summary>
    Public Sub Footing_Sx(ByRef F As Footing, ByVal MyN1 As Integer, ByRef ST As MOD_StageClass.Stage                     , ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByRef qX As Double, ByVal xDIR As Integer, ByRef MyW As MOD_WallResults.WallInstance, ByRef v As Double, ByRef THETArad As Double                     , ByVal MyLF As Double, ByRef tempWarningMindlin As Boolean, ByRef DS As DesignSection                     , ByRef P3 As MOD_3D_Project.Project3D_Deep                    , Optional ByVal MyWres As MOD_WallResults.WallResults = Nothing)

        Dim qs As Double = 0
        Dim ss As Double
        ' Clamps the stage to the last stage stored on the footing, so later stages reuse the
        ' footing's final stage data.
        Dim MyIndex As Integer = Math.Min(F.IsActive.GetUpperBound(0), MyN1)
        Dim myy As Double
        Dim yhor As Double
        Dim WT As Double
        Dim HH As Double
        If Z <= F.z Then
            Dim wYpoint As Double
            If MyWres IsNot Nothing Then
                ' wYpoint is the footing's position projected onto the section's local x axis. It
                ' is taken from MyWres when given, otherwise from the first stage's wall results,
                ' and sets where the ground level is read.
                wYpoint = F.GetProjectedXCoordinateToDSlocalXaxis(MyWres)
            Else
                wYpoint = F.GetProjectedXCoordinateToDSlocalXaxis(DS.Staging(0).Wres)
            End If
            If F.TreatAsPointLoad(MyIndex) Then
                Select Case F.ElasticityEquation
                    Case 1 ' use boussinesq
                        ' Under Boussinesq the stage's elastic-load multiplier is folded into
                        ' MyLF, so it also scales the shear term added at the end.
                        MyLF *= ST.mElasticLoads
                        qs = Point_Load_Boussinesq_Sx_3D(F.P(MyIndex), F.x, F.y, F.z, X, Y, Z, v, THETArad)
                    Case 3 ' use DB33
                        WT = ST.WallTopActive
                        ' The wall top is capped at the lower of the active wall top and the
                        ' higher of the two ground levels next to the wall; HH is that height
                        ' above the active wall bottom.
                        WT = Math.Min(Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y), WT)
                        HH = WT - ST.WallBottomActive
                        Dim CC As MitaRen.Vertex = F.GetTransformedCoordinates(X, Y, THETArad * 180 / Math.PI)
                        ' The angle passed is zero in both branches; the rotation is carried by CC
                        ' from GetTransformedCoordinates.
                        If THETArad <> 0 Then
                            qs = Point_Load_Sx_3D_DB33(F.P(MyIndex), CC.x, CC.y, F.z, X, Y, Z, HH, 0)
                        Else
                            qs = Point_Load_Sx_3D_DB33(F.P(MyIndex), CC.x, CC.y, F.z, X, Y, Z, HH, THETArad)
                        End If
                    Case 4 ' use AREMA
                        Dim WallTarea As Double = ST.WallTopActive
                        WallTarea = Math.Min(Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y), WallTarea)
                        Dim WallH As Double = WallTarea - ST.WallBottomActive
                        Dim CC As MitaRen.Vertex = F.GetTransformedCoordinates(X, Y, THETArad * 180 / Math.PI)
                        If THETArad <> 0 Then
                            qs = Point_Load_Sx_3D_AREMA(F.P(MyIndex), CC.x, CC.y, F.z, X, Y, Z, WallH, 0)
                        Else
                            qs = Point_Load_Sx_3D_AREMA(F.P(MyIndex), CC.x, CC.y, F.z, X, Y, Z, WallH, THETArad)
                        End If
                    Case Else
                        ' The elastic multiplier applies only when ElasticityEquation is 0, not
                        ' for other unmatched codes.
                        If F.ElasticityEquation = 0 Then MyLF *= ST.mElasticLoads
                        If F.IsSurface Then
                            qs = Point_Load_Boussinesq_Sx_3D(F.P(MyIndex), F.x, F.y, F.z, X, Y, Z, v, THETArad)
                        Else
                            myy = Y_Surface(MyN1, wYpoint, ST, MyW, P3, False)
                            ' A footing above the ground at wYpoint gives no stress. At ground
                            ' level the half-space Boussinesq solution is used; below ground
                            ' Mindlin is used with the ground level myy as the surface.
                            If F.z > myy Then
                                qs = 0
                            ElseIf F.z = myy Then
                                qs = Point_Load_Boussinesq_Sx_3D(F.P(MyIndex), F.x, F.y, F.z, X, Y, Z, v, THETArad)
                            ElseIf F.z < myy Then
                                qs = Point_Load_Mindlin_Sx_3D(F.P(MyIndex), myy, F.x, F.y, F.z, X, Y, Z, v, THETArad)
                            End If
                        End If
                End Select
            End If
            If F.TreatAsPointLoad(MyIndex) = False Then
                'first check if the loading softhe Sx positive
                If Math.Abs(Math.Round(Math.Cos(RAD(F.THETA) - THETArad), 3)) = 1 Then '90 or 180 or 270 degrees
                    If F.IsSurface Then
                        Try
                            qs = F.qX_Footing_Rect_AtXYZ(MyIndex, X, Y, Z)
                        Catch ex As Exception
                            qs = 0
                        End Try
                    Else
                        myy = Y_Surface(MyN1, wYpoint, ST, MyW, P3, False)
                        If F.z > myy Then
                            qs = 0
                        Else
                            Try
                                qs = F.qX_Footing_Rect_AtXYZ(MyIndex, X, Y, Z)
                            Catch ex As Exception
                                qs = 0
                            End Try
                        End If
                    End If
                ElseIf Math.Abs(Math.Round(Math.Cos(RAD(F.THETA) - THETArad), 3)) = 0 Then '90 or 180 or 270 degrees
                    Dim theta1 As Double = THETArad * 180 / Math.PI
                    Dim F1 As New Footing(False)
                    F.Copy(F1, True, False)
                    Dim ar(0) As Double
                    Dim ai(0) As Double
                    ar(0) = F.x
                    ai(0) = F.y
                    TransformCoordinatesXref(ar, ai, X, Y, theta1, True)
                    F1.x = ar(0)
                    F1.y = ai(0)
                    F1.THETA += theta1
                    If F.IsSurface Then
                        Try
                            qs = F1.qX_Footing_Rect_AtXYZ(MyIndex, 0, 0, Z)
                        Catch ex As Exception
                            qs = 0
                        End Try
                    Else
                        ' The ground level is read at the footing centre transformed with the
                        ' other flag of TransformCoordinatesXref.
                        Dim Xmyy(0) As Double
                        Dim Ymyy(0) As Double
                        Xmyy(0) = F.x
                        Ymyy(0) = F.y
                        TransformCoordinatesXref(Xmyy, Ymyy, X, Y, theta1, False)
                        myy = Y_Surface(MyN1, Xmyy(0), ST, MyW, P3, False)
                        If F.z > myy Then
                            qs = 0
                        Else
                            Try
                                qs = F1.qX_Footing_Rect_AtXYZ(MyIndex, 0, 0, Z)
                            Catch ex As Exception
                                qs = 0
                            End Try
                        End If
                    End If
                Else
                    ' Any other angle is handled by numerical integration over the footing area.
                    qs = IntegrateFootingLoad(F, MyN1, ST, MyW, X, Y, Z, v, THETArad, tempWarningMindlin, P3)
                End If
            End If
        End If
        ' Negative (tensile) results are cut to zero before the direction and load factor are
        ' applied.
        qs = Math.Max(qs, 0.0)
        qX = qs * xDIR * MyLF
        If F.Piles.Count = 0 Then
            If F.Vx(MyIndex) <> 0 Or F.Vy(MyIndex) <> 0 Then
                Dim Vcos, Vsin As Double
                Dim CorrectedTHETA As Double = RAD(F.THETA)
                ' Rotates the footing-local shears into plan axes. Example: THETA = 90, Vx = 10,
                ' Vy = 0 gives Vcos ≈ 0 and Vsin = 10, times MyLF.
                Vcos = (F.Vx(MyIndex) * Math.Cos(CorrectedTHETA) - F.Vy(MyIndex) * Math.Sin(CorrectedTHETA)) * MyLF
                Vsin = (F.Vx(MyIndex) * Math.Sin(CorrectedTHETA) + F.Vy(MyIndex) * Math.Cos(CorrectedTHETA)) * MyLF
                Dim myY1 As Double = Y_SurfaceGeneral(MyN1, X, DS, P3)
                ' The shear acts at the footing level; the free surface for Mindlin is the ground
                ' at X, but never below the footing.
                myY1 = Math.Max(myY1, F.z)
                Dim A As Double = Point_Load_Mindlin_Sx_3D_HorLoadXY(Vcos, Vsin, myY1, F.x, F.y, F.z, X, Y, Z, v, THETArad)
                ' The magnitude is added in the direction of xDIR, whatever the sign of the shear.
                qX += Math.Abs(A) * xDIR
            End If
        End If
    End Sub
    ''' <summary>
    ''' Vertical stress at (X, Y, Z) from footing F, scaled by the soil-code live-load factor when
    ''' the stage uses a soil code. The result never exceeds the footing's contact pressure.
    ''' </summary>
    Public Sub Footing_Sz(ByRef F As Footing, ByRef MyN1 As Integer, ByRef ST As MOD_StageClass.Stage, ByRef X As Double, ByRef Y As Double                                        , ByRef Z As Double, ByRef qZ As Double, ByRef MyW As MOD_WallResults.WallInstance                                        , ByRef v As Double, ByRef THETArad As Double                                        , ByRef P3 As MOD_3D_Project.Project3D_Deep                                       )
        Dim qs As Double = 0
        Dim myy As Double
        Dim Fac As Double = 1
        Dim MyIndex As Integer = Math.Min(F.IsActive.GetUpperBound(0), MyN1)
        If ST.SoilCode_Use Then Fac = SoilCodes(ST.SoilCode_Index).S(ST.SoilCode_Case).F_LP
        'is point on the adjacent line?
        Dim xa(), ya() As Double
        ' Points above the footing level within its x span get zero.
        If X <= F.x + F.Bx / 2 And X >= F.x - F.Bx / 2 AndAlso Z > F.z Then
            qs = 0
        Else
            Dim Xintersect() As Double
            Dim TOR As Double = F.THETA * Math.PI / 180
            ' At the footing level (equal to 2 decimals) the stress is the full contact pressure
            ' inside the footing outline and zero outside it.
            If Math.Round(F.z, 2) = Math.Round(Z, 2) Then
                ' Corners in order around the rectangle. Example: centre (0,0), Bx = 2, By = 4
                ' gives (-1,-2), (1,-2), (1,2), (-1,2), rotated about the centre when THETA is not
                ' zero.
                ReDim xa(3), ya(3)
                xa(0) = F.x - F.Bx / 2
                ya(0) = F.y - F.By / 2
                xa(1) = xa(0) + F.Bx
                ya(1) = ya(0)
                xa(2) = xa(1)
                ya(2) = F.y + F.By / 2
                xa(3) = xa(0)
                ya(3) = ya(2)
                If F.THETA <> 0 Then
                    Rotate_CoordinatesMult(xa, ya, F.x, F.y, TOR)
                End If
                If Inter_ClosedPath_MultiYatX(xa, ya, Xintersect, X, True And (Y <> 0)) Then
                    ' Y must lie between the first and last points where the outline crosses the
                    ' vertical line at X.
                    If Y <= Math.Max(Xintersect(0), Xintersect(Xintersect.GetUpperBound(0))) And Y >= Math.Min(Xintersect(0), Xintersect(Xintersect.GetUpperBound(0))) Then
                        qs = F.P(MyIndex) / (F.Bx * F.By)
                    Else
                        qs = 0
                    End If
                Else
                    qs = 0
                End If
            Else
                If Z > F.z Then
                    qs = 0
                Else
                    If F.TreatAsPointLoad(MyIndex) Then
                        If F.IsSurface Then
                            qs = Point_Load_Boussinesq_Sz_3D(F.P(MyIndex), F.x, F.y, F.z, X, Y, Z, v, THETArad)
                        Else
                            ' The ground is read at the footing's centre x. A footing above it
                            ' gives zero; at ground level Boussinesq is used, below it Mindlin.
                            myy = Y_Surface(MyIndex, F.x, ST, MyW, P3, False)
                            If F.z > myy Then
                                qs = 0
                            ElseIf F.z = myy Then
                                qs = Point_Load_Boussinesq_Sz_3D(F.P(MyIndex), F.x, F.y, F.z, X, Y, Z, v, THETArad)
                            ElseIf F.z < myy Then
                                qs = Point_Load_Mindlin_Sz_3D(F.P(MyIndex), myy, F.x, F.y, F.z, X, Y, Z, v, THETArad)
                            End If
                        End If
                    End If
                    If F.TreatAsPointLoad(MyIndex) = False Then
                        Dim idebug As Double = IntegrateFootingLoad_SZ(F, MyIndex, ST, MyW, X, Y, Z, v, THETArad, P3)
                        qs = idebug
                    End If
                End If
            End If
        End If
        ' Caps the result at P/(Bx*By), so stresses near or under the footing do not exceed the
        ' contact pressure.
        qs = Math.Min(qs, F.P(MyIndex) / (F.Bx * F.By))
        qZ = qs * Fac
    End Sub
    ''' <summary>
    ''' Variant of Footing_Sz with no ground-level check and no soil-code factor. Point loads always
    ''' use Boussinesq, the cap uses P over F.Area, and the result is multiplied by LF.
    ''' </summary>
    Public Function Footing_Sz3D(ByRef F As Footing, ByRef MyN1 As Integer, ByRef X As Double, ByRef Y As Double, ByRef Z As Double                                 , ByRef v As Double, ByRef THETArad As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep                                , ByRef LF As Double) As Double
        Dim qs As Double = 0
        Dim myy As Double
        Dim Load_Factor As Double = LF
        Dim MyIndex As Integer = Math.Min(F.IsActive.GetUpperBound(0), MyN1)
        'is point on the adjacent line?
        Dim xa(), ya() As Double
        If X <= F.x + F.Bx / 2 And X >= F.x - F.Bx / 2 AndAlso Z > F.z Then
            qs = 0
        Else
            Dim Xintersect() As Double
            Dim TOR As Double = F.THETA * Math.PI / 180
            If Math.Round(F.z, 2) = Math.Round(Z, 2) Then
                ReDim xa(3), ya(3)
                xa(0) = F.x - F.Bx / 2
                ya(0) = F.y - F.By / 2
                xa(1) = xa(0) + F.Bx
                ya(1) = ya(0)
                xa(2) = xa(1)
                ya(2) = F.y + F.By / 2
                xa(3) = xa(0)
                ya(3) = ya(2)
                If F.THETA <> 0 Then
                    Rotate_CoordinatesMult(xa, ya, F.x, F.y, TOR)
                End If
                If Inter_ClosedPath_MultiYatX(xa, ya, Xintersect, X, True And (Y <> 0)) Then
                    If Y <= Math.Max(Xintersect(0), Xintersect(Xintersect.GetUpperBound(0))) And Y >= Math.Min(Xintersect(0), Xintersect(Xintersect.GetUpperBound(0))) Then
                        qs = F.P(MyIndex) / (F.Bx * F.By)
                    Else
                        qs = 0
                    End If
                Else
                    qs = 0
                End If
            Else
                If Z > F.z Then
                    qs = 0
                ElseIf F.TreatAsPointLoad(MyIndex) Then
                    qs = Point_Load_Boussinesq_Sz_3D(F.P(MyIndex), F.x, F.y, F.z, X, Y, Z, v, THETArad)
                ElseIf F.TreatAsPointLoad(MyIndex) = False Then
                    Dim idebug As Double = IntegrateFootingLoad_SZ3D(F, MyIndex, X, Y, Z, v, THETArad, P3)
                    qs = idebug
                End If
            End If
        End If
        ' The cap is P over the footing's Area property rather than Bx*By; the load factor is
        ' applied after capping.
        qs = Math.Min(qs, F.P(MyIndex) / F.Area)
        Return qs * Load_Factor
    End Function
#End Region

End Module
