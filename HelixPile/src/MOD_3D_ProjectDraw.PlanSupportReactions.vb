' Draws analysis overlays on the plan view: strut and anchor support reactions, wale dimension
' lines, stacked result diagrams along wales, ground surfaces and slabs. DrawPlan_Results is the
' entry for result graphics. Once the frame is calculated it runs the stress checks, draws each
' selected diagram at a growing offset, and calls DrawPlan_Support_Reactions, which draws strut
' reactions and then anchor reactions. Most element routines choose what to draw in one of three
' ways: from the project's visible-index list, every element active at MyN, or only active
' elements whose elevation matches the current level. Every IsActive lookup clamps MyN to the
' array's last entry, so an index past the end reuses the final state.
Option Strict Off
Option Explicit On
Imports HelixPile.Mod_Math
Imports System.Math
Imports Clipper2Lib

Imports DevExpress.Utils
Imports HelixPile.DeepExSectionTriangulator

Imports HelixPile.MOD_NodeClass
Imports DeepExCloud
Imports MathNet.Numerics.Distributions

Partial Module MOD_3D_ProjectDraw

    Partial Public Class ProjectPlanDraw

        ''' <summary>
        ''' Draws all support reactions by delegating to the strut and anchor routines with the same
        ''' view options, so both share one scale based on P3.FmaxSupports.
        ''' </summary>
        Public Shared Sub DrawPlan_Support_Reactions(ByRef MyN As Integer,
                                                     ByRef g As System.Drawing.Graphics,
                                                     ByRef S3 As List(Of Strut3DD),
                                                     ByRef A3 As List(Of Anchor3D),
                                                     ByRef MyG As GraphSetting,
                                                     ByRef MyI As ProjectInformation,
                                                     ByRef WLS As List(Of WaleSegment),
                                                     ByRef MyXo As Integer,
                                                     ByRef MyYo As Integer,
                                                     ByRef OptShowAll As Boolean,
                                                     ByRef MyCurrentLevel As Integer,
                                                     ByRef WP As List(Of WallPerimeter),
                                                     ByRef P3 As Project3D_Deep,
                                                     ByRef OptShowVisible As Boolean)

            ' Struts are drawn first and anchors second, so anchor arrows paint over strut arrows
            ' where they overlap; anchors also receive P3.Struts3D as their STR3 argument.
            Call DrawPlan_Strut_Reactions(MyN, g, S3, MyG, MyI, WLS, MyXo, MyYo, OptShowAll, MyCurrentLevel, P3, OptShowVisible)
            Call DrawPlan_Anchor_Reactions(MyN, g, A3, MyG, MyI, WLS, MyXo, MyYo, OptShowAll, MyCurrentLevel, WP, P3.Struts3D, P3, OptShowVisible)

        End Sub

        ''' <summary>
        ''' Draws strut reaction arrows, scaled so that a reaction of size P3.FmaxSupports is drawn
        ''' half as long as MinDimForDraw times ScaleX. Nothing is drawn when the view is zoomed out
        ''' below the threshold.
        ''' </summary>
        Public Shared Sub DrawPlan_Strut_Reactions(ByRef MyN As Integer,
                                                         ByRef g As System.Drawing.Graphics,
                                                         ByRef S3 As List(Of Strut3DD),
                                                         ByRef MyG As GraphSetting,
                                                         ByRef MyI As ProjectInformation,
                                                         ByRef WLS As List(Of WaleSegment),
                                                         ByRef MyXo As Integer,
                                                         ByRef MyYo As Integer,
                                                         ByRef OptShowAll As Boolean,
                                                         ByRef MyCurrentLevel As Integer,
                                                         ByRef P3 As Project3D_Deep,
                                                         ByVal OptShowVisible As Boolean)

            Dim MyScaleFactor As Double

            Dim ReactionToUse As Double

            ' Nominal drawing length in model units: 3 for metric, raised to 10 for English units,
            ' so the zoom threshold and arrow length follow the unit system.
            Dim MinDimForDraw As Double = 3

            If MyI.UnitSystem = UnitSystemType.UnitSystem.English Then
                MinDimForDraw = 10
            End If

            ' Arrows are drawn only when that length covers at least 15 on screen. Metric needs
            ' ScaleX of 5 or more (3*5=15); English needs 1.5 or more (10*1.5=15).
            If (MinDimForDraw * MyG.ScaleX) >= 15 Then
                ReactionToUse = P3.FmaxSupports
                If ReactionToUse <> 0 Then
                    ' Example: metric with ScaleX 5 and FmaxSupports 150 gives 0.5*3*5/150 = 0.05,
                    ' so a 150 reaction draws 7.5 long. If FmaxSupports is 0, MyScaleFactor stays
                    ' 0 and arrows are drawn with zero scale.
                    MyScaleFactor = 0.5 * MinDimForDraw * MyG.ScaleX / Abs(ReactionToUse)

                End If

                ' Visible mode draws every strut index in P3.Struts3Dvisible without checking
                ' IsActive, and it does not look at OptShowAll or the current level.
                If OptShowVisible Then
                    For Each i In P3.Struts3Dvisible
                        S3(i).DrawPlan_Reactions(MyN, g, MyG, P3.NODES, WLS, MyScaleFactor, MyXo, MyYo, P3.WallPerimeters, P3)
                    Next
                Else
                    ' Show-all mode draws each strut active at the clamped index. If S3 is
                    ' Nothing, this branch draws nothing and falls through to the end.
                    If OptShowAll = True Then
                        If Not S3 Is Nothing Then
                            For i = 0 To S3.Count - 1
                                ' Clamping keeps the lookup inside IsActive. For example, MyN 7
                                ' with an upper bound of 4 reads IsActive(4).
                                Dim MyT As Integer = Min(MyN, S3(i).IsActive.GetUpperBound(0))

                                If S3(i).IsActive(MyT) Then
                                    S3(i).DrawPlan_Reactions(MyN, g, MyG, P3.NODES, WLS, MyScaleFactor, MyXo, MyYo, P3.WallPerimeters, P3)
                                End If
                            Next
                            ' Returns early once every active strut has been drawn; the
                            ' level-filtered branch is never reached in this mode.
                            Exit Sub
                        End If

                    Else
                        ' In level mode, P3.ViewingHeight serves as the elevation tolerance for
                        ' matching a strut's wales to the current level.
                        Dim VieWingHeight As Double = P3.ViewingHeight
                        ' Any exception inside this block stops the rest of the struts from being
                        ' drawn, and no message is shown.
                        Try
                            ' Z is the elevation of the current level, as given by
                            ' Return_3D_LowestLevel for MyN and MyCurrentLevel.
                            Dim Z As Double = Project3D_Deep.Return_3D_LowestLevel(MyN, WLS, MyCurrentLevel, P3)

                            Dim Mtest As Boolean
                            For i = 0 To S3.Count - 1
                                Dim MyT As Integer = Min(MyN, S3(i).IsActive.GetUpperBound(0))

                                If S3(i).IsActive(MyT) Then
                                    Mtest = False
                                    ' A strut qualifies if either of its wale ends, WL1 or WL2,
                                    ' lies on the level. A strut that uses neither wale is never
                                    ' drawn in this mode.
                                    If S3(i).UseWaleN1 Then
                                        If Mod_Math.VAL_IsWithinTolerance(WLS(S3(i).WL1_Index).Z, Z, VieWingHeight) = True Then
                                            Mtest = True
                                        End If
                                    End If
                                    If S3(i).UseWaleN2 Then
                                        If Mod_Math.VAL_IsWithinTolerance(WLS(S3(i).WL2_Index).Z, Z, VieWingHeight) = True Then
                                            Mtest = True
                                        End If
                                    End If
                                    If Mtest Then
                                        ' This branch passes the clamped MyT to
                                        ' DrawPlan_Reactions, whereas the visible and show-all
                                        ' branches pass MyN.
                                        S3(i).DrawPlan_Reactions(MyT, g, MyG, P3.NODES, WLS, MyScaleFactor, MyXo, MyYo, P3.WallPerimeters, P3)
                                    End If
                                End If
                            Next
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Draws anchor reactions in the same way as struts, using the same FmaxSupports scale but
        ''' a stricter zoom threshold. Each call passes 0 as the fourth argument of Draw_Reaction.
        ''' </summary>
        Public Shared Sub DrawPlan_Anchor_Reactions(ByRef MyN As Integer,
                                                    ByRef g As System.Drawing.Graphics,
                                                    ByRef S3 As List(Of Anchor3D),
                                                    ByRef MyG As GraphSetting,
                                                    ByRef MyI As ProjectInformation,
                                                    ByRef WLS As List(Of WaleSegment),
                                                    ByRef MyXo As Integer,
                                                    ByRef MyYo As Integer,
                                                    ByRef OptShowAll As Boolean,
                                                    ByRef MyCurrentLevel As Integer,
                                                    ByRef WP As List(Of WallPerimeter),
                                                    ByRef STR3 As List(Of Strut3DD),
                                                    ByRef P3 As Project3D_Deep,
                                                    ByRef OptShowVisible As Boolean)

            Dim MyScaleFactor As Double

            Dim ReactionToUse As Double

            Dim MinDimForDraw As Double = 3

            If MyI.UnitSystem = UnitSystemType.UnitSystem.English Then
                MinDimForDraw = 10
            End If

            ' The threshold here is 30 rather than 15. Metric needs ScaleX of 10 or more (3*10=30)
            ' and English needs 3 or more, so anchors appear only at closer zoom than struts.
            If (MinDimForDraw * MyG.ScaleX) >= 30 Then
                ReactionToUse = P3.FmaxSupports
                If ReactionToUse <> 0 Then
                    MyScaleFactor = 0.5 * MinDimForDraw * MyG.ScaleX / Abs(ReactionToUse)

                End If

                If OptShowVisible Then
                    ' Visible mode draws each index in P3.Anchors3DVisible without checking
                    ' IsActive.
                    For Each i In P3.Anchors3DVisible
                        S3(i).Draw_Reaction(g, P3.DesignSections, P3.NODES, 0, WLS, MyN, MyXo, MyYo, MyG, MyI, MyScaleFactor, WP, P3)
                    Next
                Else
                    If OptShowAll = True Then
                        If Not S3 Is Nothing Then
                            For i = 0 To S3.Count - 1
                                Dim MyT As Integer = Min(MyN, S3(i).IsActive.GetUpperBound(0))
                                If S3(i).IsActive(MyT) Then
                                    S3(i).Draw_Reaction(g, P3.DesignSections, P3.NODES, 0, WLS, MyN, MyXo, MyYo, MyG, MyI, MyScaleFactor, WP, P3)
                                End If
                            Next
                            Exit Sub
                        End If

                    Else
                        ' In level mode, anchors match elevations within a fixed 0.5 rather than
                        ' P3.ViewingHeight. Level Z and the wale elevations are read from
                        ' P3.WaleSegments, not from WLS.
                        Dim Tol As Double = 0.5
                        Try
                            Dim Z As Double = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)

                            Dim BOOL_ACTIVE As Boolean

                            For i = 0 To S3.Count - 1
                                Dim MyT As Integer = Min(MyN, S3(i).IsActive.GetUpperBound(0))
                                If S3(i).IsActive(MyT) Then
                                    BOOL_ACTIVE = False
                                    ' An anchor without a first wale is tested by the Z of its
                                    ' start point X_START instead.
                                    If S3(i).UseWale1 Then
                                        If Mod_Math.VAL_IsWithinTolerance(P3.WaleSegments(S3(i).WS_Index1).Z, Z, Tol) = True Then
                                            BOOL_ACTIVE = True
                                        End If
                                    Else
                                        If Mod_Math.VAL_IsWithinTolerance(S3(i).X_START.Z, Z, Tol) = True Then
                                            BOOL_ACTIVE = True
                                        End If
                                    End If
                                    ' The second wale can also qualify the anchor, but a missing
                                    ' second wale has no fallback test.
                                    If S3(i).UseWale2 Then
                                        If Mod_Math.VAL_IsWithinTolerance(P3.WaleSegments(S3(i).WS_Index2).Z, Z, Tol) = True Then
                                            BOOL_ACTIVE = True
                                        End If
                                    End If
                                    If BOOL_ACTIVE = True Then
                                        S3(i).Draw_Reaction(g, P3.DesignSections, P3.NODES, 0, WLS, MyN, MyXo, MyYo, MyG, MyI, MyScaleFactor, WP, P3)
                                    End If
                                End If
                            Next

                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Draws wale dimension lines when ScaleX is at least 1.5. Dimensions are skipped whenever
        ''' a calculated frame is showing moment, shear or axial diagrams.
        ''' </summary>
        Public Shared Sub DrawPlan_WalerDimensions(ByRef MyN As Integer, ByRef g As System.Drawing.Graphics,
                                                   ByRef MyG As GraphSetting,
                                                   ByRef W3 As List(Of WaleSegment),
                                                   ByRef Xo As Integer, ByRef Yo As Integer,
                                                   ByRef OptShowAll As Boolean,
                                                   ByRef MyCurrentLevel As Integer,
                                                   ByRef MyDrawResults As Boolean(),
                                                   ByRef P3 As Project3D_Deep,
                                                   ByVal OptShowVisible As Boolean)
            Dim MyT As Integer

            If MyG.ScaleX >= 1.5 Then
                ' Dimensions still appear after calculation when only line load, displacement or
                ' reaction results are selected.
                If P3.Frame3DisCalculated = False OrElse (MyDrawResults(DrawType.Moments) = False AndAlso MyDrawResults(DrawType.Shear) = False AndAlso MyDrawResults(DrawType.Axials) = False) Then
                    If Not W3 Is Nothing Then
                        If OptShowVisible Then
                            ' Visible mode draws every wale in P3.WaleSegmentsVisible whether or
                            ' not it is active, passing the clamped index.
                            For Each i In P3.WaleSegmentsVisible
                                MyT = Min(MyN, W3(i).IsActive.GetUpperBound(0))
                                W3(i).DrawMyDimensions(g, MyG, Xo, Yo, MyT, i, P3)
                            Next
                        Else
                            If OptShowAll = True Then
                                For i = 0 To W3.Count - 1
                                    MyT = Min(MyN, W3(i).IsActive.GetUpperBound(0))

                                    If W3(i).IsActive(MyT) Then
                                        W3(i).DrawMyDimensions(g, MyG, Xo, Yo, MyT, i, P3)
                                    End If
                                Next
                            Else
                                ' Level mode keeps active wales whose Z lies within 0.5 of the
                                ' current level elevation.
                                Dim Z As Double = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
                                For i = 0 To W3.Count - 1
                                    MyT = Min(W3(i).IsActive.GetUpperBound(0), MyN)

                                    If W3(i).IsActive(MyT) Then
                                        If Mod_Math.VAL_IsWithinTolerance(W3(i).Z, Z, 0.5) = True Then
                                            W3(i).DrawMyDimensions(g, MyG, Xo, Yo, MyT, i, P3)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Draws result graphics for a calculated frame. It runs stress checks if any ratio option
        ''' is on, then stacks the selected wale diagrams, each shifted from the previous one by
        ''' BarSpacing. Nothing is drawn until P3.Frame3DisCalculated is set.
        ''' </summary>
        Public Shared Sub DrawPlan_Results(ByRef MyN As Integer, ByRef g As System.Drawing.Graphics,
                                           ByRef WL3 As List(Of WaleSegment),
                                           ByRef MyG As GraphSetting,
                                           ByRef MyI As ProjectInformation,
                                           ByRef MyXo As Integer, ByRef MyYo As Integer,
                                           ByRef MyDrawResults As Boolean(),
                                           ByRef OptShowAll As Boolean,
                                           ByRef MyCurrentLevel As Integer,
                                           ByRef P3 As Project3D_Deep,
                                           ByVal OptShowVisible As Boolean)

            Dim MyLevel As Double = 0
            ' BarSpacing is the offset between stacked diagrams. It is -15 by default and -4 for
            ' unit-system values above English.
            Dim BarSpacing As Double = -15
            Dim OptStress As Boolean
            Dim OptMinMax As Boolean

            If MyI.UnitSystem > UnitSystemType.UnitSystem.English Then
                BarSpacing = -4
            End If

            If P3.Frame3DisCalculated Then
                ' Any one of the combined, moment or shear ratio flags turns on the waler
                ' stress-check drawing. This runs before the diagrams and does not depend on the
                ' zoom thresholds below.
                If ModMain.Show_Ratio_Combined = True Or ModMain.Show_Ratio_Moment = True Or ModMain.Show_Ratio_Shear = True Then
                    OptStress = True
                End If
                If OptStress = True Then
                    DrawPlan_WalerStressChecks(g, MyG, MyI, WL3, MyN, P3.DesignSections, MyXo, MyYo, OptShowAll, MyCurrentLevel, P3)
                End If

                OptMinMax = ModMain.Show_MinMax
                ' Min/max labels need at least 50 on screen. With BarSpacing -15, ScaleX must be
                ' 3.34 or more; with -4, it must be 12.5 or more.
                If Abs(BarSpacing) * MyG.ScaleX < 50 Then
                    OptMinMax = False
                End If
                ' Diagrams need 20 on screen. Example: ScaleX 2 with -15 gives 30, so diagrams are
                ' drawn, but min/max stays off because 30 is below 50.
                If Abs(BarSpacing) * MyG.ScaleX >= 20 Then
                    If MyDrawResults(DrawType.Moments) = True Then
                        DrawPlan_Results_Moments(MyN, g, P3.WaleSegments, MyG, MyI, MyXo, MyYo, MyLevel, OptShowAll, MyCurrentLevel, P3, OptMinMax, OptShowVisible)
                        ' Each drawn diagram moves MyLevel by BarSpacing, so the next diagram sits
                        ' one spacing further from the wale: 0, -15, -30 and so on.
                        MyLevel += BarSpacing
                    End If
                    If MyDrawResults(DrawType.LineLoad) = True Then
                        DrawPlan_Results_LineLoad(MyN, g, P3.WaleSegments, MyG, MyI, MyXo, MyYo, MyLevel, OptShowAll, MyCurrentLevel, P3, OptMinMax, OptShowVisible)
                        MyLevel += BarSpacing
                    End If
                    If MyDrawResults(DrawType.Axials) = True Then
                        DrawPlan_Results_Axial(MyN, g, P3.WaleSegments, MyG, MyI, MyXo, MyYo, MyLevel, OptShowAll, MyCurrentLevel, P3, OptMinMax, OptShowVisible)
                        MyLevel += BarSpacing
                    End If
                    If MyDrawResults(DrawType.Shear) = True Then
                        DrawPlan_Results_Shears(MyN, g, P3.WaleSegments, MyG, MyI, MyXo, MyYo, MyLevel, OptShowAll, MyCurrentLevel, P3, OptMinMax, OptShowVisible)
                        MyLevel += BarSpacing
                    End If
                    If MyDrawResults(DrawType.Displacements) = True Then
                        DrawPlan_Results_Displacements(MyN, g, P3.WaleSegments, MyG, MyI, MyXo, MyYo, MyLevel, OptShowAll, MyCurrentLevel, P3, OptMinMax, OptShowVisible)
                        MyLevel += BarSpacing
                    End If
                    If MyDrawResults(DrawType.Reaction) = True Then
                        ' Reactions are drawn as arrows rather than offset bars, so MyLevel is not
                        ' advanced afterwards.
                        DrawPlan_Support_Reactions(MyN, g, P3.Struts3D, P3.Anchors3D, MyG, MyI, P3.WaleSegments, MyXo, MyYo, OptShowAll, MyCurrentLevel, P3.WallPerimeters, P3, OptShowVisible)
                    End If
                    ' Pile and footing reactions are added only when 3D FEM results exist and the
                    ' lateral reaction option is above 0. They use their own scale from
                    ' ReturnPlanReactionScaleFootingsPiles for MyN.
                    If P3.HasFEM3Dresults AndAlso DrawHelicalPileResults.LateralReactionOnPlan > 0 Then

                        Dim FMAX As Double = P3.ReturnPlanReactionScaleFootingsPiles(MyN)

                        DrawFootingAndSupportElementPileReactions(g, P3, MyG, MyXo, MyYo,
                                                                  DrawHelicalPileResults.LateralReactionOnPlan,
                                                                  FMAX, MyN)


                    End If

                End If

            End If


        End Sub

        ''' <summary>
        ''' Draws only ground-type 3D surfaces that are active at the clamped MyN; all other surface
        ''' types are skipped.
        ''' </summary>
        Public Shared Sub DrawPlan_3Dsurfaces(ByRef MyN As Integer,
                                              ByRef g As System.Drawing.Graphics,
                                              ByRef NN As List(Of NODE),
                                              ByRef NV As List(Of NODE_VAR),
                                              ByRef PER As List(Of Perimeter3D),
                                              ByRef SUR3D As List(Of MOD_Surfaces3D.Surface3D),
                                              ByRef Xo As Integer,
                                              ByRef Yo As Integer,
                                              ByRef MyG As GraphSetting,
                                              ByRef MyI As ProjectInformation,
                                              ByRef SCLP As Double)

            ' An exception on any surface ends the loop silently, so later surfaces are not drawn.
            Try
                For i = 0 To SUR3D.Count - 1
                    Dim MyT As Integer = Min(MyN, SUR3D(i).IsActive.GetUpperBound(0))
                    If SUR3D(i).IsActive(MyT) Then
                        If SUR3D(i).Type = SurfaceType.GroundSurface Then
                            SUR3D(i).DrawPlan(g, NN, NV, PER, Xo, Yo, MyG, MyI, SCLP)
                        End If
                    End If

                Next
            Catch ex As Exception
            End Try


        End Sub

        ''' <summary>
        ''' Draws slabs whose activity is taken from a design-section support, from a 3D surface, or
        ''' from the slab's own IsActive array.
        ''' </summary>
        Public Shared Sub DrawPlan_3DSlabs(ByRef g As System.Drawing.Graphics,
                                           ByRef MyN As Integer,
                                           ByRef SL3 As List(Of Slab3D),
                                           ByRef NN As List(Of NODE),
                                           ByRef NV As List(Of NODE_VAR),
                                           ByRef PER As List(Of Perimeter3D),
                                           ByRef SUR3D As List(Of MOD_Surfaces3D.Surface3D),
                                           ByRef Xo As Integer,
                                           ByRef Yo As Integer,
                                           ByRef MyG As GraphSetting,
                                           ByRef MyI As ProjectInformation,
                                           ByRef SCLP As Double,
                                           ByRef P3 As Project3D_Deep)

            If Not SL3 Is Nothing Then
                Dim MyT As Integer
                Dim MyActive As Boolean = False

                Try
                    ' Iterating from the last slab to the first means slab 0 is painted last and
                    ' appears on top of the others.
                    For i = SL3.Count - 1 To 0 Step -1

                        ' When UserActive is False, the slab's activity is inherited from another
                        ' object. When it is True, the slab's own IsActive array decides.
                        If SL3(i).UserActive = False Then
                            Dim DS As Integer = SL3(i).DS_Index
                            Dim SU As Integer = SL3(i).SL_Index
                            ' The slab defaults to active when it is linked to neither a support
                            ' nor a surface.
                            MyActive = True
                            ' A slab linked to a design section takes the activity of support SU
                            ' in section DS. A negative SU means there is no support link, so the
                            ' surface link is tried next.
                            If SL3(i).RelateToDS = True And SU >= 0 Then
                                MyT = Min(MyN, P3.DesignSections(DS).Supports(SU).IsActive.GetUpperBound(0))
                                MyActive = P3.DesignSections(DS).Supports(SU).IsActive(MyT)
                                Dim Z As Double = P3.DesignSections(DS).Supports(SU).Z
                            ElseIf SL3(i).ACT_SUR = True Then
                                MyT = Min(MyN, SUR3D(SL3(i).SUR_Index).IsActive.GetUpperBound(0))
                                MyActive = SUR3D(SL3(i).SUR_Index).IsActive(MyT)
                            End If
                        Else
                            MyT = Min(MyN, SL3(i).IsActive.GetUpperBound(0))
                            MyActive = SL3(i).IsActive(MyT)
                        End If
                        ' MyActive is reset on every pass of the loop, so one slab's result never
                        ' carries over to the next.
                        If MyActive = True Then
                            SL3(i).DrawPlan(g, NN, NV, PER, SUR3D, Xo, Yo, MyG, MyI, SCLP)
                        End If
                    Next

                Catch ex As Exception

                End Try
            End If

        End Sub

    End Class

End Module
