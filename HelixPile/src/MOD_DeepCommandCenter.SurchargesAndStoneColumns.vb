' Handles edits and additions to a design section's water levels, surcharges, train loads and
' stone columns, mostly in response to a voice-command result. Water levels are stored per wall
' and stage as Z and Zexc, and a value set on one side of a wall is copied to the facing side of
' the next or previous wall so that neighbours stay consistent. Surcharge creation goes through
' the same steps each time: pick default magnitudes for the unit system, place the load relative
' to the wall or ground surface, append it to the section's Surcharges list, deactivate it in
' every stage and then activate it from the current stage. The WithForm variants add the load and
' refresh bitmaps; the surcharge variants can also open the edit form on the last surcharge in the
' list, so they rely on the new item being appended at the end. Train and stone-column helpers
' build a default object, size it to the section's stage count and append it to the section.
Partial Module MOD_DeepCommandCenter

    Partial Class DeepCommandCenters

#Region "ADD STUFF"


        ''' <summary>
        ''' Attempts to set the water level based on the depth below the top of the wall
        ''' </summary>
        Public Sub SetWaterLevelMultWalls(ByRef DS As DesignSection, ByRef IsSide As Integer, ByRef MyN As Integer, ByRef val As Double, ByRef IsDepthB As Boolean, ByRef iW As Integer)
            ' IsSide picks which stored level changes: -1 writes Z of wall iW, 0 and 1 write Zexc,
            ' and 2 writes both. Because val is ByRef, a depth given by the caller is turned into
            ' an elevation in the caller's variable as well. For example, with IsDepthB True, a
            ' wall top of 10 and val 3, the stored level is 7.
            Select Case IsSide
                Case Is = -1 'driving side
                    If IsDepthB = True Then
                        val = DS.Staging(iW).MyWall.Top - val
                    End If
                    DS.Water(iW, MyN).Z = val
                    ' The driving-side level of wall iW is also the excavation-side level of the
                    ' wall to its left, so wall iW-1 gets the same value. Wall 0 has no left
                    ' neighbour, so nothing is copied for it.
                    If (iW > 0 And DS.GetNumberOfWalls() > 0) Then
                        DS.Water(iW - 1, MyN).Zexc = val
                    End If
                Case Is = 0 'right side
                    If IsDepthB = True Then
                        val = DS.Staging(iW).MyWall.Top - val
                    End If
                    DS.Water(iW, MyN).Zexc = val
                    ' With a right wall present, the excavation side of wall iW faces the driving
                    ' side of wall iW+1, so the level is copied across while a next index exists.
                    If DS.UseRightWall = True And iW < DS.GetNumberOfWalls() Then
                        DS.Water(iW + 1, MyN).Z = val
                    End If
                Case Is = 1 'resisting side
                    ' Without a right wall, only this wall's excavation-side level changes.
                    If DS.UseRightWall = True Then
                        If IsDepthB = True Then
                            val = DS.Staging(iW).MyWall.Top - val
                        End If
                        DS.Water(iW, MyN).Zexc = val
                        If iW < DS.GetNumberOfWalls() Then
                            DS.Water(iW + 1, MyN).Z = val
                        End If
                    Else
                        If IsDepthB = True Then
                            val = DS.Staging(iW).MyWall.Top - val
                        End If
                        DS.Water(iW, MyN).Zexc = val
                    End If
                Case Is = 2 'both sides
                    ' Both sides of wall iW, and both sides of the next wall when one exists, get
                    ' the same level.
                    If DS.UseRightWall = True Then
                        If IsDepthB = True Then
                            val = DS.Staging(iW).MyWall.Top - val
                        End If
                        DS.Water(iW, MyN).Zexc = val
                        DS.Water(iW, MyN).Z = val
                        If iW < DS.GetNumberOfWalls() Then
                            DS.Water(iW + 1, MyN).Z = val
                            DS.Water(iW + 1, MyN).Zexc = val
                        End If
                    Else
                        If IsDepthB = True Then
                            val = DS.Staging(iW).MyWall.Top - val
                        End If
                        DS.Water(iW, MyN).Zexc = val
                        DS.Water(iW, MyN).Z = val
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Lowers a water level that lies above the lowest point of the ground surface on that side
        ''' down to that point. When stage 0 already has water above the surface on this side, the
        ''' stage-0 level is kept and nothing changes. An isSide value other than -1, 0 or 1 leaves
        ''' every level unchanged.
        ''' </summary>
        Public Sub SetWaterLevelsIfNotDredge(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef isSide As Integer)
            If (DredgeScenarioStageZero(DS, isSide) = True) Then
                Exit Sub
            End If
            Select Case isSide
                Case -1 'driving side
                    If DS.Water(0, MyN).Z > FindMinElevForSurface(DS.Staging(0).S(MyN).SurfaceL) Then
                        DS.Water(0, MyN).Z = FindMinElevForSurface(DS.Staging(0).S(MyN).SurfaceL)
                    End If
                Case 0 'right side
                    ' The right-side surface limits Zexc of wall 0; with a right wall, the clipped
                    ' value is also copied to Z of wall 1, in the same way as
                    ' SetWaterLevelMultWalls.
                    If DS.Water(0, MyN).Zexc > FindMinElevForSurface(DS.Staging(0).S(MyN).SurfaceR) Then
                        DS.Water(0, MyN).Zexc = FindMinElevForSurface(DS.Staging(0).S(MyN).SurfaceR)
                        If DS.UseRightWall = True Then
                            DS.Water(1, MyN).Z = DS.Water(0, MyN).Zexc
                        End If
                    End If
                Case 1 'resisting side
                    ' With a right wall, the resisting side is checked against wall 1's right
                    ' surface; without one, wall 0's right surface is used.
                    If DS.UseRightWall = True Then
                        If DS.Water(1, MyN).Zexc > FindMinElevForSurface(DS.Staging(1).S(MyN).SurfaceR) Then
                            DS.Water(1, MyN).Zexc = FindMinElevForSurface(DS.Staging(1).S(MyN).SurfaceR)
                        End If
                    Else
                        If DS.Water(0, MyN).Zexc > FindMinElevForSurface(DS.Staging(0).S(MyN).SurfaceR) Then
                            DS.Water(0, MyN).Zexc = FindMinElevForSurface(DS.Staging(0).S(MyN).SurfaceR)
                        End If
                    End If
            End Select
        End Sub
        ''' <summary>
        ''' Reports whether stage 0, surface set 0, has water above the lowest ground point on the
        ''' given side. The caller treats this as a sign that the water was placed on purpose, such
        ''' as for a dredge case, and must not be clipped. Any IsSide value outside -1, 0 and 1
        ''' returns False.
        ''' </summary>
        Public Function DredgeScenarioStageZero(ByRef DS As DesignSection, ByRef IsSide As Integer) As Boolean
            Select Case IsSide
                Case -1
                    If DS.Water(0, 0).Z > FindMinElevForSurface(DS.Staging(0).S(0).SurfaceL) Then
                        Return True
                    End If
                Case 0
                    If DS.Water(0, 0).Zexc > FindMinElevForSurface(DS.Staging(0).S(0).SurfaceR) Then
                        Return True
                    End If
                Case 1
                    If DS.UseRightWall = True Then
                        If DS.Water(1, 0).Zexc > FindMinElevForSurface(DS.Staging(1).S(0).SurfaceR) Then
                            Return True
                        End If
                    Else
                        If DS.Water(0, 0).Zexc > FindMinElevForSurface(DS.Staging(0).S(0).SurfaceR) Then
                            Return True
                        End If
                    End If
            End Select
            Return False
        End Function
        ''' <summary>
        ''' Returns the lowest Y among the surface points; for example, Y values 5, 2 and 8 give 2.
        ''' The array needs at least one element, because an empty array fails at D(0).
        ''' </summary>
        Private Function FindMinElevForSurface(ByRef D() As Dpoint) As Double
            Dim myZ As Double = D(0).Y
            For k As Integer = 1 To D.GetUpperBound(0)
                myZ = Math.Min(myZ, D(k).Y)
            Next
            Return myZ
        End Function

        ''' <summary>
        ''' Sends an edit request to the matching dialog according to the reason codes in MyVC. Code
        ''' 500 opens soil data, code 502 opens layer data and rebuilds the 3D model when values
        ''' were accepted, and any other code goes to support or side handling. Calculated results
        ''' are reset only when Itemchanged is True at the end.
        ''' </summary>
        Public Sub HandleEditItem(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer)
            Dim Itemchanged As Boolean
            If MyVC.HasEditableItem = True Then
                If MyVC.MyReasonActs.Contains(500) = True Then
                    Dim mySFRM = New SoilData(DSindex, 1, False)
                    mySFRM.ShowDialog()
                ElseIf MyVC.MyReasonActs.Contains(502) = True Then
                    Dim WhichProperty As Boolean

                    Dim mySFRM = New LayerData(DS(DSindex).BoringIndex, DSindex, WhichProperty, True)
                    mySFRM.ShowDialog()
                    If mySFRM.GetVals = True Then
                        Project3D.update3DFEM(11)
                    End If
                Else
                    Dim mySide As Integer = -1
                    Dim myIW As Integer = -1
                    ' Code 125 is checked after code 126, so when both are present, side 0 wins.
                    If MyVC.MyReasonActs.Contains(126) = True Then
                        mySide = 1
                    End If
                    If MyVC.MyReasonActs.Contains(125) = True Then
                        mySide = 0
                    End If
                    Dim mySupportType As Integer = -1
                    mySupportType = MyVC.ReturnSupportType()
                    Dim myS As New List(Of Integer)
                    myS = MyVC.ReturnEditableItemList()
                    'additional support properties
                    Dim myS_N As Integer = -1
                    ' A non-negative support type means a support is being edited. Such an edit
                    ' needs at least one support in the section.
                    If mySupportType >= 0 Then
                        If DS(DSindex).Supports.Count = 0 Then
                            Exit Sub
                        End If
                        Dim isdec As Integer = 0
                        ' MyOrder holds a 1-based ordinal, so subtracting one gives a list index;
                        ' MyOrder(0) = 2 selects the second support in the ordered list. With no
                        ' order given, the first support is used.
                        If MyVC.MyOrder.Count > 0 Then
                            isdec = MyVC.MyOrder(0) - 1
                        End If

                        Dim SupportIndex As New List(Of Integer)
                        If MyVC.HasSide = True Then
                            If MyVC.MyReasonActs.Contains(0) = True Then mySide = 0
                            If MyVC.MyReasonActs.Contains(1) = True Then mySide = 1
                        End If
                        ' The side is clamped to the range 0 to Supports.Count - 1; with a single
                        ' support, the side becomes 0.
                        mySide = Math.Max(mySide, 0)
                        mySide = Math.Min(mySide, DS(DSindex).Supports.Count - 1)

                        ' The support list is ordered for the chosen side and type, so the ordinal
                        ' counts only the supports that match.
                        SupportIndex = GenerateOrderedSupportList(DS(DSindex), mySide, mySupportType)
                        Dim items As Integer = -1
                        If SupportIndex.Count > 0 Then
                            items = SupportIndex(isdec)
                        End If
                        If items >= 0 Then
                            Dim myfrm = New FRM_ModSupport(items, MyN, DSindex, Itemchanged)
                        End If
                    ElseIf myS_N < 0 Then
                        ' For the side branch, the side is clamped to the range 0 to the wall
                        ' count.
                        If mySide >= 0 Then 'aforce side
                            If MyVC.HasSide = True Then
                                If MyVC.MyReasonActs.Contains(0) = True Then mySide = 0
                                If MyVC.MyReasonActs.Contains(1) = True Then mySide = 1
                            End If
                            mySide = Math.Max(mySide, 0)
                            mySide = Math.Min(mySide, DS(DSindex).GetNumberOfWalls())
                        End If
                    End If
                End If
            End If
            If Itemchanged = True Then
                ResetCalculatedDesignSection(DS)
            End If
        End Sub

        ''' <summary>
        ''' Adds a surface surcharge for code 300 or a wall surcharge for code 302, checked in that
        ''' order. With LaunchForm, bitmaps are refreshed and the edit form opens on the last
        ''' surcharge in the list, which is the one just added.
        ''' </summary>
        Public Sub HandleAddSurchargeItems(ByRef P3 As Project3D_Deep, ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, Optional ByVal LaunchForm As Boolean = False)
            If (MyVC.MyReasonActs.Contains(300) = True) Then
                HandleAddSurcharge(MyVC, DS(DSindex), MyN, P3)
            ElseIf (MyVC.MyReasonActs.Contains(302) = True) Then
                HandleAddWallSurcharge(MyVC, DS(DSindex), MyN)
            End If
            If LaunchForm = True Then
                UpdateBitmapsNow(DS, False, DSindex)
                If LaunchForm = True Then
                    Dim myFRM = New FRM_EditSurfaceLoad(DS(DSindex).Surcharges.Count - 1, MyN, DSindex)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Builds a default surface strip load next to the chosen wall and adds it through
        ''' AddNewSurfaceSurcharge with no horizontal load.
        ''' </summary>
        Public Sub HandleAddSurcharge(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
            Dim mysamp As Double = 0.6
            Dim myLen As Double = 30
            Dim myOffset As Double = 2
            ' For a unit system above 1, the default pressure follows the water unit weight g. If
            ' g were 9.81, the value would be 1.5 × 9.81 = 14.715, rounded to 15, with a 10-long
            ' strip set 0.5 away from the wall.
            If DS.ProjectInfo.UnitSystem > 1 Then
                mysamp = Math.Round(DS.Staging(0).Water.g * 1.5, 0)
                myLen = 10
                myOffset = 0.5
            End If


            Dim mySide As Integer = 0

            If MyVC.MyReasonActs.Contains(126) = True Then mySide = 1
            ' The driving-side result decides whether the strip goes left of the wall (-1) or
            ' right of it (1). Any other result leaves x1 and x2 at zero.
            Dim drivingsize As Integer = DrivingSideBasic(DS, mySide, MyN)
            Dim x1 As Double
            Dim x2 As Double

            Select Case mySide
                Case Is = 0 'left wall
                    Select Case drivingsize
                        Case Is = -1
                            ' A left-side strip ends myOffset short of the wall and reaches myLen
                            ' further left. With the wall at X = 0, an offset of 2 and a length of
                            ' 30, the strip runs from -32 to -2.
                            x2 = DS.Staging(0).MyWall.X - myOffset
                            x1 = x2 - myLen
                        Case Is = 1
                            x1 = DS.Staging(0).S(MyN).SurfaceR(0).X + myOffset
                            x2 = x1 + myLen
                            ' On the right of the left wall, the strip is cut off at the right
                            ' wall so that it stays inside the excavation between the two walls.
                            If DS.UseRightWall = True Then
                                x2 = Math.Min(x2, DS.Staging(1).MyWall.X)
                            End If
                    End Select
                Case Is = 1 'right wall
                    Select Case drivingsize
                        Case Is = -1
                            x2 = DS.Staging(1).MyWall.X - myOffset
                            x1 = x2 - myLen
                        Case Is = 1
                            x1 = DS.Staging(1).S(MyN).SurfaceR(0).X + myOffset
                            x2 = x1 + myLen
                            ' On the right of the right wall, the strip is cut off at the model's
                            ' right boundary.
                            x2 = Math.Min(x2, DS.ProjectInfo.Right)
                    End Select

            End Select
            Dim y1 As Double
            Dim y2 As Double
            ' Each end of the strip takes the ground elevation at its own x for stage MyN, so the
            ' load follows the surface.
            y1 = Y_SurfaceGeneral(MyN, x1, DS, P3)
            y2 = Y_SurfaceGeneral(MyN, x2, DS, P3)
            AddNewSurfaceSurcharge(DS.Surcharges, x1, y1, x2, y2, mysamp, 0, DS, MyN)
        End Sub
        ''' <summary>
        ''' Adds a surface surcharge to section DS_Index and refreshes its bitmaps. With LaunchForm,
        ''' it also opens the edit form on the new, last-appended surcharge.
        ''' </summary>
        Public Sub AddNewSurfaceSurchargeWithForm(ByRef DS() As DesignSection, ByVal DS_Index As Integer, ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal MyQz As Double, ByVal MyQx As Double, ByRef StageCur As Integer, Optional ByVal LaunchForm As Boolean = False)
            AddNewSurfaceSurcharge(DS(DS_Index).Surcharges, MyX1, MyY1, MyX2, MyY2, MyQz, MyQx, DS(DS_Index), StageCur)
            UpdateBitmapsNow(DS, False, DS_Index)
            If LaunchForm = True Then
                Dim mysurform = New FRM_EditSurfaceLoad(DS(DS_Index).Surcharges.Count - 1, StageCur, DS_Index)
            End If
        End Sub
        Public Sub AddNewSurfaceSurcharge(ByRef MySUR As List(Of Surcharge), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal MyQz As Double, ByVal MyQx As Double, ByRef DS As DesignSection, ByRef StageCur As Integer)
            ' The stage count is refreshed first, so the per-stage load arrays match the current
            ' staging.
            DS.Nstages = DS.GetNumberOfStages()
            Dim Nst As Integer = DS.Nstages
            MySUR.Add(New Surcharge)
            Dim n As Integer = MySUR.Count - 1
            ' The name is the surcharge's list index at the time it is created.
            MySUR(n).Name = n
            ' The ends are swapped when given right to left, so X1 is always the smaller
            ' coordinate.
            If MyX1 > MyX2 Then
                Dim DUM As Double = MyX2
                MyX2 = MyX1
                MyX1 = DUM
            End If
            MySUR(n).X1 = MyX1
            MySUR(n).X2 = MyX2
            ' Side is judged against the stage-0 wall only; a strip that starts at or left of the
            ' wall counts as left.
            If MyX1 <= DS.Staging(0).MyWall.X Then
                MySUR(n).IsAtleft = True
            Else
                MySUR(n).IsAtleft = False
            End If
            MySUR(n).IsSurface = True
            MySUR(n).IsElastic = True
            MySUR(n).IsOnWall = False
            MySUR(n).KeepBehindWall = False
            ' XkeepBack is the gap from the wall to the strip's nearer end: X2 for a left strip
            ' and X1 for a right one. For example, a strip from -32 to -2 with the wall at 0 gives
            ' 2.
            If MySUR(n).IsAtleft = True Then
                MySUR(n).XkeepBack = Math.Abs(DS.Staging(0).MyWall.X - MyX2)
            Else
                MySUR(n).XkeepBack = Math.Abs(DS.Staging(0).MyWall.X - MyX1)
            End If
            MySUR(n).RedimPreserveStages(Nst)
            ' The loop runs to Nst inclusive, matching the upper bound given to
            ' RedimPreserveStages. Each stage gets uniform loads and starts inactive.
            For i As Integer = 0 To Nst
                MySUR(n).Q(i).qX1 = MyQx
                MySUR(n).Q(i).qX2 = MyQx
                MySUR(n).Q(i).qZ1 = MyQz
                MySUR(n).Q(i).qZ2 = MyQz
                MySUR(n).SetActive(i, False)
                'commit
                AdjustSurfaceSurcharge(MySUR(n), DS)
            Next
            ' After every stage has been deactivated, the surcharge is activated from StageCur.
            ActivateSurcharge(MySUR(n), True, StageCur, Nst)
        End Sub
        ''' <summary>
        '''handles forced wall surcharge
        ''' </summary>
        Public Sub HandleAddWallSurcharge(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS As DesignSection, ByRef MyN As Integer)
            ' Adds two stacked horizontal load bands on the wall face, one under the other, each
            ' myOffset tall.
            Dim coords(3) As Double
            Dim mysampX As Double = 0.24
            Dim mysampZ As Double = 0.1
            Dim myOffset As Double = 10
            Dim CheckStab As Boolean = True
            Dim myOff As Double = 2
            'check units
            If DS.ProjectInfo.UnitSystem > 1 Then
                mysampX = Math.Round(DS.Staging(0).Water.g * 1.1, 0)
                mysampZ = Math.Round(DS.Staging(0).Water.g * 0.5, 0)
                myOffset = 3.5
            End If
            Dim mySide As Integer = 0
            If MyVC.MyReasonActs.Contains(126) = True Then mySide = 1
            Dim drivingsize As Integer = DrivingSideBasic(DS, mySide, MyN)
            Dim x1 As Double
            Dim drv As Double
            Dim DY2 As Double
            Dim DY1 As Double
            ' The bands hang from the active wall top for this stage. For example, with a top of
            ' 20 and an offset of 10, the first band covers 20 to 10 and the second 10 to 0.
            DY1 = DS.ReturnActiveWallTop(DS.MyWall(mySide), MyN, mySide, True)
            DY2 = DY1 - myOffset
            drv = DY2 - myOffset
            Select Case mySide
                Case Is = 0 'left wall
                    Select Case drivingsize
                        Case Is = -1
                            x1 = DS.Staging(0).MyWall.X
                        Case Is = 1
                            x1 = DS.Staging(0).S(MyN).SurfaceR(0).X + myOff
                            ' When the driving side is to the right, both magnitudes change sign
                            ' so the loads push the other way.
                            mysampX = mysampX * -1
                            mysampZ = mysampZ * -1
                    End Select
                Case Is = 1 'right wall
                    Select Case drivingsize
                        Case Is = -1
                            x1 = DS.Staging(1).MyWall.X
                        Case Is = 1
                            x1 = DS.Staging(1).S(MyN).SurfaceR(0).X + myOff
                            mysampX = mysampX * -1
                            mysampZ = mysampZ * -1
                    End Select

            End Select
            ' Both calls pass 0 as the vertical load, so each band is purely horizontal; the
            ' second band uses the mysampZ value as its horizontal magnitude.
            AddNewWallSurcharge(DS, MyN, x1, DY1, x1, DY2, 0, mysampX, mySide)
            ' CheckStab is set True above, so the second band is added.
            If CheckStab = True Then
                AddNewWallSurcharge(DS, MyN, x1, DY2, x1, drv, 0, mysampZ, mySide)
            End If

        End Sub
        ''' <summary>
        ''' Adds a wall surcharge to section DS_Index on wall Windx and refreshes bitmaps. With
        ''' LaunchForm, it also opens the edit form on the last surcharge.
        ''' </summary>
        Public Sub AddNewWallSurchargeWithForm(ByRef DS() As DesignSection, ByVal DS_Index As Integer, ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal MyQz As Double, ByVal MyQx As Double, ByRef StageCur As Integer, ByRef Windx As Integer, Optional ByVal LaunchForm As Boolean = False)
            AddNewWallSurcharge(DS(DS_Index), StageCur, MyX1, MyY1, MyX2, MyY2, MyQz, MyQx, Windx)
            UpdateBitmapsNow(DS, False, DS_Index)
            If LaunchForm = True Then
                Dim mysurform = New FRM_EditSurfaceLoad(DS(DS_Index).Surcharges.Count - 1, StageCur, DS_Index)
            End If
        End Sub
        ''' <summary>
        ''' Passes on to the list-based overload, using the section's own Surcharges list.
        ''' </summary>
        Public Sub AddNewWallSurcharge(ByRef DS As DesignSection, ByRef StageCur As Integer, ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal MyQz As Double, ByVal MyQx As Double, ByVal Windx As Integer)
            AddNewWallSurcharge(DS.Surcharges, MyX1, MyY1, MyX2, MyY2, MyQz, MyQx, DS, StageCur, Windx)
        End Sub
        ''' <summary>
        ''' Creates a vertical band load on wall Windx. Unlike the surface version, its elevations
        ''' are stored in every stage's Q entry.
        ''' </summary>
        Public Sub AddNewWallSurcharge(ByRef MySUR As List(Of Surcharge), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal MyQz As Double, ByVal MyQx As Double, ByRef DS As DesignSection, ByRef StageCur As Integer, ByRef Windx As Integer)
            DS.Nstages = DS.GetNumberOfStages()
            Dim Nst As Integer = DS.Nstages
            MySUR.Add(New Surcharge)
            Dim n As Integer = MySUR.Count - 1
            MySUR(n).Name = n
            ' The ends are ordered so that Y1 is the upper elevation and Y2 the lower one.
            If MyY1 <= MyY2 Then
                Dim DUM As Double = MyY2
                MyY2 = MyY1
                MyY1 = DUM
            End If
            MySUR(n).WallIndex = Windx
            MySUR(n).X1 = MyX1
            MySUR(n).X2 = MyX2
            ' Wall loads are always marked as on the left, so XkeepBack is measured from X2.
            MySUR(n).IsAtleft = True
            MySUR(n).IsSurface = False
            MySUR(n).IsElastic = True
            MySUR(n).IsOnWall = True
            MySUR(n).KeepBehindWall = False
            If MySUR(n).IsAtleft = True Then
                MySUR(n).XkeepBack = Math.Abs(DS.Staging(0).MyWall.X - MyX2)
            Else
                MySUR(n).XkeepBack = Math.Abs(DS.Staging(0).MyWall.X - MyX1)
            End If
            MySUR(n).RedimPreserveStages(Nst)
            ' Stages 0 to Nst all get the same band and loads and start inactive. Activation from
            ' StageCur follows the loop.
            For i As Integer = 0 To Nst
                MySUR(n).Q(i).Z1 = MyY1
                MySUR(n).Q(i).Z2 = MyY2
                MySUR(n).Q(i).qX1 = MyQx
                MySUR(n).Q(i).qX2 = MyQx
                MySUR(n).Q(i).qZ1 = MyQz
                MySUR(n).Q(i).qZ2 = MyQz
                MySUR(n).SetActive(i, False)
            Next
            ActivateSurcharge(MySUR(n), True, StageCur, Nst)
        End Sub
        ''' <summary>
        ''' Adds a train load to the parent design section of DS_Index, not to DS_Index itself. It
        ''' then sets the embankment base points of the new train in every stage and re-checks the
        ''' links between sections.
        ''' </summary>
        Public Sub AddNewTrainSurchargeWithForm(ByRef P3 As Project3D_Deep, ByRef DS() As DesignSection, ByVal DS_Index As Integer, ByVal MyX1 As Double, ByRef StageCur As Integer, Optional ByVal LaunchForm As Boolean = False)
            Dim nM As Integer = GetMyDSparent(DS, DS_Index)
            AddNewTrainLoad(DS(nM), StageCur, MyX1, P3)
            UpdateBitmapsNow(DS, False, DS_Index)
            Dim n As Integer = DS(nM).Trains.Count - 1
            DS(nM).Trains(n).SetEmbankmentBasePTSallStages(DS(nM), P3)
            ExamineAllLinks(nM, DS)
        End Sub
        ''' <summary>
        ''' Creates an embankment-mounted double-track load at MyX1 and appends it to the section's
        ''' Trains list. It first makes sure the project has at least one train section.
        ''' </summary>
        Public Sub AddNewTrainLoad(ByRef DS As DesignSection, ByRef StageCur As Integer, ByRef MyX1 As Double, ByRef P3 As Project3D_Deep)
            If P3.TrainSections.Count = 0 Then
                Dim NewTmp As New TrainSection(False)
                NewTmp.SetUSstandard(DS.ProjectInfo.UnitSystem)
                NewTmp.TAG = "TRAINSEC_0"
                P3.TrainSections.Add(NewTmp)

            End If

            Dim mtl As New TrainTrackLoad
            mtl.HasEmbankment = True
            ' The track level is set 3 above the ground in unit systems up to 1, or 0.9 above it
            ' otherwise.
            Dim factors As Double = 3
            If P3.GeneralInfo.UnitSystem > 1 Then
                factors = 0.9
            End If
            Dim myEL As Double = Y_SurfaceGeneral(StageCur, MyX1, DS, P3) + factors
            mtl.EL = myEL
            mtl.HasEmbankment = True
            mtl.SetDefatultDoubleTrackWithEmbankment(DS.ProjectInfo)
            Dim NST As Integer = DS.GetNumberOfStages
            mtl.SetNumberOfStages(NST, False)
            ' The load is sized to every stage and then activated starting at StageCur.
            mtl.ActivateFrom(StageCur)
            mtl.x = MyX1
            ' Every train in the load refers to the first train section in the project, which may
            ' be an existing one rather than the default created above.
            For k As Integer = 0 To mtl.Trains.Count - 1
                mtl.Trains(k).TrainSectionTag = P3.TrainSections(0).TAG
            Next
            DS.Trains.Add(mtl)
        End Sub
        ''' <summary>
        ''' Like the other overload, but with no embankment and with nTracks symmetrical tracks. The
        ''' track level is placed exactly at the ground surface in both unit systems.
        ''' </summary>
        Public Sub AddNewTrainLoad(ByRef DS As DesignSection, ByRef StageCur As Integer, ByRef MyX1 As Double, ByRef P3 As Project3D_Deep, ByRef WidthMax As Double, ByRef nTracks As Integer)
            If P3.TrainSections.Count = 0 Then
                Dim NewTmp As New TrainSection(False)
                NewTmp.SetUSstandard(DS.ProjectInfo.UnitSystem)
                NewTmp.TAG = "TRAINSEC_0"
                P3.TrainSections.Add(NewTmp)

            End If

            Dim mtl As New TrainTrackLoad
            mtl.HasEmbankment = False
            Dim factors As Double = 0
            If P3.GeneralInfo.UnitSystem > 1 Then
                factors = 0
            End If
            Dim myEL As Double = Y_SurfaceGeneral(StageCur, MyX1, DS, P3) + factors
            mtl.EL = myEL
            mtl.HasEmbankment = False
            mtl.SetTracksForNumberTracksSymmetrical(DS.ProjectInfo, nTracks)
            Dim NST As Integer = DS.GetNumberOfStages
            mtl.SetNumberOfStages(NST, False)
            mtl.ActivateFrom(StageCur)
            mtl.x = MyX1
            For k As Integer = 0 To mtl.Trains.Count - 1
                mtl.Trains(k).TrainSectionTag = P3.TrainSections(0).TAG
            Next
            DS.Trains.Add(mtl)
        End Sub
        ''' <summary>
        ''' Adds one default stone column whose top is at Z1 and whose length L is Z1 - Z2; Z1 = 10
        ''' and Z2 = -5 give L = 15.
        ''' </summary>
        Public Sub AddNewStoneColumn(ByRef DS As DesignSection, ByRef MyX1 As Double, ByRef Z1 As Double, ByRef Z2 As Double, ByRef MyN As Integer, OptShowFRM As Boolean)
            Dim NewMT As New StoneColumn
            NewMT.SetDefault(DS.ProjectInfo.UnitSystem)
            NewMT.x = MyX1
            NewMT.z = Z1
            NewMT.L = Z1 - Z2
            Dim nst As Integer = DS.GetNumberOfStages
            ' The zone's active flags are reset for every stage, then set for stage MyN. The zone
            ' points are rebuilt after the position and length have been set.
            NewMT.MyZone.ResetActive(nst)
            NewMT.MyZone.SetActive(True, MyN, nst)
            NewMT.ResetZonePoints()
            ' One stage-property entry for stage MyN is added, with OCR 1 and soil index 1.
            Dim myNewSTTMT As New SoilZoneStageProperties
            myNewSTTMT.MyStage = MyN
            myNewSTTMT.OCR = 1
            myNewSTTMT.SoilIndex = 1
            NewMT.MyZone.StageProperties.Add(myNewSTTMT)
            DS.StoneColumns.Add(NewMT)

        End Sub

        ''' <summary>
        ''' Adds a row of identical stone columns from the smaller to the larger x. The first column
        ''' is built in full and each further one is a clone moved to its own x.
        ''' </summary>
        Public Sub AddNewStoneColumnGroup(ByRef DS As DesignSection, ByRef MyX1 As Double, ByRef Z1 As Double, ByRef Z2 As Double, ByRef MyN As Integer, OptShowFRM As Boolean, ByRef Spacing As Double, ByRef MyX2 As Double)
            Dim NewMT As New StoneColumn
            NewMT.SetDefault(DS.ProjectInfo.UnitSystem)
            NewMT.x = Math.Min(MyX1, MyX2)
            NewMT.z = Z1
            NewMT.L = Z1 - Z2
            Dim nst As Integer = DS.GetNumberOfStages
            NewMT.MyZone.ResetActive(nst)
            NewMT.MyZone.SetActive(True, MyN, nst)
            NewMT.ResetZonePoints()
            Dim myNewSTTMT As New SoilZoneStageProperties
            myNewSTTMT.MyStage = MyN
            myNewSTTMT.OCR = 1
            myNewSTTMT.SoilIndex = 1
            NewMT.MyZone.StageProperties.Add(myNewSTTMT)
            DS.StoneColumns.Add(NewMT)
            'create all the columsn
            Dim S As Double = Math.Min(MyX1, MyX2) + Spacing
            Dim x2 As Double = Math.Max(MyX1, MyX2)
            Dim sSpac As Double = Spacing
            For i As Double = S To x2 Step sSpac
                Dim NMT As New StoneColumn
                NMT = NewMT.clone
                NMT.x = i
                ' The zone points are rebuilt for each clone, so its zone follows the new x.
                NMT.ResetZonePoints()
                DS.StoneColumns.Add(NMT)
            Next


        End Sub
        ''' <summary>
        ''' Like the other group overload, but each column is a clone of oBase, and the row runs
        ''' from MyX1 toward MyX2 in whichever direction that is.
        ''' </summary>
        Public Sub AddNewStoneColumnGroup(ByRef DS As DesignSection, ByRef MyX1 As Double, ByRef Z1 As Double, ByRef Z2 As Double, ByRef MyN As Integer, OptShowFRM As Boolean, ByRef Spacing As Double, ByRef MyX2 As Double, ByRef oBase As StoneColumn)
            Dim NewMT As New StoneColumn
            NewMT.SetDefault(DS.ProjectInfo.UnitSystem)
            NewMT = oBase.clone
            NewMT.x = MyX1
            NewMT.z = Z1
            NewMT.L = Z1 - Z2
            Dim nst As Integer = DS.GetNumberOfStages
            NewMT.MyZone.ResetActive(nst)
            NewMT.MyZone.SetActive(True, MyN, nst)
            NewMT.ResetZonePoints()
            Dim myNewSTTMT As New SoilZoneStageProperties
            myNewSTTMT.MyStage = MyN
            myNewSTTMT.OCR = 1
            myNewSTTMT.SoilIndex = 1
            ' The new stage entry takes its soil index from oBase's first stage entry when one
            ' exists; otherwise the index stays at 1.
            If oBase.MyZone.StageProperties.Count > 0 Then
                myNewSTTMT.SoilIndex = oBase.MyZone.StageProperties(0).SoilIndex
            End If

            NewMT.MyZone.StageProperties.Add(myNewSTTMT)


            DS.StoneColumns.Add(NewMT)
            'create all the columsn
            Dim Spac As Double = Spacing
            ' A negative step lets the row go leftward. For example, MyX1 = 10, MyX2 = 0 and
            ' spacing 3 give columns at 10, 7, 4 and 1.
            If MyX2 < MyX1 Then
                Spac = Spac * -1
            End If
            Dim S As Double = MyX1 + Spac

            Dim x2 As Double = MyX2
            Dim sSpac As Double = Spac
            For i As Double = S To x2 Step sSpac
                Dim NMT As New StoneColumn
                NMT = NewMT.clone
                NMT.x = i
                NMT.ResetZonePoints()
                DS.StoneColumns.Add(NMT)
            Next


        End Sub
        ''' <summary>
        ''' Clears every stone column from the parent design section after the user confirms. Links
        ''' between sections are re-checked afterwards, and when the section has no columns, no
        ''' prompt is shown.
        ''' </summary>
        Public Sub AskDeleteAllStoneColumns(ByRef nDES As Integer, ByRef P3 As Project3D_Deep)

            Dim girdex As Integer = GetMyDSparent(P3.DesignSections, nDES)
            Dim DesSec = P3.DesignSections(girdex)
            If DesSec.StoneColumns.Count = 0 Then Exit Sub


            Dim myres = MsgBox("This action will permanently delete all stone columns in this design section. Would you like to proceed?", MsgBoxStyle.YesNo, MyProgName & ": Warning")

            If myres = vbYes Then
                DesSec.StoneColumns.Clear()
                ExamineAllLinks(girdex, P3.DesignSections)
            End If

        End Sub


#End Region
    End Class
End Module
