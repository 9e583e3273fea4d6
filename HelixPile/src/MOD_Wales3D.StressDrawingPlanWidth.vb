' Works out the plan-view geometry of a wale segment and draws it: plan width, azimuth and header
' angles, moment-joint markers, dimension chains and colour bands of stress check ratios. World
' coordinates go to screen with X = Xo + (x − Xmin)·ScaleX and Y = Yo + (Ymax − y)·ScaleY, so
' world Y points up the screen. Several width and angle routines share one rule. When the support
' is a Free_Support and the waler section has Auto_Angle set, the angle becomes 90 minus the
' support angle, and otherwise it stays at 90. DrawStressCheck collects the segment end nodes and
' passes them to DrawStressGradient, which reads ratios through ReturnStressCheck and colours
' through ReturnStressColor.
Imports System.Drawing.Drawing2D
Imports System.IO
Imports Clipper2Lib

Partial Module MOD_Wales3D
    Partial Public Class WaleSegment


        ''' <summary>
        ''' Draws one dashed black tick per ordinate in MC_L, each running from the segment axis at
        ''' that distance from NN1 to a point Offset1·MyWidth away, perpendicular to the NN1→NN2
        ''' direction.
        ''' </summary>
        Public Sub DrawMomentJoints(ByRef g As System.Drawing.Graphics, ByRef NN1 As NODE, ByRef NN2 As NODE, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation,
                                          ByRef Xo As Double, ByRef Yo As Double, ByRef Offset1 As Double,
                                          ByRef OptDrawBlackWhite As Boolean, ByRef MyWidth As Double)
            ' With no ordinates there is nothing to draw, and no pen is created.
            If MC_L.Count = 0 Then Exit Sub

            ' The angle of NN1→NN2 from the X axis, used both to move along the axis (cos, sin)
            ' and to step across it (−sin, cos).
            Dim Beta As Double = FindAnglefromX(NN1, NN2)

            'colore stress check
            Dim MyPen As New System.Drawing.Pen(System.Drawing.Brushes.Black)
            ' The dashed style sets these marks apart from the solid outline of the wale.
            MyPen.DashStyle = Drawing2D.DashStyle.Dash
            Dim X1_BASE As Double
            Dim X2_BASE As Double
            Dim Y1_BASE As Double
            Dim Y2_BASE As Double

            Dim X1 As Integer
            Dim Y1 As Integer
            Dim X2 As Integer
            Dim Y2 As Integer


            ' Example: NN1 = (0,0), Beta = 0, MC_L(i) = 2, Offset1 = 1, MyWidth = 0.5 gives a tick
            ' from (2,0) to (2,0.5) in world units.
            For i As Integer = 0 To MC_L.Count - 1
                'coordinate correte della riga per disegnare
                X1_BASE = NN1.X + MC_L(i) * System.Math.Cos(Beta)
                ' The tick end is the axis point rotated +90° by Offset1·MyWidth: −sin on X and
                ' +cos on Y.
                X2_BASE = NN1.X + MC_L(i) * System.Math.Cos(Beta) - Offset1 * MyWidth * System.Math.Sin(Beta)


                Y1_BASE = NN1.Y + MC_L(i) * System.Math.Sin(Beta)
                Y2_BASE = NN1.Y + MC_L(i) * System.Math.Sin(Beta) + Offset1 * MyWidth * System.Math.Cos(Beta)

                ' World to screen conversion; assigning to Integer rounds the pixel coordinate.
                X1 = Xo + (X1_BASE - MyG.Xmin) * MyG.ScaleX
                X2 = Xo + (X2_BASE - MyG.Xmin) * MyG.ScaleX

                ' Y is measured down from Ymax, so larger world Y draws higher on the screen.
                Y1 = Yo + (MyG.Ymax - Y1_BASE) * MyG.ScaleY
                Y2 = Yo + (MyG.Ymax - Y2_BASE) * MyG.ScaleY

                g.DrawLine(MyPen, X1, Y1, X2, Y2)

            Next
            ' The pen is created per call and released here once every tick is drawn.
            MyPen.Dispose()

        End Sub

        ''' <summary>
        ''' Returns the plan width for the active waler section type: 0 is a wale section, 1 is the
        ''' main section depth of a hydraulic waler, 2 is the depth of a timber section. Any other
        ''' type returns 0.
        ''' </summary>
        Public Function WaleSegment_PlanWidth(ByRef WS As List(Of WaleSection), ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef HydraulicWalers As List(Of HydraulicWale), ByRef TimberWalerSections As List(Of TimberSection), ByRef P3 As Project3D_Deep)
            ' The default is 90, meaning orthogonal. It is kept whenever the support is not a
            ' Free_Support, Auto_Angle is off, or a lookup below throws.
            Dim mydef As Double = 90
            Dim tempIsOrtoPar As Boolean
            Dim DSindex As Integer
            Dim SPI As Integer
            Dim WLi As Integer

            ' Index or lookup errors are swallowed, so the defaults (90, not orto-parallel) are
            ' used instead of failing.
            Try
                DSindex = WP(Me.WP_Index).DS_Index
                SPI = Me.SP_Index
                WLi = Me.WL_Index
                If DS(DSindex).Supports(SPI).Type = CalculationType.Free_Support Then
                    If WS(WLi).Auto_Angle = True Then
                        mydef = DS(DSindex).Supports(SPI).Angle
                        ' The support angle becomes an angle measured from the perpendicular.
                        ' Example: a support angle of 30 gives 60.
                        mydef = 90 - mydef
                        tempIsOrtoPar = True
                    End If
                End If
            Catch ex As Exception

            End Try


            ' Only three section types are handled; anything else falls through to the final
            ' Return 0.0.
            Select Case WalerSectionType
                Case 0
                    Dim myBV As Double = WaleSection_PlanWidth(WS(WLi), mydef, tempIsOrtoPar)
                    If IsCapBeam And WS(WLi).Type = 1 Then 'is a capBeam

                        'warning myBV is referred to a steel beam inserted in the middle of contiguous pile
                        'while the waler is welded to the side of the central one
                        'waler width must be brought to 0 if W(Me.WL_Index).D* W.ConvDX <0.5* W(Me.WL_Index).D

                        'I'm not sure about correct behaviour 
                        Dim INodeWall As Integer = WP(Me.WP_Index).SEGS(Me.WS_Index).WallIndex
                        ' The wall width is divided by ConvDX here, while the section width comes
                        ' from WaleSection_PlanWidth.
                        Dim bwall As Double = P3.DesignSections(DSindex).MyWall(INodeWall).W / P3.GeneralInfo.ConvDX

                        ' For a cap beam the result is half the section width less half the wall
                        ' width. Example: myBV = 0.6 and bwall = 0.4 give −0.2 + 0.3 = 0.1.
                        myBV = -bwall / ((2)) + myBV / 2

                    End If
                    Return myBV
                ' Hydraulic and timber walers use their section depth D as stored, with no angle
                ' or unit factor applied.
                Case 1
                    Return HydraulicWalers(WLi).MainSection.D
                Case 2
                    Return TimberWalerSections(WLi).D
            End Select
            Return 0.0
        End Function

        ''' <summary>
        ''' Returns the waler azimuth as 90 minus an angle. For a Free_Support it uses the support
        ''' angle when Auto_Angle is set and the section's own Beta when it is not. Otherwise it
        ''' stays at 90.
        ''' </summary>
        Public Function WaleSegment_AzAngle(ByRef WS As List(Of WaleSection), ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter)) As Double
            Dim mydef As Double = 90
            Try
                Dim myDS_Index = WP(Me.WP_Index).DS_Index
                Dim SPI As Integer = Me.SP_Index
                Dim WLi As Integer = Me.WL_Index
                If DS(myDS_Index).Supports(SPI).Type = CalculationType.Free_Support Then
                    If WS(WLi).Auto_Angle = True Then
                        mydef = DS(myDS_Index).Supports(SPI).Angle
                        mydef = 90 - mydef
                    Else
                        mydef = 90 - WS(WLi).Beta
                    End If
                End If

                ' A custom angle overrides every other case. It is skipped only if an earlier
                ' lookup in the Try block has already thrown. Example: CustomAngle = 30 gives 60.
                If UseCustomAngle Then mydef = 90 - CustomAngle
            Catch ex As Exception

            End Try
            ' Any exception leaves the value found so far, at worst the default 90.
            Return mydef
        End Function

        ''' <summary>
        ''' Returns the header offset width and sets the header azimuth AzHeader, which is an output
        ''' argument that starts at 90. Angle detection is the same as in WaleSegment_PlanWidth.
        ''' </summary>
        Public Function WaleSegment_HeaderOffsetAndAngle(ByRef WS As List(Of WaleSection), ByRef DS() As DesignSection,
                                                        ByRef WP As List(Of WallPerimeter), ByRef AzHeader As Double) As Double

            Dim mydef As Double = 90

            'Se minorato di 1/2pw ok
            'Se maggiorato di 1/2pw no

            AzHeader = 90 'default, ortogonale al parent
            Dim tempIsOrtoPar As Boolean
            Dim DSindex As Integer
            Dim SPI As Integer
            Dim WLi As Integer

            Try
                DSindex = WP(Me.WP_Index).DS_Index
                SPI = Me.SP_Index
                WLi = Me.WL_Index
                If DS(DSindex).Supports(SPI).Type = CalculationType.Free_Support Then
                    If WS(WLi).Auto_Angle = True Then
                        mydef = DS(DSindex).Supports(SPI).Angle
                        mydef = 90 - mydef
                        tempIsOrtoPar = True
                    End If
                End If
            Catch ex As Exception

            End Try


            ' The section plan width at the chosen angle; the branches below scale it and set
            ' AzHeader.
            Dim tmpHW As Double = WaleSection_PlanWidth(WS(WLi), mydef, tempIsOrtoPar)

            ' Only the auto-angle Free_Support case can move AzHeader away from 90.
            If tempIsOrtoPar = True Then
                Try
                    If WS(WLi).UseMultipleBeams = False Then
                        If WS(WLi).Type = WSType.Beam Then
                            ' A single beam uses a quarter of its plan width as the offset.
                            ' Example: 0.8 gives 0.2.
                            tmpHW = 0.25 * tmpHW
                            AzHeader = mydef
                        End If
                        ' A single slab keeps the full plan width and AzHeader stays at 90.
                        If WS(WLi).Type = WSType.Slab Then
                        End If
                    Else 'WALER BEAM IS MADE WITH MULTIPLE BEAMS
                        ' With multiple beams, both beams and slabs take the support-derived
                        ' azimuth and keep the full width.
                        If WS(WLi).Type = WSType.Beam Then
                            AzHeader = mydef
                        End If
                        If WS(WLi).Type = WSType.Slab Then
                            AzHeader = mydef
                        End If
                    End If
                Catch ex As Exception

                End Try

            Else
                ' In the orthogonal case every section type is reduced to a quarter of its width;
                ' mydef is reset but is not returned.
                tmpHW = 0.25 * tmpHW
                mydef = 90
            End If


            Return tmpHW


        End Function

        ''' <summary>
        ''' Returns the plan distance from a cursor point (Xcur, Ycur) to the start or end node of
        ''' the wale. With OptUseProjectionPoint it measures from the cursor's projection onto the
        ''' wale line instead. Any runtime error returns 0.
        ''' </summary>
        Public Function DistanceFromPoint(ByRef Xcur As Double, ByRef Ycur As Double, ByRef UseStartPT As Boolean, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter),
                            ByRef OptUseProjectionPoint As Boolean, ByRef WS As List(Of WaleSegment)) As Double
            ' On Error jumps to the label at the end, so the function returns its default 0.
            On Error GoTo jump
            Dim c As Double
            Dim d As Double

            ' The reference nodes come from GetStartEndNodes with no segment list and the last
            ' argument False.
            Dim SE = GetStartEndNodes(NN, NV, WP, Nothing, False)
            If UseStartPT Then
                c = SE(0).X
                d = SE(0).Y
            Else
                c = SE(1).X
                d = SE(1).Y
            End If
            ' Without projection this is a straight Euclidean distance in plan.
            If Not OptUseProjectionPoint Then
                Return Math.Sqrt(((Xcur - c) ^ 2 + (Ycur - d) ^ 2))
            Else
                Dim Az As Double = FindAnglefromX(SE(0), SE(1))
                Dim Np As New NODE
                ' The same condition is tested twice, so this branch runs exactly when the end
                ' type is Extend_no_limits.
                If ExtendWalerEndType = WalerExtension.Extend_no_limits And ExtendWalerEndType = WalerExtension.Extend_no_limits Then
                    ' If no projection point is found, control reaches Exit Function and 0 is
                    ' returned.
                    If FindProjectionPointToLine(SE(0).Y, SE(0).X, Az, Xcur, Ycur, Np.X, Np.Y) Then
                        Return Math.Sqrt(((Np.X - c) ^ 2 + (Np.Y - d) ^ 2))
                    End If
                Else
                    If FindProjectionPointToLine(SE(0).Y, SE(0).X, Az, Xcur, Ycur, Np.X, Np.Y) Then
                        Dim tempD = Math.Sqrt(((Np.X - c) ^ 2 + (Np.Y - d) ^ 2))


                        'a seconda se extend è vero allora considero la lunghezza extended come il punto più lontano di projection o del waler
                        Dim SE_noext = GetStartEndNodes(NN, NV, WP, WS, True)
                        'wall start
                        If UseStartPT Then
                            ' The sign is flipped only when the two node sets differ at this end.
                            ' Example along the axis: SE_noext(0) at 0, SE(0) at 1, Np at 3 gives
                            ' 3 > 1, so tempD = −2.
                            If NodesMatchPlan(SE_noext(0), SE(0), True) = False Then
                                If Node_DistancePlan(SE_noext(0), Np) > Node_DistancePlan(SE_noext(0), SE(0)) Then tempD *= -1
                            End If
                        Else
                            If NodesMatchPlan(SE_noext(1), SE(1), True) = False Then
                                If Node_DistancePlan(SE_noext(1), Np) > Node_DistancePlan(SE_noext(1), SE(1)) Then tempD *= -1
                            End If
                        End If

                        ' A negative value marks a projection farther from the SE_noext node than
                        ' the SE node is.
                        Return tempD
                    End If
                End If
                Exit Function
            End If
jump:
        End Function

        ''' <summary>
        ''' Draws the dimension chain for this segment using the extended start and end nodes. It
        ''' skips segments shorter than 30 screen units after scaling by ScaleX, where the labels
        ''' would not fit.
        ''' </summary>
        Public Sub DrawMyDimensions(ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer,
                                 ByRef MyN As Integer, ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep)

            Dim SE = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)
            If Node_DistancePlan(SE(0), SE(1)) * MyG.ScaleX < 30 Then
                Exit Sub
            End If
            ' Always requests waler extensions, matching the nodes found above.
            DrawMyDimensions(g, MyG, Xo, Yo, MyN, MyIndex, SE(0), SE(1), P3, True)
        End Sub

        ''' <summary>
        ''' Draws consecutive dimension spans along NNN1→NNN2. The span breaks are the ordinates
        ''' returned by PositionAllAStrutAnchorWalerExtendedArrays plus the full length TotL.
        ''' </summary>
        Public Sub DrawMyDimensions(ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer,
                                 ByRef MyN As Integer, ByRef MyIndex As Integer, ByRef NNN1 As NODE, ByRef NNN2 As NODE, ByRef P3 As Project3D_Deep,
                                 OptConsiderWalerExt As Boolean)
            Dim ordinata(0) As Double
            Dim myINTg(0) As Integer
            Dim ID2(0) As Integer
            Dim EI2(0) As Integer
            ReDim myINTg(0)
            ReDim ID2(0)
            myINTg(0) = 2

            Dim X1 As Double
            Dim X2 As Double
            Dim Y1 As Double
            Dim Y2 As Double

            X1 = NNN1.X 'X1_BASE
            X2 = NNN2.X 'X2_BASE

            Y1 = NNN1.Y 'Y1_BASE
            Y2 = NNN2.Y 'Y2_BASE

            Dim TotL As Double = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)

            ' Fills ordinata and its companion arrays in place; they start with one element each
            ' so they can be passed by reference.
            PositionAllAStrutAnchorWalerExtendedArrays(P3, MyN, ordinata, myINTg,
                                   ID2, MyIndex, EI2, P3.NODES, P3.NODES_VAR, P3.WallPerimeters,
                                    P3.WaleSegments, OptConsiderWalerExt, TotL)


            ' Grows every array by one slot so the waler end can be appended.
            Dim kk As Integer = ordinata.GetUpperBound(0) + 1
            ReDim Preserve ordinata(kk)
            ReDim Preserve myINTg(kk)
            ReDim Preserve ID2(kk)
            ReDim Preserve EI2(kk)


            'filo waler
            ordinata(kk) = TotL
            ' The full length is added so the last span reaches the end of the waler.
            myINTg(kk) = 2


            ' Sorting and removing duplicates let each consecutive pair form one span without
            ' zero-length repeats.
            Array_Sort(ordinata, False)
            Array_removeDuplicate(ordinata)

            kk = ordinata.GetUpperBound(0)

            Dim tempX1 As Double
            Dim tempY1 As Double
            Dim tempX2 As Double
            Dim tempY2 As Double

            Dim ScrX1 As Double
            Dim ScrY1 As Double
            Dim ScrX2 As Double
            Dim ScrY2 As Double

            ' The dimension offset is 5 or 1.5 world units, depending on the unit system. It is
            ' negated and scaled so it sits on the same side whatever the zoom.
            Dim SC As Double = 5
            If P3.GeneralInfo.UnitSystem > 1 Then SC = 1.5
            SC *= -MyG.ScaleX
            Dim Txt As String

            tempX1 = X1 'X1_BASE
            tempY1 = Y1 'Y1_BASE
            ' The first span starts at NNN1 itself; each later span starts where the previous one
            ' ended.
            ScrX1 = Xo + (tempX1 - MyG.Xmin) * MyG.ScaleX
            ScrY1 = Yo + (MyG.Ymax - tempY1) * MyG.ScaleY
            For i As Integer = 1 To kk
                ' Linear interpolation along the segment. Example: ordinate 2.5 on a line of TotL
                ' 10 is a quarter of the way from NNN1 to NNN2.
                tempX2 = X1 + ordinata(i) * (X2 - X1) / (TotL) 'X2_BASE
                tempY2 = Y1 + ordinata(i) * (Y2 - Y1) / (TotL) 'Y2_BASE
                ScrX2 = Xo + (tempX2 - MyG.Xmin) * MyG.ScaleX
                ScrY2 = Yo + (MyG.Ymax - tempY2) * MyG.ScaleY

                ' The label is the span length rounded to 3 decimals followed by the length unit.
                ' Example: ordinates 2.5 and 6 give "3.5" plus the unit.
                Txt = Math.Round(ordinata(i) - ordinata(i - 1), 3)
                Txt += P3.GeneralInfo.UnitL

                DrawDimension(g, ScrX1, ScrY1, ScrX2, ScrY2, 10, SC, Txt, System.Drawing.Color.Red, MyFontMedium)

                ' Carries the end point forward so the spans form a continuous chain.
                ScrX1 = ScrX2
                ScrY1 = ScrY2
            Next
        End Sub

        ''' <summary>
        ''' Returns the same sorted, de-duplicated ordinates that DrawMyDimensions uses, ending with
        ''' the full length TotL, without drawing anything.
        ''' </summary>
        Public Function ReturnBracingLengthsAlongWaler(ByRef MyN As Integer, ByRef P3 As Project3D_Deep, ByRef OptConsiderWalerExtensions As Boolean) As Double()
            Dim SE = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderWalerExtensions)

            Dim ordinata(0) As Double
            Dim myINTg(0) As Integer
            Dim ID2(0) As Integer
            Dim EI2(0) As Integer
            ReDim myINTg(0)
            ReDim ID2(0)
            myINTg(0) = 2

            Dim X1 As Double
            Dim X2 As Double
            Dim Y1 As Double
            Dim Y2 As Double

            X1 = SE(0).X 'X1_BASE
            X2 = SE(1).X 'X2_BASE

            Y1 = SE(0).Y 'Y1_BASE
            Y2 = SE(1).Y 'Y2_BASE

            Dim TotL As Double = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)

            ' Finds this segment's position in the segment list by its Tag, which the bracing
            ' positioning needs.
            Dim MyIndex As Integer = ReturnIndexFromTag(P3.WaleSegments, Tag)

            PositionAllAStrutAnchorWalerExtendedArrays(P3, MyN, ordinata, myINTg,
                               ID2, MyIndex, EI2, P3.NODES, P3.NODES_VAR, P3.WallPerimeters,
                                P3.WaleSegments, OptConsiderWalerExtensions, TotL)

            Dim kk As Integer = ordinata.GetUpperBound(0) + 1
            ReDim Preserve ordinata(kk)
            ReDim Preserve myINTg(kk)
            ReDim Preserve ID2(kk)
            ReDim Preserve EI2(kk)


            'filo waler
            ordinata(kk) = TotL
            myINTg(kk) = 2


            Array_Sort(ordinata, False)
            Array_removeDuplicate(ordinata)

            kk = ordinata.GetUpperBound(0)
            ' The array starts at whatever the positioning routine placed in element 0, as in
            ' DrawMyDimensions.
            Return ordinata


        End Function

        ''' <summary>
        ''' Picks which ratio to draw from the display flags and hands off to the overload below.
        ''' </summary>
        Public Sub DrawStressCheck(ByRef g As System.Drawing.Graphics, ByRef MyN As Integer, ByRef WSEC As List(Of WaleSection),
                                        ByRef WP As List(Of WallPerimeter), ByRef NN As List(Of NODE), ByRef MyG As GraphSetting,
                                   ByRef MyI As ProjectInformation, ByRef Xo As Double, ByRef Yo As Double, ByRef NV As List(Of NODE_VAR), ByRef HWSEC As List(Of HydraulicWale),
                                   ByRef P3 As Project3D_Deep)

            Dim TYP As Integer
            ' Later flags override earlier ones, so shear beats moment and moment beats combined;
            ' with no flag set, TYP stays 0.
            If Show_Ratio_Combined = True Then TYP = WalerResultTypes.Combined_Ratio
            If Show_Ratio_Moment = True Then TYP = WalerResultTypes.Ratio_Moment
            If Show_Ratio_Shear = True Then TYP = WalerResultTypes.Ratio_Shear

            DrawStressCheck(g, MyN, WSEC, WP, NN, MyG, MyI, Xo, Yo, NV, TYP, HWSEC, P3)

        End Sub
        ''' <summary>
        ''' Works out the plan end nodes of this segment and draws its stress band through
        ''' DrawStressGradient, using the waler results in MyWaler and the section index WL_Index.
        ''' </summary>
        Public Sub DrawStressCheck(ByRef g As System.Drawing.Graphics, ByRef MyN As Integer, ByRef WSEC As List(Of WaleSection),
                                        ByRef WP As List(Of WallPerimeter), ByRef NN As List(Of NODE), ByRef MyG As GraphSetting,
                                   ByRef MyI As ProjectInformation, ByRef Xo As Double, ByRef Yo As Double, ByRef NV As List(Of NODE_VAR), ByRef TYP As Integer, ByRef HWSEC As List(Of HydraulicWale),
                                   ByRef P3 As Project3D_Deep)

            'TYP=0 'Combined Ratio
            'TYP=1 'Moment Ratio
            'TYP=2 'Shear Ratio

            Dim SLD As New SolidBrush(System.Drawing.Color.Red)

            Dim wpi As Integer
            Dim wsi As Integer
            Dim wli As Integer
            Dim X1_BASE As New NODE
            Dim X2_BASE As New NODE

            ' wsi starts as SP_Index but is replaced by WS_Index when a wall perimeter is used.
            wli = WL_Index
            wsi = SP_Index
            ' When UseWallSegment is True, or a lookup fails, the end nodes stay as new default
            ' NODE objects.
            If UseWallSegment = False Then
                Try
                    ' Nodes come from the wall perimeter segment when one is assigned, and from
                    ' the segment's own N1 and N2 otherwise.
                    If WP_Index >= 0 Then
                        wpi = WP_Index
                        wsi = WS_Index

                        X1_BASE = NN(WP(wpi).SEGS(wsi).N1).Clone(False)
                        X2_BASE = NN(WP(wpi).SEGS(wsi).N2).Clone(False)
                    Else
                        X1_BASE = NN(N1).Clone(False)
                        X2_BASE = NN(N2).Clone(False)
                    End If
                Catch ex As Exception

                End Try
            End If


            ' NN1 and NN2 only set the band direction; the band positions come from the waler
            ' result stations.
            DrawStressGradient(g, MyN, Me.MyWaler, WSEC, Xo, Yo, X1_BASE, X2_BASE, MyG, TYP, HWSEC, wli, P3)
            SLD.Dispose()


        End Sub

        ''' <summary>
        ''' Fills one quadrilateral per pair of consecutive result stations. One edge lies on the
        ''' station line and the other is offset by the plan width. Each quad is coloured by the
        ''' ratio at its end station, and the highest ratio can be labelled.
        ''' </summary>
        Public Sub DrawStressGradient(ByRef g As System.Drawing.Graphics,
                              ByRef MyN As Integer,
                          ByRef tempWL As WalerBeamResults,
                          ByRef WSEC As List(Of WaleSection),
                          ByRef Xo As Integer,
                          ByRef Yo As Integer,
                          ByRef NN1 As NODE,
                          ByRef NN2 As NODE,
                          ByRef MyG As GraphSetting,
                          ByRef TYP As Integer,
                          ByRef HWSEC As List(Of HydraulicWale),
                          indxSEC As Integer, ByRef P3 As Project3D_Deep)

            Dim RatioCurrent As Double
            Dim MaxRatioCurrent As Double
            Dim yI As Integer
            Dim i As Integer

            Dim SLD As New SolidBrush(System.Drawing.Color.Red)
            ' The width includes the cap beam adjustment, so a cap beam band is narrower than its
            ' section.
            Dim WalePlanWidth As Double = Return_MyPlanWidth(WSEC, HWSEC, indxSEC, P3)

            'inversione coordinate per disegnare da direzione opposta 
            Dim Beta As Double = FindAnglefromX(NN2.X, NN2.Y, NN1.X, NN1.Y)
            ' The angle is taken from NN2 to NN1 and turned by 90°, so the offset below lies
            ' across the segment.
            Beta += Math.PI / 2

            Dim x1 As Integer
            Dim x2 As Integer
            Dim x3 As Integer
            Dim x4 As Integer

            Dim y1 As Integer
            Dim y2 As Integer
            Dim y3 As Integer
            Dim y4 As Integer

            ' The band offset in world units. moveY is added to Ymax in the screen formula, which
            ' moves the point by −moveY in world Y.
            Dim moveX As Double = -WalePlanWidth * Math.Cos(Beta)
            Dim moveY As Double = +WalePlanWidth * Math.Sin(Beta)


            Dim tempPath As New GraphicsPath

            i = 0
            ' Station 0 seeds the first quad's start edge; the loop then works from station 1 on.
            x1 = Xo + (tempWL.x(i) - MyG.Xmin) * MyG.ScaleX
            y1 = Yo + (MyG.Ymax - tempWL.y(i)) * MyG.ScaleY

            x2 = Xo + (tempWL.x(i) + moveX - MyG.Xmin) * MyG.ScaleX
            y2 = Yo + (MyG.Ymax + moveY - tempWL.y(i)) * MyG.ScaleY

            ' Each pass i fills the area between stations i−1 and i, so n+1 stations give n quads.
            For i = 1 To tempWL.x.GetUpperBound(0)
                x3 = Xo + (tempWL.x(i) - MyG.Xmin) * MyG.ScaleX
                y3 = Yo + (MyG.Ymax - tempWL.y(i)) * MyG.ScaleY


                x4 = Xo + (tempWL.x(i) + moveX - MyG.Xmin) * MyG.ScaleX
                y4 = Yo + (MyG.Ymax + moveY - tempWL.y(i)) * MyG.ScaleY

                'colore stress check
                SLD.Color = ReturnStressColor(TYP, i, MyN)

                tempPath.Reset() ' needed because the GraphicsPath is reused

                ' create a "quad" path using the 4 points
                tempPath.AddLine(x1, y1, x2, y2)
                ' The corners are visited in order (axis, offset, next offset, next axis), so the
                ' outline does not cross itself.
                tempPath.AddLine(x2, y2, x4, y4)
                tempPath.AddLine(x4, y4, x3, y3)
                tempPath.CloseFigure()

                ' fill it now
                g.FillPath(SLD, tempPath)


                ' The end edge of this quad becomes the start edge of the next one.
                x1 = x3
                x2 = x4
                y1 = y3
                y2 = y4
            Next 'NEXT I
            tempPath.Dispose()
            SLD.Dispose()

            'WALER MAX STRESS
            If Show_MinMax = True Then
                ' yI = −1 and MaxRatioCurrent = 0 mean that only positive ratios can be labelled.
                yI = -1
                ' The search covers the same stations (1 on) that were coloured above.
                For i = 1 To tempWL.x.GetUpperBound(0)
                    RatioCurrent = ReturnStressCheck(TYP, i, MyN)
                    If RatioCurrent > MaxRatioCurrent Then
                        yI = i
                        MaxRatioCurrent = RatioCurrent
                    End If
                Next 'NEXT I
                ' If no ratio exceeds 0, no label is drawn.
                If yI >= 0 Then
                    i = yI

                    ' The label is anchored at the offset edge of the worst station.
                    x4 = Xo + (tempWL.x(i) + moveX - MyG.Xmin) * MyG.ScaleX
                    y4 = Yo + (MyG.Ymax + moveY - tempWL.y(i)) * MyG.ScaleY

                    Dim mytext As String = ""
                    Select Case TYP
                        Case 0 'Combined Ratio
                            mytext = "RAT= "
                        Case 1 'Moment Ratio
                            mytext = "RATM="
                        Case 2 'shear Ratio
                            mytext = "RATV="
                    End Select
                    ' Example: TYP 1 and a ratio of 0.87654 give "RATM=0.877".
                    mytext &= Math.Round(MaxRatioCurrent, 3)

                    'stampo
                    g.DrawString(mytext, MyFontMedium, Brushes.Black, x4, y4)
                End If
            End If 'SHOW_MINMAX
            '------------------------------------------------------

        End Sub


        ''' <summary>
        ''' Maps a station's ratio to a colour through interpolatedColor, and falls back to red if
        ''' either step throws.
        ''' </summary>
        Public Function ReturnStressColor(ByRef TYP As Integer, ByRef i As Integer, ByRef MyN As Integer) As Drawing.Color
            'FUNCTION NOT FAILING
            Try
                Return interpolatedColor(ReturnStressCheck(TYP, i, MyN))
            Catch ex As Exception
                Return System.Drawing.Color.Red
            End Try
        End Function
        ''' <summary>
        ''' Returns the combined, moment or shear ratio at station i for result set MyN. NaN and
        ''' errors become 100, so bad data shows as a failing value.
        ''' </summary>
        Public Function ReturnStressCheck(ByRef TYP As Integer, ByRef i As Integer, ByRef MyN As Integer) As Double
            Try

                ' MyN is clamped to the last result set. Example: MyN = 5 with upper bound 3 reads
                ' set 3.
                Dim INdx As Integer = Math.Min(MyN, MyWaler.RES.GetUpperBound(0))


                ' A TYP other than 0, 1 or 2 leaves the function's default of 0.
                Select Case TYP
                    Case 0 'Combined Ratio
                        ReturnStressCheck = MyWaler.RES(INdx).StressCheck(i)
                    Case 1 'Moment Ratio
                        ReturnStressCheck = MyWaler.RES(INdx).StressCheckM(i)
                    Case 2 'shear Ratio
                        ReturnStressCheck = MyWaler.RES(INdx).StressCheckV(i)
                End Select


                ' NaN, for example from a zero capacity, is reported as 100.
                If Double.IsNaN(ReturnStressCheck) Then
                    ReturnStressCheck = 100
                End If

            Catch ex As Exception
                Return 100
            End Try
        End Function


        'occhio che fa dei APPROXIMATION (mod. 25 07 18) 
        Public Function Return_MyPlanWidth(ByRef WLS As List(Of WaleSection), ByRef HWLS As List(Of HydraulicWale),
                                           ByRef IndxSec As Integer, ByRef P3 As Project3D_Deep, Optional AdjustForCap As Boolean = True) As Double
            ' A negative section index means no section, so the width is 0.
            If IndxSec < 0 Then Return 0
            Select Case WalerSectionType
                Case 1
                    Return Return_MyPlanWidthBase(HWLS(IndxSec), P3.GeneralInfo)
                Case 0
                    Dim tmpW As Double = Return_MyPlanWidthBase(WLS(IndxSec), P3.GeneralInfo)
                    ' The cap beam case applies only to section Type 1, when AdjustForCap is set
                    ' and the segment is a cap beam.
                    If WLS(IndxSec).Type = 1 And AdjustForCap AndAlso IsCapBeam Then
                        tmpW *= 0.5
                        Try
                            Dim DSindex As Integer = P3.WallPerimeters(WP_Index).SEGS(WS_Index).DSindex
                            Dim INodeWall As Integer = P3.WallPerimeters(WP_Index).SEGS(WS_Index).WallIndex
                            ' Width becomes half the section width less half the wall width.
                            ' Example: base 0.8 and W 0.5 give 0.4 − 0.25 = 0.15. If the lookup
                            ' throws, the halved width is kept.
                            tmpW = -0.5 * P3.DesignSections(DSindex).Staging(INodeWall).MyWall.W + tmpW
                        Catch ex As Exception

                        End Try
                    End If
                    Return tmpW
                Case 2
                    ' Timber uses depth D converted by ConvDX; a type outside 0–2 returns the
                    ' default 0.
                    Return P3.TimberWalerSections(IndxSec).D * P3.GeneralInfo.ConvDX
            End Select
        End Function
        ''' <summary>
        ''' The same as Return_MyPlanWidth but without the cap beam halving and wall deduction.
        ''' </summary>
        Public Function Return_MyPlanWidthNoCapEffect(ByRef WLS As List(Of WaleSection), ByRef HWLS As List(Of HydraulicWale),
                                           ByRef IndxSec As Integer, ByRef P3 As Project3D_Deep) As Double
            If IndxSec < 0 Then Return 0
            Select Case WalerSectionType
                Case 1
                    Return Return_MyPlanWidthBase(HWLS(IndxSec), P3.GeneralInfo)
                Case 0
                    Return Return_MyPlanWidthBase(WLS(IndxSec), P3.GeneralInfo)
                Case 2


                    Return P3.TimberWalerSections(IndxSec).D * P3.GeneralInfo.ConvDX

            End Select

        End Function

        ''' <summary>
        ''' Turns the section's Beta into the angle that Return_MyPlanWidthBase for steel expects
        ''' (90 minus Beta). Type 0 sections are steel beams; any other type is measured as a
        ''' concrete section.
        ''' </summary>
        Public Function Return_MyPlanWidthBase(ByRef W As WaleSection, ByRef MyI As ProjectInformation) As Double
            'WATCHOUT THIS FUNCTION WILL ONLY CONSIDER THE VERTICAL LINE BEAM WIDTH
            Dim localBETA As Double = 90 - W.Beta
            If W.Type = 0 Then Return Return_MyPlanWidthBase(W.BM, localBETA, MyI)
            Return Return_MyPlanWidthBase(W.SL, MyI)
        End Function
        Public Function Return_MyPlanWidthBase(ByRef W As HydraulicWale, ByRef MyI As ProjectInformation) As Double
            ' Hydraulic walers always use the main section at 90, which gives its depth D for
            ' types 0, 1, 2 and 3.
            Return Return_MyPlanWidthBase(W.MainSection, 90, MyI)
        End Function

        ''' <summary>
        ''' Returns the plan footprint of a steel beam at angle BETA in degrees, converted by
        ''' ConvDX; unknown beam types give 0.
        ''' </summary>
        Public Function Return_MyPlanWidthBase(ByRef MyBM As SteelBeam, ByRef BETA As Double, ByRef MyI As ProjectInformation) As Double


            Dim Bradiant As Double = (BETA * Math.PI / 180)
            Dim tmpBm As Double

            ' Types 0 and 3 project both dimensions. Exact 90 gives D and exact 0 gives bf.
            If MyBM.Type = 0 Or MyBM.Type = 3 Then
                ' These are exact comparisons; a value such as 89.9999 falls to the projection
                ' formula.
                If BETA = 90 Then
                    tmpBm = MyBM.D
                ElseIf BETA = 0 Then
                    tmpBm = MyBM.bf
                Else
                    ' Example: D = 0.4, bf = 0.2, BETA = 30 gives 0.4·0.5 + 0.2·0.866 ≈ 0.373.
                    tmpBm = (MyBM.D * Math.Abs(Math.Sin(Bradiant)) + MyBM.bf * Math.Abs(Math.Cos(Bradiant)))
                End If
            ElseIf MyBM.Type = 1 Then
                ' Type 1 uses D at every angle.
                tmpBm = MyBM.D
            ElseIf MyBM.Type = 2 Then
                ' Type 2 uses D only at exactly 90, and bf at every other angle.
                If BETA = 90 Then
                    tmpBm = MyBM.D
                Else
                    tmpBm = MyBM.bf
                End If
            End If

            ' The unit conversion is applied once, after the dimension is chosen.
            tmpBm *= MyI.ConvDX
            Return tmpBm

        End Function

        ''' <summary>
        ''' A concrete section's plan width is its height H converted by ConvDX.
        ''' </summary>
        Public Function Return_MyPlanWidthBase(ByRef MySL As ConcreteSection, ByRef MyI As ProjectInformation) As Double
            Return MySL.H * MyI.ConvDX

        End Function
    End Class
End Module
