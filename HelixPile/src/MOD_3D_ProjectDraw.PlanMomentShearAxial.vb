' Draws wale-segment analysis results on the plan view: moment, shear and axial diagrams, plus
' stress-check overlays. It also returns the largest strut or anchor reaction and tests whether a
' screen point lies inside the graph area. Each diagram routine first derives one scale factor
' from the largest result over the whole list, so every segment drawn in one call shares a scale.
' It then draws one of three sets: the segments listed as visible, every segment active at stage
' MyN, or active segments whose Z passes the level test. Before any IsActive lookup, the stage
' index MyN is clamped to that segment's array bounds.
Option Explicit On
Partial Module MOD_3D_ProjectDraw
    Partial Public Class ProjectPlanDraw
        ''' <summary>
        ''' The largest moment is drawn at 0.5 * DefaultScale * ScaleX, giving ScaleFactor = 0.5 *
        ''' DefaultScale * ScaleX / mx. For example, with SI units, ScaleX 20 and a largest moment
        ''' of 400, ScaleFactor is 0.5 * 10 * 20 / 400 = 0.25, so the 400 moment draws 100 units
        ''' long and a 200 moment draws 50 units long.
        ''' </summary>
        Public Shared Sub DrawPlan_Results_Moments(ByRef MyN As Integer, ByRef g As Graphics, ByRef WL3 As List(Of WaleSegment), ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyOffset As Double, ByRef OptShowAll As Boolean, ByRef MyCurrentLevel As Integer, ByRef P3 As Project3D_Deep, ByRef ShowMinMax As Boolean, OptShowVisible As Boolean)
            ' Any runtime error jumps to Out and silently skips the rest of the drawing. An
            ' example is indexing WL3(0) on an empty list.
            On Error GoTo Out
            Dim mx As Double
            Dim LevelMin As Double
            Dim Scalefactor As Double = 1.0
            If WL3 IsNot Nothing Then
                ' The maximum is taken over the whole list passed in, not just the first segment,
                ' so all diagrams in this call share one scale.
                mx = WL3(0).ReturnMaxMoments(WL3)
            End If
            Dim DefaultScale As Double = 3.0
            If MyI.UnitSystem = SI_UNIT_SYSTEM.SI_UNITS Then
                DefaultScale = 10.0
            End If
            ' When the maximum is zero, or WL3 is Nothing, ScaleFactor stays 1.0 and no division
            ' by zero occurs.
            If Not mx = 0.0 Then
                ScaleFactor = 0.5 * DefaultScale * MyG.ScaleX / mx
            End If
            Dim idx As Integer
            If OptShowVisible Then
                ' In visible mode, each index in WaleSegmentsVisible is drawn whatever its
                ' IsActive flag says, so the visible list alone decides what appears.
                For Each point In P3.WaleSegmentsVisible
                    ' Clamping makes a segment with fewer stored stages use its last one. For
                    ' example, with an upper bound of 4 and MyN 7, idx becomes 4.
                    idx = Math.Min(WL3(point).IsActive.GetUpperBound(0), MyN)
                    WL3(point).Draw_Waler_Moments(g, idx, WL3(point).MyWaler, MyG, ScaleFactor, MyXo, MyYo, Brushes.Green, MyOffset, P3.GeneralInfo, ShowMinMax)
                Next
            ElseIf OptShowAll = True Then
                If WL3 IsNot Nothing Then
                    For ctr = 0 To WL3.Count - 1
                        idx = Math.Min(WL3(ctr).IsActive.GetUpperBound(0), MyN)
                        If WL3(ctr).IsActive(idx) Then
                            WL3(ctr).Draw_Waler_Moments(g, idx, WL3(ctr).MyWaler, MyG, ScaleFactor, MyXo, MyYo, Brushes.Green, MyOffset, P3.GeneralInfo, ShowMinMax)
                        End If
                    Next
                End If
            Else
                'find z level
                Dim LevelMax As Double = P3.ViewingHeight
                ' The level band runs from the lowest level found for MyCurrentLevel up to the
                ' viewing height. Only active segments whose Z passes VAL_IsWithinTolerance
                ' against that band are drawn.
                LevelMin = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
                If WL3 IsNot Nothing Then
                    For ctr = 0 To WL3.Count - 1
                        idx = Math.Min(WL3(ctr).IsActive.GetUpperBound(0), MyN)
                        If WL3(ctr).IsActive(idx) Then
                            If VAL_IsWithinTolerance(WL3(ctr).Z, LevelMin, LevelMax) Then
                                WL3(ctr).Draw_Waler_Moments(g, idx, WL3(ctr).MyWaler, MyG, ScaleFactor, MyXo, MyYo, Brushes.Green, MyOffset, P3.GeneralInfo, ShowMinMax)
                            End If
                        End If
                    Next
                End If
            End If
Out:
        End Sub
        ''' <summary>
        ''' Follows the same scaling and selection as the moment routine. The fill brush comes from
        ''' the shear entry of DrawResultsSettings rather than fixed green.
        ''' </summary>
        Public Shared Sub DrawPlan_Results_Shears(ByRef MyN As Integer, ByRef g As Graphics, ByRef WL3 As List(Of WaleSegment), ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyOffset As Double, ByRef OptShowAll As Boolean, ByRef MyCurrentLevel As Integer, ByRef P3 As Project3D_Deep, ByRef ShowMinMax As Boolean, OptShowVisible As Boolean)
            On Error GoTo Out
            Dim ScaleFactor As Double = 1.0
            Dim mx As Double
            Dim LevelMin As Double
            Dim idx As Integer
            If WL3 IsNot Nothing Then
                ' An empty list makes WL3(0) fail, and On Error then skips all shear drawing.
                mx = WL3(0).ReturnMaxShears(WL3)
            End If
            Dim DefaultScale As Double = 3.0
            If MyI.UnitSystem = SI_UNIT_SYSTEM.SI_UNITS Then
                DefaultScale = 10.0
            End If
            If Not mx = 0.0 Then
                ScaleFactor = 0.5 * DefaultScale * MyG.ScaleX / mx
            End If
            If OptShowVisible Then
                For Each point In P3.WaleSegmentsVisible
                    idx = Math.Min(WL3(point).IsActive.GetUpperBound(0), MyN)
                    WL3(point).Draw_Waler_Shears(g, idx, WL3(point).MyWaler, MyG, ScaleFactor, MyXo, MyYo, DrawResultsSettings(RESULTS_TYPE.STRESSFORCE_SHEAR).MyFillBrush, MyOffset, P3.GeneralInfo, ShowMinMax)
                Next
            ElseIf OptShowAll = True Then
                If WL3 IsNot Nothing Then
                    For ctr = 0 To WL3.Count - 1
                        idx = Math.Min(WL3(ctr).IsActive.GetUpperBound(0), MyN)
                        If WL3(ctr).IsActive(idx) Then
                            WL3(ctr).Draw_Waler_Shears(g, idx, WL3(ctr).MyWaler, MyG, ScaleFactor, MyXo, MyYo, DrawResultsSettings(RESULTS_TYPE.STRESSFORCE_SHEAR).MyFillBrush, MyOffset, P3.GeneralInfo, ShowMinMax)
                        End If
                    Next
                End If
            Else
                ' In this branch the level lookup also sits inside the null check, so LevelMin is
                ' computed only when there are segments.
                If WL3 IsNot Nothing Then
                    'find z level
                    Dim LevelMax As Double = P3.ViewingHeight
                    LevelMin = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
                    For ctr = 0 To WL3.Count - 1
                        idx = Math.Min(WL3(ctr).IsActive.GetUpperBound(0), MyN)
                        If WL3(ctr).IsActive(idx) Then
                            If VAL_IsWithinTolerance(WL3(ctr).Z, LevelMin, LevelMax) Then
                                WL3(ctr).Draw_Waler_Shears(g, idx, WL3(ctr).MyWaler, MyG, ScaleFactor, MyXo, MyYo, DrawResultsSettings(RESULTS_TYPE.STRESSFORCE_SHEAR).MyFillBrush, MyOffset, P3.GeneralInfo, ShowMinMax)
                            End If
                        End If
                    Next
                End If
            End If
Out:
        End Sub
        ''' <summary>
        ''' Uses the same selection modes as moments and shears, with the axial fill brush. The
        ''' maximum is inflated before scaling, so axial diagrams come out shorter.
        ''' </summary>
        Public Shared Sub DrawPlan_Results_Axial(ByRef MyN As Integer, ByRef g As Graphics, ByRef WL3 As List(Of WaleSegment), ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyOffset As Double, ByRef OptShowAll As Boolean, ByRef MyCurrentLevel As Integer, ByRef P3 As Project3D_Deep, ByRef ShowMinMax As Boolean, OptShowVisible As Boolean)
            On Error GoTo Out
            Dim ScaleFactor As Double = 1.0
            Dim mx As Double
            Dim LevelMin As Double
            Dim idx As Integer
            If WL3 IsNot Nothing Then
                ' Multiplying by 1.5 makes the largest axial force draw at two thirds of the
                ' length moments get. For example, with SI units, ScaleX 20 and a largest axial of
                ' 200, mx becomes 300 and ScaleFactor is 0.5 * 10 * 20 / 300 ≈ 0.333, so 200 draws
                ' about 66.7 long instead of 100.
                mx = WL3(0).ReturnMaxAxial(WL3) * 1.5
            End If
            Dim DefaultScale As Double = 3.0
            If MyI.UnitSystem = SI_UNIT_SYSTEM.SI_UNITS Then
                DefaultScale = 10.0
            End If
            If Not mx = 0.0 Then
                ScaleFactor = 0.5 * DefaultScale * MyG.ScaleX / mx
            End If
            If OptShowVisible Then
                For Each point In P3.WaleSegmentsVisible
                    idx = Math.Min(WL3(point).IsActive.GetUpperBound(0), MyN)
                    WL3(point).Draw_Waler_Axial(g, idx, WL3(point).MyWaler, MyG, ScaleFactor, MyXo, MyYo, DrawResultsSettings(RESULTS_TYPE.STRESSFORCE_AXIAL).MyFillBrush, MyOffset, P3.GeneralInfo, ShowMinMax)
                Next
            ElseIf OptShowAll = True Then
                If WL3 IsNot Nothing Then
                    For ctr = 0 To WL3.Count - 1
                        idx = Math.Min(WL3(ctr).IsActive.GetUpperBound(0), MyN)
                        If WL3(ctr).IsActive(idx) Then
                            WL3(ctr).Draw_Waler_Axial(g, idx, WL3(ctr).MyWaler, MyG, ScaleFactor, MyXo, MyYo, DrawResultsSettings(RESULTS_TYPE.STRESSFORCE_AXIAL).MyFillBrush, MyOffset, P3.GeneralInfo, ShowMinMax)
                        End If
                    Next
                End If
            Else
                If WL3 IsNot Nothing Then
                    'find z level
                    Dim LevelMax As Double = P3.ViewingHeight
                    LevelMin = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
                    For ctr = 0 To WL3.Count - 1
                        idx = Math.Min(WL3(ctr).IsActive.GetUpperBound(0), MyN)
                        If WL3(ctr).IsActive(idx) Then
                            If VAL_IsWithinTolerance(WL3(ctr).Z, LevelMin, LevelMax) Then
                                WL3(ctr).Draw_Waler_Axial(g, idx, WL3(ctr).MyWaler, MyG, ScaleFactor, MyXo, MyYo, DrawResultsSettings(RESULTS_TYPE.STRESSFORCE_AXIAL).MyFillBrush, MyOffset, P3.GeneralInfo, ShowMinMax)
                            End If
                        End If
                    Next
                End If
            End If
Out:
        End Sub
        ''' <summary>
        ''' Returns the larger of the strut and anchor maximum FX values. If the strut lookup fails,
        ''' mx keeps its default of 0. If the anchor lookup fails, the strut maximum is returned.
        ''' </summary>
        Public Shared Function DrawPlan_MaxSupportReaction(ByRef S3 As List(Of Strut3DD), ByRef A3 As List(Of Anchor3D)) As Double
            On Error GoTo Out
            Dim mx As Double = Strut3DD.Return_MaxFX(S3)
            mx = Math.Max(mx, Anchor3D.Return_MaxFX(A3))
Out:
            Return mx
        End Function

        ''' <summary>
        ''' Has no visible-only mode and no On Error. An exception in the show-all branch passes to
        ''' the caller, while the level branch sits inside a Try that swallows errors.
        ''' </summary>
        Public Shared Sub DrawPlan_WalerStressChecks(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef W3 As List(Of WaleSegment), ByRef MyN As Integer, ByRef DS() As DesignSection,
                                ByRef Xo As Integer, ByRef Yo As Integer, ByRef OptShowAll As Boolean, ByRef MyCurrentLevel As Integer, ByRef P3 As Project3D_Deep)
            Dim idx As Integer
            ' The clamped idx is used only for the IsActive test. DrawStressCheck still receives
            ' the unclamped MyN.
            If OptShowAll Then
                For ctr = 0 To W3.Count - 1
                    'map to pointer
                    idx = Math.Min(W3(ctr).IsActive.GetUpperBound(0), MyN)
                    If W3(ctr).IsActive(idx) Then
                        W3(ctr).DrawStressCheck(g, MyN, P3.WaleSections, P3.WallPerimeters, P3.NODES, MyG, MyI, Xo, Yo, P3.NODES_VAR, P3.HydraulicWalers, P3)
                    End If
                Next
            Else
                'find z level
                Dim LevelMax As Double = P3.ViewingHeight
                ' The Catch is empty, so a failure part way through stops the remaining segments
                ' without any message. Overlays already drawn stay on the graphics.
                Try
                    Dim LevelMin As Double = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
                    For i = 0 To W3.Count - 1
                        idx = Math.Min(MyN, W3(i).IsActive.GetUpperBound(0))
                        If W3(i).IsActive(idx) Then
                            Dim Within As Boolean = False
                            ' Within is set only when Z passes the tolerance test against the band
                            ' from LevelMin to the viewing height.
                            If VAL_IsWithinTolerance(W3(i).Z, LevelMin, LevelMax) Then Within = True
                            If Within Then
                                W3(i).DrawStressCheck(g, MyN, P3.WaleSections, P3.WallPerimeters, P3.NODES, MyG, MyI, Xo, Yo, P3.NODES_VAR, P3.HydraulicWalers, P3)
                            End If
                        End If
                    Next
                Catch ex As Exception

                End Try

            End If

        End Sub
        ''' <summary>
        ''' A point is inside when 0 &lt;= x1 &lt;= ScaleX * (Xmax - Xmin) and 0 &lt;= y1 &lt;=
        ''' ScaleY * (Ymax - Ymin), with the bounds inclusive. For example, with ScaleX 10, Xmin 0
        ''' and Xmax 50, xmax is 500, so x1 = 500 passes and x1 = 520 returns False.
        ''' </summary>
        Public Shared Function IsWithinGraphLimits(ByRef MyG As GraphSetting, ByRef x1 As Integer, ByRef y1 As Integer) As Boolean
            ' A zero scale on either axis means no usable extent, so every point is treated as
            ' inside.
            If MyG.ScaleX = 0 Then
                Return True
            ElseIf MyG.ScaleY = 0 Then
                Return True
            Else
                Dim xmin As Integer = 0
                Dim xmax As Integer = MyG.ScaleX * (MyG.Xmax - MyG.Xmin)
                If x1 < xmin Then
                    Return False
                ElseIf x1 > xmax Then
                    Return False
                Else
                    Dim ymin As Integer = 0
                    Dim ymax As Integer = MyG.ScaleY * (MyG.Ymax - MyG.Ymin)
                    If y1 < ymin Then
                        Return False
                    ElseIf y1 > ymax Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            End If
        End Function
    End Class
End Module
