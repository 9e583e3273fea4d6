' Creates new supports for a design section and appends them to a support list: rakers, rakers
' carried by a pile, floor slabs, fixity points, and MSE reinforcements placed singly or in
' layered groups. It also adds tie-down support elements hung from a slab support or a tunnel
' instance. Each Add... wrapper works out coordinates or asks the user for a choice, then calls
' its AddNew... worker. The workers share one sequence: advance the section's tag manager and take
' a support tag, size the per-stage arrays, fill defaults and geometry, activate the support from
' a given stage onward, set end fixity and refresh the section bitmaps. Wrappers that open
' FRM_ModSupport pass DS.Supports.Count - 1, so they expect the new support to be the last entry
' in DS.Supports.
Option Explicit On

Partial Module MOD_DeepCommandCenter

    Partial Public Class DeepCommandCenters

        ''' <summary>
        ''' Adds a raker from (MyX1, MyY1) toward (MyX2, MyY2). Its angle is forced into the allowed
        ''' bands, its free length is the point-to-point distance, and its X is moved onto the wall
        ''' or the ground surface according to the side it points to.
        ''' </summary>
        Public Sub AddNewRaker(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MySPR As List(Of MOD_Supports.Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal Lfix As Double, ByVal MyT As MOD_Struts.Strut, ByVal nSectionCur As Integer, ByVal MyWallIndex As Integer, ByRef StageCur As Integer, ByRef DS As MOD_DesignSection.DesignSection, Optional ByVal HeelIndex As Integer = -1)

            Dim l, i As Integer
            Dim A, L2 As Double

            Dim NStagesCur As Integer = P3.DesignSections(nSectionCur).GetNumberOfStages()
            ' The tag counter is advanced before the support exists. The current tag is then read
            ' back and passed with DS to AdjustSupportTagAndCounterIfNotUnique.
            DS.TagManager.SetNextTagSupport()

            MySPR.Add(New MOD_Supports.Support())
            ' The new support is always the last entry, so i indexes it for the rest of the
            ' method.
            i = MySPR.Count - 1

            MySPR(i).Tag = DS.TagManager.ReturnCurrentSupportTag()
            DS.TagManager.AdjustSupportTagAndCounterIfNotUnique(DS, MySPR(i).Tag)

            Call MOD_Supports.Redim_Support_Nstages(MySPR(i), NStagesCur, MyWallIndex)
            MySPR(i).WallIndexEnd = -1

            ' The inclusive loop writes indices 0 through NStagesCur, so the arrays sized by
            ' Redim_Support_Nstages must hold NStagesCur + 1 entries.
            For l = 0 To NStagesCur Step 1
                MySPR(i).wL(l) = 0.6 '(default preloading factor - 60%)
                MySPR(i).ThermalE(l) = 0.0# '(default no thermal support )
                MySPR(i).Temperature(l) = 0.0# 'default as no temperature applied here )
                MySPR(i).PaccidentH(l) = 0.0#
                MySPR(i).PaccidentY(l) = 0.0#
            Next

            MySPR(i).BetaTemp = 0.7 '(default)

            MySPR(i).Z = MyY1
            MySPR(i).X = MyX1
            MySPR(i).Type = 2
            MySPR(i).Index = 0
            ' Gives the angle in degrees of the line from the end point to the start point.
            ' Example: start (10, 5) and end (4, 2) give atan(3/6) = 26.57. Start (4, 5) and end
            ' (10, 2) give atan(3/-6) = -26.57, then 180 is added because the end lies to the
            ' right, giving 153.43. Equal X values give +90 or -90 from the infinite slope, which
            ' the checks below turn into 70 or leave at the -70 limit.
            A = Math.Atan((MyY1 - MyY2) / (MyX1 - MyX2)) * 180.0# / Math.PI
            If MyX2 > MyX1 Then A += 180.0#
            MySPR(i).Angle = Math.Round(A, 2)

            MySPR(i).Rfix = 50.0#
            ' Keeps the angle within -70 to 260 degrees. Together with the two checks below, the
            ' stored angle never lies strictly between 70 and 120, so a vertical 90 becomes 70 and
            ' 100 becomes 120.
            Select Case MySPR(i).Angle
                Case Is < -70.0#
                    MySPR(i).Angle = -70.0
                Case Is > 260.0#
                    MySPR(i).Angle = 260
            End Select

            If MySPR(i).Angle > 70.0# And MySPR(i).Angle <= 90.0# Then
                MySPR(i).Angle = 70.0#
            End If
            If MySPR(i).Angle > 90.0# And MySPR(i).Angle <= 120.0# Then
                MySPR(i).Angle = 120
            End If
            ' UnitSystem 1 gives a spacing of 15; any other value gives 4.
            If P3.DesignSections(nSectionCur).MyInfo.UnitSystem = 1 Then
                MySPR(i).S = 15.0#
            Else
                MySPR(i).S = 4.0#
            End If
            ' Free length is the straight-line distance, rounded to 2 decimals. For example, (10,
            ' 5) to (4, 2) gives sqrt(45) = 6.71, and there is no fixed length.
            L2 = ((MyX1 - MyX2) ^ 2.0# + (MyY1 - MyY2) ^ 2.0#) ^ 0.5
            MySPR(i).Lfree = Math.Round(L2, 2)
            MySPR(i).Lfix = 0.0#
            MySPR(i).Kx = 0.0#
            MySPR(i).IsPermanent = False '(default)  '''(not a permanent support)

            MySPR(i).WaleBeamIndex = -1
            MySPR(i).WaleBeamIndexEnd = -1

            ' Activates the support from StageCur onward, passing the total stage count for both
            ' count arguments.
            Call MOD_DesignSection.ActivateSupportForStages(MySPR(i), True, False, StageCur, NStagesCur, NStagesCur)
            ' After clamping, the cosine is positive exactly for angles from -70 to 70, and then X
            ' moves to the wall's X. Angles from 120 to 260 instead take the first surface point
            ' of the stage on the wall's side: Stages for wall 0, StagesR for wall 1. Any other
            ' MyWallIndex keeps MyX1. Z stays at MyY1 either way.
            If Math.Cos(MySPR(i).Angle * Math.PI / 180.0#) > 0.0# Then
                MySPR(i).X = P3.DesignSections(nSectionCur).MyWall(MyWallIndex).X
            Else
                If MyWallIndex = 0 Then
                    MySPR(i).X = P3.DesignSections(nSectionCur).Stages(StageCur).SurfaceR(0).X
                ElseIf MyWallIndex = 1 Then
                    MySPR(i).X = P3.DesignSections(nSectionCur).StagesR(StageCur).SurfaceR(0).X
                End If

            End If

            Call MOD_DesignSection.SetSupportEndFix(MySPR(i), True, True, 0, NStagesCur, NStagesCur)
            Call UpdateBitmapsNow(P3.DesignSections, False, nSectionCur)
            ' WallIndexEnd is set to -1 again after the fixity and bitmap calls, so the raker
            ' leaves this method with no end wall.
            MySPR(i).WallIndexEnd = -1

            ' Any non-negative HeelIndex links the raker to that heel block; a negative value
            ' leaves it unlinked with index -1.
            If HeelIndex >= 0 Then
                MySPR(i).IsConnectedToHeelBlock = True
                MySPR(i).HeelBlockConnectionIndex = HeelIndex
            Else
                MySPR(i).IsConnectedToHeelBlock = False
                MySPR(i).HeelBlockConnectionIndex = -1

            End If

        End Sub


        ''' <summary>
        ''' Both branches add the pile raker the same way; LaunchForm only adds the support form and
        ''' the link check for section DS_Index.
        ''' </summary>
        Public Sub AddNewRakerPileWithForm(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MySPR As List(Of MOD_Supports.Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal Lfix As Double, ByVal MyT As MOD_Struts.Strut, ByVal DS_Index As Integer, ByVal MyWallIndex As Integer, ByRef StageCur As Integer, ByRef DS As MOD_DesignSection.DesignSection, Optional ByVal HeelIndex As Integer = -1, Optional LaunchForm As Boolean = False)
            If LaunchForm Then
                Call Me.AddNewRakerPile(P3, MySPR, MyX1, MyY1, MyX2, MyY2, Lfix, MyT, DS_Index, MyWallIndex, StageCur, DS, HeelIndex)
                ' The form receives DS.Supports.Count - 1, which is the new raker only when MySPR
                ' is DS.Supports.
                Dim MyFrm As New FRM_ModSupport(DS.Supports.Count - 1, StageCur, DS_Index, False)
                MOD_DesignSection.ExamineAllLinks(DS_Index, P3.DesignSections)
            Else
                Call Me.AddNewRakerPile(P3, MySPR, MyX1, MyY1, MyX2, MyY2, Lfix, MyT, DS_Index, MyWallIndex, StageCur, DS, HeelIndex)

            End If

        End Sub
        ''' <summary>
        ''' Follows the same steps as AddNewRaker, but the raker is backed by a pile. Its free
        ''' length is a fixed default chosen by unit system, and the rest of the point-to-point
        ''' distance becomes fixed length; both values are copied into a FootingPile with one length
        ''' section.
        ''' </summary>
        Public Sub AddNewRakerPile(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MySPR As List(Of MOD_Supports.Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal Lfix As Double, ByVal MyT As MOD_Struts.Strut, ByVal nSectionCur As Integer, ByVal MyWallIndex As Integer, ByRef StageCur As Integer, ByRef DS As MOD_DesignSection.DesignSection, Optional ByVal HeelIndex As Integer = -1)

            Dim l, i As Integer
            Dim A, L2 As Double

            Dim NStagesCur As Integer = P3.DesignSections(nSectionCur).GetNumberOfStages()
            DS.TagManager.SetNextTagSupport()

            MySPR.Add(New MOD_Supports.Support())
            i = MySPR.Count - 1

            MySPR(i).Tag = DS.TagManager.ReturnCurrentSupportTag()
            DS.TagManager.AdjustSupportTagAndCounterIfNotUnique(DS, MySPR(i).Tag)

            Call MOD_Supports.Redim_Support_Nstages(MySPR(i), NStagesCur, MyWallIndex)
            MySPR(i).WallIndexEnd = -1
            For l = 0 To NStagesCur Step 1
                MySPR(i).wL(l) = 0.6 '(default preloading factor - 60%)
                MySPR(i).ThermalE(l) = 0.0# '(default no thermal support )
                MySPR(i).Temperature(l) = 0.0# 'default as no temperature applied here )
                MySPR(i).PaccidentH(l) = 0.0#
                MySPR(i).PaccidentY(l) = 0.0#
            Next

            MySPR(i).BetaTemp = 0.7 '(default)

            MySPR(i).Z = MyY1
            MySPR(i).X = MyX1
            MySPR(i).Type = 7
            MySPR(i).Index = 0
            A = Math.Atan((MyY1 - MyY2) / (MyX1 - MyX2)) * 180.0# / Math.PI
            If MyX2 > MyX1 Then A += 180.0#
            MySPR(i).Angle = Math.Round(A, 2)

            MySPR(i).Rfix = 50.0#
            Select Case MySPR(i).Angle
                Case Is < -70.0#
                    MySPR(i).Angle = -70.0
                Case Is > 260.0#
                    MySPR(i).Angle = 260
            End Select

            If MySPR(i).Angle > 70.0# And MySPR(i).Angle <= 90.0# Then
                MySPR(i).Angle = 70.0#
            End If
            If MySPR(i).Angle > 90.0# And MySPR(i).Angle <= 120.0# Then
                MySPR(i).Angle = 120
            End If
            ' UnitSystem 1 gives S 15 and Lfree 10; any other value gives S 4 and Lfree 5.
            If P3.DesignSections(nSectionCur).MyInfo.UnitSystem = 1 Then
                MySPR(i).S = 15.0#
                MySPR(i).Lfree = 10.0#
            Else
                MySPR(i).S = 4.0#
                MySPR(i).Lfree = 5.0#
            End If
            L2 = ((MyX1 - MyX2) ^ 2.0# + (MyY1 - MyY2) ^ 2.0#) ^ 0.5
            ' Fixed length is the rounded distance minus the default free length. Example, with
            ' UnitSystem 1 and points 14.0 apart: Lfree 10, Lfix 4.0. A raker shorter than Lfree
            ' gives a negative Lfix, which is copied to the pile unchanged.
            MySPR(i).Lfix = Math.Round(L2, 2) - MySPR(i).Lfree
            MySPR(i).Kx = 0.0#
            MySPR(i).IsPermanent = False '(default)  '''(not a permanent support)

            MySPR(i).WaleBeamIndex = -1
            MySPR(i).WaleBeamIndexEnd = -1

            Call MOD_DesignSection.ActivateSupportForStages(MySPR(i), True, False, StageCur, NStagesCur, NStagesCur)

            'pile initialization
            MySPR(i).MyPile = New MOD_Footings.FootingPile()
            ' The pile name follows the support's position in the list, so the fourth support (i =
            ' 3) becomes "P4".
            MySPR(i).MyPile.MyPile.MyPile.Name = "P" & CStr(i + 1)
            MySPR(i).MyPile.MyPile.MyPile.Type = 1 'always circular
            MySPR(i).MyPile.MyPile.MyPile.GeneralType = 0 'reinforced concrete pile'
            MySPR(i).MyPile.MyPile.MyPile.Angle = MySPR(i).Angle
            ' Pile X and Z copy the clicked start point before the support's X is moved below, so
            ' the pile keeps MyX1 even when the support moves onto the wall or surface.
            MySPR(i).MyPile.MyPile.MyPile.X = MySPR(i).X
            MySPR(i).MyPile.MyPile.MyPile.Z = MySPR(i).Z
            MySPR(i).MyPile.MyPile.MyPile.Angle = MySPR(i).Angle
            ' Type is 4 only while the pile's length section and detailed section are set up, then
            ' reset to 7, so the stored support ends as type 7.
            MySPR(i).Type = 4 'as drilled concrete pile
            MySPR(i).MyPile.MyPile.MyPile.PileInstallMethod = 1
            ' Ltotal equals the rounded point-to-point distance, since Lfix was derived as that
            ' distance minus Lfree; NewLi is a single section spanning all of it.
            Dim Ltotal As Double = MySPR(i).Lfree + MySPR(i).Lfix
            Dim NewLi As New Lsection(Ltotal, 0)

            MySPR(i).MyPile.MyPile.MyPile.Lfree = MySPR(i).Lfree
            MySPR(i).MyPile.MyPile.MyPile.Lfix = MySPR(i).Lfix
            MySPR(i).MyPile.MyPile.MyPile.Li.Add(NewLi)
            ' The detailed section is rebuilt only after Lfree, Lfix and the single Li entry are
            ' in place.
            Call MySPR(i).MyPile.ResetDetailedSection(P3)
            MySPR(i).Type = 7

            ' X is moved by the same rule as in AddNewRaker: wall X for a positive cosine,
            ' otherwise the stage surface on the wall's side.
            If Math.Cos(MySPR(i).Angle * Math.PI / 180.0#) > 0.0# Then
                MySPR(i).X = P3.DesignSections(nSectionCur).MyWall(MyWallIndex).X
            Else
                If MyWallIndex = 0 Then
                    MySPR(i).X = P3.DesignSections(nSectionCur).Stages(StageCur).SurfaceR(0).X
                ElseIf MyWallIndex = 1 Then
                    MySPR(i).X = P3.DesignSections(nSectionCur).StagesR(StageCur).SurfaceR(0).X
                End If
            End If
            Call MOD_DesignSection.SetSupportEndFix(MySPR(i), True, True, 0, NStagesCur, NStagesCur)
            Call UpdateBitmapsNow(P3.DesignSections, False, nSectionCur)
            MySPR(i).WallIndexEnd = -1
            ' The heel block link is always cleared here, whatever HeelIndex was passed.
            MySPR(i).IsConnectedToHeelBlock = False
            MySPR(i).HeelBlockConnectionIndex = -1

        End Sub

        ''' <summary>
        ''' Places a floor slab at the elevation given by SetSupportElevation. It starts at the wall
        ''' or at the excavation surface depending on the driving side, and its default length is
        ''' handed to AddNewFloorSlab.
        ''' </summary>
        Public Sub AddFloorSlab(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef DS As MOD_DesignSection.DesignSection, ByRef DS_Index As Integer,
                                 ByRef MyN As Integer, ByRef Windex As Integer, ByRef val As Double,
                                Optional ByVal IsDepth As Boolean = False, Optional LaunchForm As Boolean = False)

            Dim x0 As Double
            Dim y0 As Double
            Dim xEnd As Double
            Dim yEnd As Double
            Dim mx As Double
            Dim myEl As Double = SetSupportElevation(val, DS, Windex, MyN, IsDepth)
            ' A negative Windex is treated as wall 0 for the X lookup.
            Dim WallIndex As Integer = Math.Max(Windex, 0)
            Dim DwndEx As Integer = -1

            Dim Driver As Integer = DrivingSideBasic(DS, Windex, MyN)
            Dim LdefMax As Double = 50.0

            If DS.ProjectInfo.UnitSystem > 1 Then
                LdefMax = 18.0
            End If
            ' The default length is two thirds of 50 for UnitSystem 1 or lower, or of 18
            ' otherwise, rounded: 33 or 12.
            LdefMax = Math.Round(LdefMax * 2 / 3, 0)


            ' Driver -1 takes the first surface point of stage 0 on that wall's side, and Driver 1
            ' takes that wall's X. Any other Driver leaves x0 at 0.
            Select Case WallIndex
                Case 0
                    If Driver = -1 Then
                        x0 = DS.Staging(0).S(0).SurfaceR(0).X ''Left side
                    ElseIf Driver = 1 Then
                        x0 = DS.Staging(0).MyWall.X
                    End If


                Case 1
                    If Driver = -1 Then
                        x0 = DS.Staging(1).S(0).SurfaceR(0).X ''Left side

                    ElseIf Driver = 1 Then
                        x0 = DS.Staging(1).MyWall.X

                    End If

            End Select
            ' With a right wall the slab is anchored on wall 0, gets end wall 1, and its default
            ' length becomes the span to the right wall. For example, x0 = 2 with the right wall
            ' at 30 gives 28.
            If DS.UseRightWall = True Then
                WallIndex = 0
                DwndEx = 1
                LdefMax = DS.Staging(1).MyWall.X - x0
            End If
            y0 = myEl
            ' The slab section passed is always P3.Slabs(0), and the stage passed is MyN.
            Call Me.AddNewFloorSlab(DS.Supports, x0, y0, xEnd, yEnd, LdefMax, P3.Slabs(0), DS_Index, MyN, WallIndex, DwndEx, DS, P3)


            If LaunchForm Then
                ' The form is built for the last support in DS.Supports, which is the slab just
                ' added.
                Dim MyFrm As New FRM_ModSupport(DS.Supports.Count - 1, MyN, DS_Index, False)

            End If
        End Sub
        ''' <summary>
        ''' Builds a permanent horizontal slab support. Its spacing comes from the width of
        ''' P3.Slabs(0), and its free length is the horizontal distance between the two X values.
        ''' </summary>
        Public Sub AddNewFloorSlab(ByRef MySPR As List(Of MOD_Supports.Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal Lfix As Double, ByVal MyST As MOD_ConcreteSections.ConcreteSection, ByVal nSectionCur As Integer, ByRef StageCur As Integer, ByRef Windx As Integer, ByRef WindxEnd As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim l, i As Integer
            Dim A, L2 As Double

            Dim NStagesCur As Integer = P3.DesignSections(nSectionCur).GetNumberOfStages()
            DS.TagManager.SetNextTagSupport()

            MySPR.Add(New MOD_Supports.Support())
            i = MySPR.Count - 1

            MySPR(i).Tag = DS.TagManager.ReturnCurrentSupportTag()
            DS.TagManager.AdjustSupportTagAndCounterIfNotUnique(DS, MySPR(i).Tag)
            ' The last argument to Redim_Support_Nstages is 0 here, not a wall index from the
            ' caller.
            Call MOD_Supports.Redim_Support_Nstages(MySPR(i), NStagesCur, 0)
            For l = 0 To NStagesCur Step 1
                MySPR(i).wL(l) = 0.6 '(default preloading factor - 60%)
                MySPR(i).ThermalE(l) = 0.0# '(default no thermal support )
                MySPR(i).PaccidentH(l) = 0.0#
                MySPR(i).PaccidentY(l) = 0.0#
            Next

            MySPR(i).BetaTemp = 0.7 '(default)

            MySPR(i).Z = MyY1
            MySPR(i).X = MyX1
            MySPR(i).Rfix = 50.0#
            MySPR(i).Type = 3
            MySPR(i).Index = 0
            ' Only the X order sets the angle: 180 when the end lies to the right of the start,
            ' otherwise 0, including when the X values are equal.
            If MyX1 < MyX2 Then
                A = 180.0#
            Else
                A = 0.0#
            End If
            MySPR(i).Angle = A
            ' UnitSystem 1 divides Bf by 12 and keeps 3 decimals, so Bf 18 gives 1.5. Other
            ' systems divide by ConvLD and round to a whole number, with halves going to the even
            ' neighbour under Math.Round's default.
            If P3.DesignSections(nSectionCur).MyInfo.UnitSystem = 1 Then
                MySPR(i).S = Math.Round(P3.Slabs(0).Bf / 12.0, 3)
            Else
                MySPR(i).S = Math.Round(P3.Slabs(0).Bf / P3.GeneralInfo.ConvLD)
            End If
            ' Free length is the horizontal distance only, rounded to 2 decimals, and Lfix stays
            ' 0.
            L2 = Math.Abs(MyX1 - MyX2)
            MySPR(i).Lfree = Math.Round(L2, 2)
            MySPR(i).Lfix = 0.0#
            MySPR(i).Kx = 0.0#
            ' Unlike rakers and fixities, slabs are stored as permanent.
            MySPR(i).IsPermanent = True
            MySPR(i).MomentEffective = 100.0 '(%)
            MySPR(i).WaleBeamIndex = -1
            MySPR(i).WaleBeamIndexEnd = -1

            Call MOD_DesignSection.ActivateSupportForStages(MySPR(i), True, False, StageCur, NStagesCur, NStagesCur)
            Call MOD_DesignSection.SetSupportEndFix(MySPR(i), True, True, 0, NStagesCur, NStagesCur)
            Call UpdateBitmapsNow(P3.DesignSections, False, nSectionCur)


        End Sub

        ''' <summary>
        ''' Adds a fixity point at the elevation given by SetSupportElevation, horizontally midway
        ''' between the wall and the stage-0 ground surface on that side.
        ''' </summary>
        Public Sub AddFixity(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef DS As MOD_DesignSection.DesignSection, ByRef DS_Index As Integer,
                                 ByRef MyN As Integer, ByRef Windex As Integer, ByRef val As Double,
                                Optional ByVal IsDepth As Boolean = False, Optional LaunchForm As Boolean = False)

            Dim x0 As Double
            Dim y0 As Double
            Dim xEnd As Double
            Dim yEnd As Double
            Dim mx As Double
            Dim myEl As Double = SetSupportElevation(val, DS, Windex, MyN, IsDepth)
            Dim WallIndex As Integer = Math.Max(Windex, 0)

            Dim Driver As Integer = DrivingSideBasic(DS, Windex, MyN)

            ' For example, wall X 0 and surface X 10 give x0 = 5. The choice uses the raw Windex,
            ' so any value other than 0 or 1 leaves x0 at 0.
            Select Case Windex
                Case 0
                    x0 = (DS.Staging(0).MyWall.X + DS.Staging(0).S(0).SurfaceR(0).X) * 0.5

                Case 1
                    x0 = (DS.Staging(1).MyWall.X + DS.Staging(1).S(0).SurfaceR(0).X) * 0.5
            End Select

            y0 = myEl
            ' The raw Windex is passed on and becomes the fixity's WallIndex.
            Call Me.AddNewFixity(P3, DS.Supports, x0, y0, DS_Index, MyN, Windex, DS)

            If LaunchForm Then
                Dim MyFrm As New FRM_ModSupport(DS.Supports.Count - 1, MyN, DS_Index, False)
            End If


        End Sub
        ''' <summary>
        ''' Creates a type-4 support at a single point with unit spacing, angle 0 and both lengths
        ''' set to 10, activated from stage MyN.
        ''' </summary>
        Public Sub AddNewFixity(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MySPR As List(Of MOD_Supports.Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal nSectionCur As Integer, ByVal MyN As Integer,
                             ByRef MyWindex As Integer, ByRef DS As MOD_DesignSection.DesignSection)

            Dim l, i As Integer

            Dim A As Double

            Dim NStagesCur As Integer = P3.DesignSections(nSectionCur).GetNumberOfStages()
            Dim NStage As Integer = MyN
            DS.TagManager.SetNextTagSupport()

            MySPR.Add(New MOD_Supports.Support())
            i = MySPR.Count - 1

            MySPR(i).Tag = DS.TagManager.ReturnCurrentSupportTag()
            DS.TagManager.AdjustSupportTagAndCounterIfNotUnique(DS, MySPR(i).Tag)

            Call MOD_Supports.Redim_Support_Nstages(MySPR(i), NStagesCur, 0)
            ' Only wL and ThermalE get per-stage defaults here; the other per-stage arrays keep
            ' what Redim_Support_Nstages gives them.
            For l = 0 To NStagesCur Step 1
                MySPR(i).wL(l) = 0.6 '(default preloading factor - 60%)
                MySPR(i).ThermalE(l) = 0.0# '(default no thermal support )
            Next

            MySPR(i).BetaTemp = 0.7 '(default)

            MySPR(i).Z = MyY1
            MySPR(i).X = MyX1
            MySPR(i).Rfix = 50.0#
            MySPR(i).Type = 4
            MySPR(i).Index = 0
            A = 0.0#
            MySPR(i).Angle = A
            MySPR(i).S = 1.0#
            MySPR(i).Kx = 0.0# 'rigidezza infinita
            MySPR(i).Lfree = 10.0#
            MySPR(i).Lfix = 10.0#
            MySPR(i).IsPermanent = False '(default)  '''(NOT a permanent support)

            MySPR(i).WaleBeamIndex = -1
            MySPR(i).WaleBeamIndexEnd = -1
            MySPR(i).WallIndex = MyWindex
            MySPR(i).WallIndexEnd = -1

            ' NStage equals MyN, so activation starts at the stage passed in.
            Call MOD_DesignSection.ActivateSupportForStages(MySPR(i), True, False, NStage, NStagesCur, NStagesCur)
            Call MOD_DesignSection.SetSupportEndFix(MySPR(i), True, True, 0, NStagesCur, NStagesCur)
            Call UpdateBitmapsNow(P3.DesignSections, False, nSectionCur)
            MySPR(i).WallIndexEnd = -1

        End Sub

        ''' <summary>
        ''' Asks which MSE material to use, maps the choice to a support type and adds one
        ''' reinforcement between the two points.
        ''' </summary>
        Public Sub AddNewMSEreinforcementOnWallWithForm(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MySPR As List(Of MOD_Supports.Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal Lfix As Double, ByVal MyT As MOD_Tiebacks.Tieback, ByVal nSectionCur As Integer, ByRef MyWallIndex As Integer, ByRef MyWallIndexEnd As Integer, ByRef StageCur As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef DS_index As Integer, Optional LaunchForm As Boolean = False)

            Dim MyList As New List(Of String)
            Dim IndMSE As Integer = 0
            MyList.Add("Steel grid")
            MyList.Add("Geogrid")
            MyList.Add("Geotextile")
            Dim MyForm As New FRM_SelectFromList(MyList, IndMSE, "")
            ' List positions 0, 1 and 2 become types 8, 9 and 10. A negative val falls back to 9,
            ' the same type as Geogrid.
            If MyForm.val >= 0 Then
                IndMSE = MyForm.val + 8
            Else
                IndMSE = 9
            End If

            Call Me.AddNewMSEreinforcement(MySPR, MyX1, MyY1, MyX2, MyY2, Lfix, nSectionCur, MyWallIndex, MyWallIndexEnd, StageCur, DS, P3, IndMSE)
            If LaunchForm Then
                Dim MyFrm As New FRM_ModSupport(DS.Supports.Count - 1, StageCur, DS_index, False)
            End If
        End Sub

        ''' <summary>
        ''' Adds one MSE reinforcement of type TYP from (MyX1, MyY1) to (MyX2, MyY2) with no
        ''' preloading. Its lengths depend on whether its end meets a wall, and coordinates and
        ''' lengths are rechecked at the end.
        ''' </summary>
        Public Sub AddNewMSEreinforcement(ByRef MySPR As List(Of MOD_Supports.Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal Lfix As Double, ByVal nSectionCur As Integer, ByRef MyWallIndex As Integer, ByRef MyWallIndexEnd As Integer, ByRef StageCur As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef TYP As Integer)

            Dim l, i As Integer
            Dim A, L2 As Double

            ' The stage count and unit system come from DS itself, not from P3.DesignSections.
            Dim NStagesCur As Integer = DS.GetNumberOfStages()
            DS.TagManager.SetNextTagSupport()

            MySPR.Add(New MOD_Supports.Support())
            i = MySPR.Count - 1

            MySPR(i).Tag = DS.TagManager.ReturnCurrentSupportTag()
            DS.TagManager.AdjustSupportTagAndCounterIfNotUnique(DS, MySPR(i).Tag)

            Call MOD_Supports.Redim_Support_Nstages(MySPR(i), NStagesCur, MyWallIndex)

            For l = 0 To NStagesCur Step 1
                MySPR(i).wL(l) = 0.0  '(default no preloading reinforcements for MSE - do nothing )
            Next


            MySPR(i).Z = MyY1
            MySPR(i).X = MyX1
            MySPR(i).Type = TYP
            MySPR(i).Index = 0

            ' Uses the same angle rule as for rakers but without clamping, so any direction is
            ' kept. For example, (5, 0) to (1, -1) gives atan(1/4) = 14.04.
            A = Math.Atan((MyY1 - MyY2) / (MyX1 - MyX2)) * 180.0# / Math.PI
            If MyX2 > MyX1 Then A += 180.0#
            ' Horizontal reinforcements are set to exactly 180 or 0 by X order. This also gives 0
            ' when both points coincide, where the formula above yields NaN.
            If MyY1 = MyY2 Then
                If MyX1 < MyX2 Then 'lo consideriamo sempre dall'angolo alto destro, come primo punto
                    A = 180.0#
                Else
                    A = 0.0#
                End If
            End If

            MySPR(i).Angle = Math.Round(A, 2)

            If DS.MyInfo.UnitSystem = 1 Then
                MySPR(i).S = 1.0# 'center to center distance of ground nails, assuming a 1 m orizontal mesh grid
            Else
                MySPR(i).S = 1.0# 'center to center distance of ground nails, assuming a 1 m orizontal mesh grid
            End If

            ' L2 is the full point-to-point length; it is used only when the end goes into the
            ' ground.
            L2 = ((MyX1 - MyX2) ^ 2.0# + (MyY1 - MyY2) ^ 2.0#) ^ 0.5

            MySPR(i).Kx = 0.0#
            MySPR(i).Rfix = 90.0

            MySPR(i).IsPermanent = False '(default) 

            MySPR(i).WallIndex = MyWallIndex
            MySPR(i).WallIndexEnd = MyWallIndexEnd

            ' For an end in the ground, the fixed length is L2 rounded to 1 decimal after a 0.5
            ' free length, so 6.27 becomes 6.3.
            If MySPR(i).WallIndexEnd < 0 Then 'goes into the ground with free length

                MySPR(i).Lfree = 0.5
                MySPR(i).Lfix = Math.Round(L2, 1)
            Else
                ' For a wall-to-wall reinforcement, the fixed length is the horizontal gap only
                ' and the free length is 0. If both indices name the same wall, neither length is
                ' set here.
                If MyWallIndex <> MyWallIndexEnd Then

                    MySPR(i).Lfix = Math.Abs(MyX2 - MyX1)
                    MySPR(i).Lfree = 0.0#


                End If
            End If

            MySPR(i).WaleBeamIndex = -1
            MySPR(i).WaleBeamIndexEnd = -1


            Call MOD_DesignSection.ActivateSupportForStages(MySPR(i), True, False, StageCur, NStagesCur, NStagesCur)
            Call MOD_DesignSection.SetSupportEndFix(MySPR(i), True, True, 0, NStagesCur, NStagesCur)
            ' Rechecks run after activation and end fixity: first this support's coordinates, then
            ' the lengths of every support in DS.Supports against the stage-0 surface.
            Call MOD_DesignSection.Recheck_SupportCoord(MySPR(i), DS.Staging(0).S, DS, P3)
            Call MOD_Stages.Recheck_SupportLengths(DS.Supports, DS.Staging(0).S, DS.ProjectInfo, DS, P3)
            MySPR(i).IsConnectedToHeelBlock = False
            MySPR(i).HeelBlockConnectionIndex = -1

        End Sub

        ''' <summary>
        ''' Adds one reinforcement per elevation, from the lower to the higher of BASE_EL and TOP_EL
        ''' in steps of |STEP_Z|. Each layer starts at MyX1 and reaches Lfix along angRAD (radians),
        ''' with its end at X minus Lfix cos and elevation minus Lfix sin.
        ''' </summary>
        Public Sub AddNewMSEreinforcementGroup(ByRef MySPR As List(Of MOD_Supports.Support), ByRef BASE_EL As Double, ByRef TOP_EL As Double, ByRef STEP_Z As Double,
                                ByVal MyX1 As Double, ByVal Lfix As Double, ByRef angRAD As Double, ByRef MyWallIndex As Integer,
                                ByRef MyWallIndexEnd As Integer, ByRef StageCur As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                               ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef TYP As Integer)

            Dim MyX2 As Double = MyX1 - Lfix * Math.Cos(angRAD)
            Dim MyY2 As Double
            Dim MyX1b As Double = MyX1
            Dim valMin As Double = Math.Min(BASE_EL, TOP_EL)
            Dim valMax As Double = Math.Max(BASE_EL, TOP_EL)
            Dim PasZ As Double = Math.Abs(STEP_Z)
            Dim j As Double


            ' Example: BASE_EL 0, TOP_EL 3 and STEP_Z -1 give layers at 0, 1, 2 and 3. With TOP_EL
            ' below BASE_EL the loop still climbs, but the TOP_EL check keeps only the first
            ' layer, so BASE_EL 5 with TOP_EL 2 gives just j = 2.
            For j = valMin To valMax Step PasZ
                MyX1b = MyX1
                ' For example, Lfix 4 with angRAD 0 puts the end 4 to the left at the same
                ' elevation, which AddNewMSEreinforcement stores as angle 0.
                MyY2 = j - Lfix * Math.Sin(angRAD)
                MyX2 = MyX1b - Lfix * Math.Cos(angRAD)
                Dim IsRT_Wall = DS.Staging(MyWallIndex).MyWall.UseRT_Wall

                If j <= TOP_EL Then
                    Call AddNewMSEreinforcement(MySPR, MyX1b, j, MyX2, MyY2, Lfix, 0, MyWallIndex, MyWallIndexEnd, StageCur, DS, P3, TYP)
                End If
            Next


        End Sub


        ''' <summary>
        ''' Adds a tie-down support element under the first tag in ItemTagConnectList, according to
        ''' the item type ItemTypeFromTag reads from it: a type-3 support, as AddNewFloorSlab
        ''' creates, or a tunnel instance. An empty list, code 110 or any other code adds nothing.
        ''' </summary>
        Public Sub AddSupportElementTiedown(ByRef MySP As List(Of MOD_SupportElement.SupportElement), ByRef x() As Double, ByRef y() As Double, ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef ItemTagConnectList As List(Of String), ByVal OptAskAdditionalOpts As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If ItemTagConnectList.Count > 0 Then
                Select Case MOD_DesignSectionTagManager.DesignSectionTagManager.ItemTypeFromTag(ItemTagConnectList(0))

                    Case 110 'tieback str

                    Case 99
                        Dim spsp As MOD_SupportElement.SupportElement
                        ' If the tag finds no support, or the support is not type 3, nothing is
                        ' added.
                        Dim SimpleStr As MOD_Supports.Support = CType(DS.TagManager.ReturnSupportFromTag(DS, ItemTagConnectList(0)), MOD_Supports.Support)
                        Dim isSimpleSTR As Boolean = SimpleStr IsNot Nothing
                        If isSimpleSTR AndAlso SimpleStr.Type = 3 Then
                            spsp = New MOD_SupportElement.SupportElement()
                            Dim deltaX As Double = Math.Abs(SimpleStr.X - x(0))
                            spsp.ConnectionTypeStart = 99
                            spsp.ConnectStartItemTag = ItemTagConnectList(0)
                            spsp.Type = 0
                            ' The start sits at x(0) on the slab's elevation, and LOff1 is the
                            ' horizontal offset from the slab's own X.
                            spsp.StartNode.X = x(0)
                            spsp.StartNode.Z = SimpleStr.Z
                            spsp.LOff1 = Math.Abs(SimpleStr.X - x(0))
                            ' The vertical run from the slab down to y(1) is split 35/65 into free
                            ' and fixed length, each rounded to a whole number. Example: slab Z 0
                            ' and y(1) -20 give Lfree 7 and Lfix round(20 - 7) = 13.
                            spsp.Lfree = Math.Round(0.35 * (SimpleStr.Z - y(1)), 0)
                            spsp.Lfix = Math.Round(Math.Abs(SimpleStr.Z - y(1)) - spsp.Lfree, 0)
                            spsp.Angle = 90
                            ' Stage arrays are sized before activation, which starts at MyN.
                            spsp.SetStages(DS.GetNumberOfStages)
                            spsp.SetActive(MyN, DS.GetNumberOfStages, True)
                            ' Spacing is 8 for UnitSystem 1 or lower, and 2 otherwise.
                            spsp.S = 8
                            If DS.ProjectInfo.UnitSystem > 1 Then spsp.S = 2
                            spsp.SetSupport()
                            ' The tag is taken only after the element is fully set, just before it
                            ' joins MySP.
                            spsp.Tag = DS.TagManager.ReturnSetNextSupportElementTag()
                            MySP.Add(spsp)

                        End If
                    Case 113 'tunnel instance
                        Dim tstance As MOD_Tunnels.TunnelInstance = CType(DS.TagManager.ReturnTunnelInstanceFromTag(DS, ItemTagConnectList(0)), MOD_Tunnels.TunnelInstance)
                        If tstance IsNot Nothing Then
                            ' The tunnel case is delegated, passing the points, MyN, the tag, the
                            ' stage count and the option flag on.
                            AddSupportElementOnTunnelInstance(MySP, x, y, MyN, tstance, ItemTagConnectList(0), DS.GetNumberOfStages, OptAskAdditionalOpts, P3, DS, True)

                        End If

                End Select

            End If

        End Sub

    End Class
End Module
