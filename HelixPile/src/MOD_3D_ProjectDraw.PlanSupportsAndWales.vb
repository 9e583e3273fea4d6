' Draws plan-view symbols onto a GDI+ surface for excavation supports repeated along the walls and
' for wale segments. DrawPlan_Supports works out where each repeated copy of a support falls. With
' no skew it steps along Y; with skew it steps along a line at the section's angle through each
' wall's position. It then hands each copy to a drawer chosen by support type. The fixed and
' spring drawers here map model coordinates to pixels themselves, using the GraphSetting's
' minimum, scale and reverse flags plus a pixel origin. Wale drawing either walks a precomputed
' list of visible indices or filters every segment by stage and elevation.
Option Strict Off
Option Explicit On

Imports DeepEx
Partial Module MOD_3D_ProjectDraw

    Partial Public Class ProjectPlanDraw

        ''' <summary>
        ''' Draws every support active at stage MyN, repeated at its spacing S, and dispatches each
        ''' copy by type to the matching plan drawer with a model X and a drawing angle. MySP(I).S
        ''' must be nonzero, because both branches divide by it.
        ''' </summary>
        Public Shared Sub DrawPlan_Supports(ByRef g As Graphics, ByRef MyN As Integer, ByRef MySP As List(Of Support), ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef SCLLOAD As Double, ByRef Ystart As Double, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            Dim I As Integer
            Dim StartMeter As Integer
            Dim EndMeter As Integer
            Dim Ymeter As Double
            Dim J As Integer

            ' An angle of zero keeps copies on a vertical line at each support's own X, with angle
            ' Math.PI passed to the drawers.
            If DS.AngleFromY = 0 Then
                'No skewing is used, use original function
                For I = MySP.Count - 1 To 0 Step -1 'draw in reverse order such as Lower layer strut is drawn first
                    ' Assigning the quotient to an Integer rounds it, so the range may start or
                    ' end one step past the view. For example, Ymin=0, Ystart=2 and S=3 give
                    ' StartMeter=round(-0.67)=-1, which is Ymeter=-1.
                    StartMeter = (MyG.Ymin - Ystart) / MySP(I).S
                    EndMeter = (MyG.Ymax - Ystart) / MySP(I).S
                    For J = StartMeter To EndMeter
                        Ymeter = Ystart + MySP(I).S * J
                        ' This range check drops the copies that rounding pushed just outside
                        ' Ymin..Ymax, such as the Ymeter=-1 above.
                        If Ymeter <= MyG.Ymax And Ymeter >= MyG.Ymin Then
                            If MySP(I).IsActive(MyN) = True Then
                                ' Tiebacks index into P3.Tiebacks, struts and rakers into
                                ' P3.Struts, and slabs into P3.Slabs, each through MySP(I).Index.
                                ' Fixed and spring supports need no project record.
                                Select Case MySP(I).Type
                                    Case SupportType.Tieback
                                        MOD_Tiebacks.Tieback.DrawPlan_Tieback(g, MySP(I), P3.Tiebacks(MySP(I).Index), MyN, MyXo, MyYo, Ymeter, MyG, MyI, MySP(I).X, Math.PI)
                                    Case SupportType.Strut
                                        DrawPlan_Strut(g, MySP(I), P3.Struts(MySP(I).Index), MyN, MyXo, MyYo, Ymeter, MyG, MyI, DS, MySP(I).X, Math.PI, P3)
                                    Case SupportType.Raker
                                        DrawPlan_Raker(g, MySP(I), P3.Struts(MySP(I).Index), MyN, MyXo, MyYo, Ymeter, MyG, MyI, DS, MySP(I).X, Math.PI, P3)
                                    Case SupportType.Slab
                                        MOD_Slabs.DrawPlan_FloorSlab(g, MySP(I), P3.Slabs(MySP(I).Index), MyN, MyXo, MyYo, Ymeter, MyG, MyI, SCLLOAD, MySP(I).X, Math.PI, P3)
                                    Case SupportType.FixedEarth
                                        DrawPlan_FixedSupport(g, MySP(I), MyN, MyXo, MyYo, Ymeter, MyG, MyI, MySP(I).X, Math.PI)
                                    Case SupportType.SpringSUpport
                                        DrawPlan_SpringSupport(g, MySP(I), MyN, MyXo, MyYo, Ymeter, MyG, MyI, DS, MySP(I).X, Math.PI)

                                End Select

                            End If
                        End If
                    Next J
                Next I

                Exit Sub
            Else
                'Use angle from Y axis, and rotate 90 Degrees to X-axis
                Dim TH_RAD As Double = DS.AngleFromY * Math.PI / 180 + Math.PI / 2

                Dim X1 As Double
                Dim Y1 As Double
                Dim X2 As Double
                Dim Y2 As Double
                Dim ArrowCheck1 As Boolean
                Dim ArrowCheck2 As Boolean

                ' TH_RAD is the skew turned a further 90 degrees; AngleFromY=30 gives 120 degrees,
                ' about 2.094 rad. The X1,Y1 and X2,Y2 outputs serve below as the two ends of the
                ' line through wall 0's position at TH_RAD. When OK is False, supports on wall 0
                ' are skipped.
                Dim OK As Boolean = Mod_Math.ArrowBoxIntersect(DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, TH_RAD, MyG.Xmin, MyG.Xmax, MyG.Ymax, MyG.Ymin, X1, Y1, ArrowCheck1, X2, Y2, ArrowCheck2)

                Dim X3 As Double
                Dim Y3 As Double
                Dim X4 As Double
                Dim Y4 As Double
                Dim OK2 As Boolean
                ' OK2 keeps its default False unless a right wall is in use, so supports with
                ' WallIndex 1 are skipped in that case.
                If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then
                    Dim ArrowCheck3 As Boolean
                    Dim ArrowCheck4 As Boolean
                    OK2 = Mod_Math.ArrowBoxIntersect(DS.Staging(1).MyWall.X, DS.Staging(1).MyWall.Y, TH_RAD, MyG.Xmin, MyG.Xmax, MyG.Ymax, MyG.Ymin, X3, Y3, ArrowCheck3, X4, Y4, ArrowCheck4)
                End If
                ' Supports are visited from the last index down, as in the unskewed branch, so
                ' earlier entries are drawn last and end up on top.
                For I = MySP.Count - 1 To 0 Step -1 'draw in reverse order such as Lower layer strut is drawn first
                    If MySP(I).IsActive(MyN) Then
                        Dim MeterScaleLeft As Integer
                        Dim MeterScaleRight As Integer
                        Dim XoffsetScale As Double
                        Dim YoffsetScale As Double
                        If MySP(I).WallIndex = 0 Then
                            If OK = False Then Continue For
                            ' Each end's distance from the wall point is divided by S and rounded
                            ' to a whole step count. For example, a distance of 10 with S=4 gives
                            ' 3 steps (round of 2.5 to even is 2, but 10/4=2.5 rounds to 2).
                            MeterScaleLeft = Math.Sqrt((X2 - DS.Staging(0).MyWall.X) ^ 2 + (Y2 - DS.Staging(0).MyWall.Y) ^ 2) / MySP(I).S
                            MeterScaleRight = Math.Sqrt((X1 - DS.Staging(0).MyWall.X) ^ 2 + (Y1 - DS.Staging(0).MyWall.Y) ^ 2) / MySP(I).S
                            Dim ANG_1 As Double = Mod_Math.FindAnglefromX(X2, Y2, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y)
                            ' The count becomes negative when that end lies outside the 0..pi
                            ' angle range, turning the two counts into signed step limits on
                            ' either side of the anchor.
                            If Not (ANG_1 >= 0 And ANG_1 <= Math.PI) Then MeterScaleLeft = MeterScaleLeft * -1
                            ' The right-hand sign test measures from the wall point shifted by the
                            ' wall width W along TH_RAD, not from the wall point itself.
                            XoffsetScale = DS.Staging(0).MyWall.X + DS.Staging(0).MyWall.W * Math.Cos(TH_RAD)
                            YoffsetScale = DS.Staging(0).MyWall.Y + DS.Staging(0).MyWall.W * Math.Sin(TH_RAD)
                            'Adjust the zero anchor for the wall offset
                            Dim ANG_2 As Double = Mod_Math.FindAnglefromX(X1, Y1, XoffsetScale, YoffsetScale)
                            If Not (ANG_2 >= 0 And ANG_2 <= Math.PI) Then MeterScaleRight = MeterScaleRight * -1

                            XoffsetScale = DS.Staging(0).MyWall.X + DS.Staging(0).MyWall.W * Math.Cos(TH_RAD)
                            YoffsetScale = DS.Staging(0).MyWall.Y + DS.Staging(0).MyWall.W * Math.Sin(TH_RAD)

                        ElseIf MySP(I).WallIndex = 1 Then
                            ' Wall 1 follows the same steps using X3,Y3 and X4,Y4, but both sign
                            ' tests measure from its unshifted position, which also serves as the
                            ' anchor.
                            If OK2 = False Then Continue For
                            MeterScaleLeft = Math.Sqrt((X4 - DS.Staging(1).MyWall.X) ^ 2 + (Y4 - DS.Staging(1).MyWall.Y) ^ 2) / MySP(I).S
                            MeterScaleRight = Math.Sqrt((X3 - DS.Staging(1).MyWall.X) ^ 2 + (Y3 - DS.Staging(1).MyWall.Y) ^ 2) / MySP(I).S
                            Dim ANG_1 As Double = Mod_Math.FindAnglefromX(X4, Y4, DS.Staging(1).MyWall.X, DS.Staging(1).MyWall.Y)
                            If Not (ANG_1 >= 0 And ANG_1 <= Math.PI) Then MeterScaleLeft = MeterScaleLeft * -1
                            Dim ANG_2 As Double = Mod_Math.FindAnglefromX(X3, Y3, DS.Staging(1).MyWall.X, DS.Staging(1).MyWall.Y)
                            If Not (ANG_2 >= 0 And ANG_2 <= Math.PI) Then MeterScaleRight = MeterScaleRight * -1
                            XoffsetScale = DS.Staging(1).MyWall.X
                            YoffsetScale = DS.Staging(1).MyWall.Y

                        End If
                        ' Drawers receive the skew plus pi instead of Math.PI; AngleFromY=30 gives
                        ' 210 degrees.
                        Dim THETACRANE As Double = DS.AngleFromY * Math.PI / 180 + Math.PI
                        ' The X anchor is shifted by wall 0's width times sin(TH_RAD) whichever
                        ' wall the support belongs to.
                        XoffsetScale = XoffsetScale + DS.Staging(0).MyWall.W * Math.Sin(TH_RAD)

                        ' Unlike the unskewed branch, no Ymin..Ymax check follows, so every step
                        ' between the two signed limits is drawn.
                        For J = Math.Min(MeterScaleRight, MeterScaleLeft) To Math.Max(MeterScaleLeft, MeterScaleRight)
                            ' Each copy lies J*S along TH_RAD from the anchor. For example,
                            ' TH_RAD=120 degrees, S=2 and J=3 add 6*cos=-3 to X and 6*sin=5.196 to
                            ' Y.
                            Dim Xcoord As Double = XoffsetScale + J * MySP(I).S * Math.Cos(TH_RAD)
                            Ymeter = YoffsetScale + J * MySP(I).S * Math.Sin(TH_RAD)
                            Select Case MySP(I).Type
                                Case SupportType.Tieback
                                    MOD_Tiebacks.Tieback.DrawPlan_Tieback(g, MySP(I), P3.Tiebacks(MySP(I).Index), MyN, MyXo, MyYo, Ymeter, MyG, MyI, Xcoord, THETACRANE)
                                Case SupportType.Strut
                                    DrawPlan_Strut(g, MySP(I), P3.Struts(MySP(I).Index), MyN, MyXo, MyYo, Ymeter, MyG, MyI, DS, Xcoord, THETACRANE, P3)
                                Case SupportType.Raker
                                    DrawPlan_Raker(g, MySP(I), P3.Struts(MySP(I).Index), MyN, MyXo, MyYo, Ymeter, MyG, MyI, DS, Xcoord, THETACRANE, P3)
                                Case SupportType.Slab
                                    MOD_Slabs.DrawPlan_FloorSlab(g, MySP(I), P3.Slabs(MySP(I).Index), MyN, MyXo, MyYo, Ymeter, MyG, MyI, SCLLOAD, Xcoord, THETACRANE, P3)
                                Case SupportType.FixedEarth
                                    DrawPlan_FixedSupport(g, MySP(I), MyN, MyXo, MyYo, Ymeter, MyG, MyI, Xcoord, THETACRANE)
                                Case SupportType.SpringSUpport
                                    DrawPlan_SpringSupport(g, MySP(I), MyN, MyXo, MyYo, Ymeter, MyG, MyI, DS, Xcoord, THETACRANE)
                            End Select
                        Next J
                    End If
                Next I
            End If
        End Sub

        ''' <summary>
        ''' Draws a pinned support as two filled plates on either side of a white circle centred on
        ''' the mapped point.
        ''' </summary>
        Public Shared Sub DrawPlan_FixedSupport(ByRef g As Graphics, ByRef MySP As Support, ByRef MyStage As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Ycoord As Double, ByRef MyG As GraphSetting, MyI As ProjectInformation, ByRef Xcoord As Double, ByRef THETArad As Double)
            Dim PX As Integer
            Dim PY As Integer
            Dim XA As Integer
            Dim YA As Integer
            Dim WA As Integer
            Dim HA As Integer
            Dim AnchorWidth As Integer = 8
            Dim AnchorLength As Integer = 18
            Dim AnchorHead As Integer = 4

            Dim myPen As Pen = New Pen(Color.DimGray)
            Dim mySolidBrush As SolidBrush = New SolidBrush(Color.Red)
            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY
            Dim XDIR As Integer
            Dim YDIR As Integer
            Dim XMIN As Double
            Dim YMIN As Double
            Dim xtruepos As Double = MySP.X

            ' The unskewed branch above passes MySP.X as Xcoord, so both choices place the symbol
            ' at the same X.
            If THETArad <> Math.PI Or THETArad <> 0 Then
                xtruepos = Xcoord
            End If
            ' A reversed axis measures from the maximum with direction -1. For example, Xmin=0,
            ' Xmax=20, ScaleX=10 and x=5 map to Xo+50 normally and to Xo+(5-20)*-1*10=Xo+150 when
            ' reversed.
            If MyG.ReverseX = False Then
                XDIR = 1
                XMIN = MyG.Xmin
            Else
                XDIR = -1
                XMIN = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                YDIR = 1
                YMIN = MyG.Ymin
            Else
                YDIR = -1
                YMIN = MyG.Ymax
            End If
            myPen.Width = 1
            PX = Xo + (xtruepos - XMIN) * XDIR * SCLX
            PY = Yo + (Ycoord - YMIN) * YDIR * SCLY
            myPen.Color = Color.DarkBlue
            ' Inactive supports are drawn grey; callers in this file check IsActive before
            ' calling.
            If MySP.IsActive(MyStage) = False Then
                myPen.Color = Color.DimGray
                mySolidBrush.Color = Color.DimGray
            End If
            'Draw the Anchor Plates
            XA = PX - AnchorLength / 2 - AnchorWidth / 2 - 1
            ' With the sizes above, the left plate spans PX-14 to PX-5 and the right one spans
            ' PX+5 to PX+14, each 4 px tall around PY. This leaves a 10 px gap for the 8 px
            ' circle.
            YA = PY - AnchorHead / 2
            WA = AnchorLength / 2
            HA = AnchorHead
            g.FillRectangle(mySolidBrush, XA, YA, WA, HA) 'Fill it first skinny solid rectangles then apply an elipse at the end to have a pinned look
            g.DrawRectangle(myPen, XA, YA, WA, HA)
            XA = PX + AnchorWidth / 2 + 1
            YA = PY - AnchorHead / 2
            g.FillRectangle(mySolidBrush, XA, YA, WA, HA)
            g.DrawRectangle(myPen, XA, YA, WA, HA)
            'Draw the center of the pin pad as a solid white circle since the pin is at zero
            PX = PX - AnchorWidth / 2
            ' The ellipse is drawn from its top-left corner, so the point moves back by half the
            ' diameter to centre the circle on the support.
            PY = PY - AnchorWidth / 2
            mySolidBrush.Color = Color.White
            If MySP.IsActive(MyStage) = False Then
                myPen.Color = Color.DimGray
                mySolidBrush.Color = Color.DimGray

            End If
            g.FillEllipse(mySolidBrush, PX, PY, AnchorWidth, AnchorWidth)
            g.DrawEllipse(myPen, PX, PY, AnchorWidth, AnchorWidth)
            ' The pen and brush are created on each call, so they are disposed here.
            mySolidBrush.Dispose()
            myPen.Dispose()


        End Sub

        ''' <summary>
        ''' Draws a spring support as a zigzag running right from the mapped point, then a circle at
        ''' that point. A per-length prestress label follows when the stage is prestressed.
        ''' </summary>
        Public Shared Sub DrawPlan_SpringSupport(ByRef g As Graphics, ByRef MySP As Support, ByRef MyStage As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Ycoord As Double, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef Xcoord As Double, ByRef THETArad As Double)
            Dim PX As Integer
            Dim PY As Integer
            Dim AnchorWidth As Integer = 8
            Dim WarnHeadS As Integer = 4
            Dim myPen As Pen = New Pen(Color.DimGray)
            Dim mySolidBrush As SolidBrush = New SolidBrush(Color.Red)
            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY
            Dim XDIR As Integer
            Dim YDIR As Integer
            Dim XMIN As Double
            Dim YMIN As Double
            Dim xtruepos As Double = MySP.X
            If THETArad <> Math.PI Or THETArad <> 0 Then
                xtruepos = Xcoord
            End If
            If MyG.ReverseX = False Then
                XDIR = 1
                XMIN = MyG.Xmin
            Else
                XDIR = -1
                XMIN = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                YDIR = 1
                YMIN = MyG.Ymin
            Else
                YDIR = -1
                YMIN = MyG.Ymax
            End If
            myPen.Width = 1
            PX = Xo + (xtruepos - XMIN) * XDIR * SCLX
            PY = Yo + (Ycoord - YMIN) * YDIR * SCLY
            myPen.Color = Color.DarkBlue
            ' An inactive spring also gets a dashed outline; the dash style is reset to solid
            ' before the circle is drawn.
            If MySP.IsActive(MyStage) = False Then
                myPen.Color = Color.DimGray
                mySolidBrush.Color = Color.DimGray
                myPen.DashStyle = Drawing2D.DashStyle.Dash
            End If
            'WARNING SIGNAL
            Dim MyPath As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath()
            ' The zigzag runs through PX,PY, then +4,+4, +8,-4, +12,+4, +16,-4 and +20,+4, ending
            ' with a vertical bar at PX+20 up to PY-4.
            Dim Xcurrent As Integer = PX
            Dim Ycurrent As Integer = PY
            Dim Xnext As Integer = Xcurrent + WarnHeadS
            Dim YNext As Integer = PY + WarnHeadS
            MyPath.AddLine(Xcurrent, Ycurrent, Xnext, YNext)
            Xcurrent = Xnext + WarnHeadS
            Ycurrent = PY - WarnHeadS
            MyPath.AddLine(Xnext, YNext, Xcurrent, Ycurrent)
            Xnext = Xcurrent + WarnHeadS
            YNext = PY + WarnHeadS
            MyPath.AddLine(Xcurrent, Ycurrent, Xnext, YNext)
            Xcurrent = Xnext + WarnHeadS
            Ycurrent = PY - WarnHeadS
            MyPath.AddLine(Xnext, YNext, Xcurrent, Ycurrent)
            Xnext = Xcurrent + WarnHeadS
            YNext = PY + WarnHeadS
            MyPath.AddLine(Xcurrent, Ycurrent, Xnext, YNext)
            Ycurrent = PY - WarnHeadS
            MyPath.AddLine(Xnext, YNext, Xnext, Ycurrent)
            g.DrawPath(myPen, MyPath)

            'Draw the Anchor Plates
            PX = PX - AnchorWidth / 2
            ' Shifts by half the diameter so the 8 px circle is centred on the original point.
            PY = PY - AnchorWidth / 2
            mySolidBrush.Color = Color.White
            myPen.DashStyle = Drawing2D.DashStyle.Solid
            If MySP.IsActive(MyStage) = False Then
                myPen.Color = Color.DimGray
                mySolidBrush.Color = Color.DimGray

            End If
            g.FillEllipse(mySolidBrush, PX, PY, AnchorWidth, AnchorWidth)
            g.DrawEllipse(myPen, PX, PY, AnchorWidth, AnchorWidth)

            ' The label divides the stage prestress by the spacing S and rounds it. For example,
            ' 120/3 gives "p 40 kN/m"; when UnitSystem is UNIT_SYSTEM.英制_F the label reads "k/ft"
            ' instead.
            If MySP.IsPrestressed(MyStage) Then
                Dim FONT As New Font("Arial", 12, FontStyle.Bold)
                Dim Mystring As String
                If DS.MyInfo.UnitSystem = UNIT_SYSTEM.英制_F Then
                    Mystring = "p " & Math.Round(MySP.Prestress(MyStage) / MySP.S) & " k/ft"
                Else
                    Mystring = "p " & Math.Round(MySP.Prestress(MyStage) / MySP.S) & " kN/m"
                End If
                ' Xnext and Ycurrent still hold the end of the vertical bar (PX+20, PY-4), so the
                ' text starts 2 px right of it and 10 px higher.
                Dim X As Single = Xnext + 2
                Dim Y As Single = Ycurrent - 10
                mySolidBrush.Color = Color.Black
                g.DrawString(Mystring, FONT, mySolidBrush, X, Y)
                FONT.Dispose()
            End If
            ' The path, brush and pen are created on each call and disposed together.
            MyPath.Dispose()
            mySolidBrush.Dispose()
            myPen.Dispose()

        End Sub
        ''' <summary>
        ''' Draws wale segments for stage MyN. With OptDrawWithinRegion it uses only the indices in
        ''' P3.WaleSegmentsVisible; otherwise it scans every segment, with an elevation filter.
        ''' </summary>
        Public Shared Sub DrawPlan_Wales(ByRef g As Graphics,
                                             ByRef MyN As Integer,
                                             ByRef WS As List(Of WaleSegment),
                                             ByRef WSEC As List(Of WaleSection),
                                             ByRef WP As List(Of WallPerimeter),
                                             ByRef DS() As DesignSection,
                                             ByRef NN As List(Of NODE),
                                             ByRef MyG As GraphSetting,
                                             ByRef MyI As ProjectInformation,
                                             ByRef MyHeight As Integer,
                                             ByRef MyWidth As Integer,
                                             ByRef Xo As Double,
                                             ByRef Yo As Double,
                                             ByRef SCLP As Double,
                                             ByRef SCL As Double,
                                             ByRef NV As List(Of NODE_VAR), ByRef OptShowAll As Boolean, ByRef Zlowest As Double, ByRef OptDrawBlackWhite As Boolean, ByRef OptShowNames As Boolean, ByRef OptShowSections As Boolean, ByRef P3 As Project3D_Deep, ByVal OptDrawWithinRegion As Boolean)
            Dim Last_Found_Wale_Segment_Index As Integer = 0
            ' An empty segment list, or an empty visible list in region mode, draws nothing.
            If WS.Count = 0 Then Exit Sub
            Dim N1 As NODE = New NODE(False)
            Dim N2 As NODE = New NODE(False)
            ' The viewing height is the tolerance for deciding whether a segment's Z counts as on
            ' the Zlowest level.
            Dim ZTolerance As Double = P3.ViewingHeight
            Dim delta As Double
            Dim MyAngle As Double
            Dim J As Integer
            Dim i As Integer
            Dim found As Boolean
            If OptDrawWithinRegion Then
                If P3.WaleSegmentsVisible.Count = 0 Then Exit Sub
                For i = 0 To P3.WaleSegmentsVisible.Count - 1
                    J = P3.WaleSegmentsVisible(i)
                    found = True
                    ' Segments whose UserActive is False are always drawn. Those with it set are
                    ' drawn only if active at the stage.
                    If WS(J).UserActive Then
                        ' The stage is clamped to the last entry of IsActive. For example, bounds
                        ' 0..4 with MyN=7 check entry 4.
                        If WS(J).IsActive(Math.Min(MyN, WS(J).IsActive.GetUpperBound(0))) Then
                            found = True
                        Else
                            found = False
                        End If
                    End If
                    If found = False Then Continue For

                    MyAngle = 90
                    Dim wl As Integer = WS(J).WL_Index
                    Dim sp As Integer = WS(J).SP_Index
                    Dim nn1 As New List(Of NODE)

                    ' GetStartEndNodes must return at least two nodes; items 0 and 1 are cloned
                    ' and passed to DrawPlan as the segment's ends.
                    nn1 = WS(J).GetStartEndNodes(NN, NV, WP, WS, True)
                    N1 = nn1(0).Clone(True)
                    N2 = nn1(1).Clone(True)
                    ' The section angle replaces the 90 set above; delta -1 is passed unchanged to
                    ' DrawPlan.
                    MyAngle = WS(J).Return_WalerSectionAngle(DS, WP, WSEC)
                    delta = -1

                    WS(J).DrawPlan(True, MyN, g, WSEC, N1, N2, MyG, MyI, Xo, Yo, SCLP, SCL, MyAngle, delta, True, OptDrawBlackWhite, OptShowNames, P3.HydraulicWalers, P3, OptShowSections)
                Next
            Else
                Dim starti As Integer = 0
                Dim done As Boolean = False
                ' Any exception in either pass ends the drawing silently, so segments not yet
                ' reached are not drawn.
                Try
                    Last_Found_Wale_Segment_Index = WS.Count - 1
                    Do While True
                        ' The first pass covers even indices and the second odd ones. Later
                        ' drawing paints over earlier, so five segments are drawn in the order
                        ' 0,2,4,1,3.
                        For i = starti To Last_Found_Wale_Segment_Index Step 2
                            found = True

                            If WS(i).UserActive Then
                                If WS(i).IsActive(Math.Min(MyN, WS(i).IsActive.GetUpperBound(0))) Then
                                    found = True
                                Else
                                    found = False
                                End If
                            End If
                            If found = False Then Continue For
                            ' Unless OptShowAll is set, only segments whose Z is within ZTolerance
                            ' of Zlowest are drawn.
                            If OptShowAll OrElse Mod_Math.VAL_IsWithinTolerance(WS(i).Z, Zlowest, ZTolerance) Then
                                MyAngle = 90
                                Dim wl As Integer = WS(i).WL_Index
                                Dim sp As Integer = WS(i).SP_Index
                                Dim nn1 As New List(Of NODE)
                                nn1 = WS(i).GetStartEndNodes(NN, NV, WP, WS, True)
                                N1 = nn1(0).Clone(True)
                                N2 = nn1(1).Clone(True)
                                MyAngle = WS(i).Return_WalerSectionAngle(DS, WP, WSEC)
                                delta = -1
                                WS(i).DrawPlan(True, MyN, g, WSEC, N1, N2, MyG, MyI, Xo, Yo, SCLP, SCL, MyAngle, delta, True, OptDrawBlackWhite, OptShowNames, P3.HydraulicWalers, P3, OptShowSections)
                            End If
                        Next

                        ' The first time through, done becomes True and starti becomes 1 for the
                        ' odd pass; the second time, the loop exits.
                        If done Then Exit Do Else done = True
                        starti = 1
                    Loop
                Catch ex As Exception
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Draws one given wale segment without any stage or elevation checks, using the same angle
        ''' and DrawPlan call as DrawPlan_Wales.
        ''' </summary>
        Public Shared Sub DrawPlan_WaleBasic(ByRef g As Graphics,
                                             ByRef MyN As Integer,
                                             ByRef WS As WaleSegment,
                                             ByRef WSEC As List(Of WaleSection),
                                             ByRef WP As List(Of WallPerimeter),
                                             ByRef DS() As DesignSection,
                                             ByRef NN As List(Of NODE),
                                             ByRef MyG As GraphSetting,
                                             ByRef MyI As ProjectInformation,
                                             ByRef MyHeight As Integer,
                                             ByRef MyWidth As Integer,
                                             ByRef Xo As Double,
                                             ByRef Yo As Double,
                                             ByRef SCLP As Double,
                                             ByRef SCL As Double,
                                             ByRef NV As List(Of NODE_VAR), ByRef OptDrawBlackWhite As Boolean, ByRef OptShowNames As Boolean, ByRef OptShowSections As Boolean, ByRef P3 As Project3D_Deep)
            Dim N1 As NODE = New NODE(False)
            Dim N2 As NODE = New NODE(False)
            Dim delta As Double
            Dim MyAngle As Double

            MyAngle = 90
            Dim wl As Integer = WS.WL_Index
            Dim nn1 As New List(Of NODE)
            ' Unlike DrawPlan_Wales, this passes False and P3.WaleSegments, and hands the returned
            ' nodes to DrawPlan without cloning them.
            nn1 = WS.GetStartEndNodes(NN, NV, WP, P3.WaleSegments, False)

            N1 = nn1(0)
            N2 = nn1(1)
            MyAngle = WS.Return_WalerSectionAngle(DS, WP, WSEC)
            delta = -1


            WS.DrawPlan(True, MyN, g, WSEC, N1, N2, MyG, MyI, Xo, Yo, SCLP, SCL, MyAngle, delta, True, OptDrawBlackWhite, OptShowNames, P3.HydraulicWalers, P3, OptShowSections)

        End Sub

        ''' <summary>
        ''' Draws the preview lines in P3.tempLines. Each line is labelled at both ends with a wale
        ''' segment name and its offset rounded to three decimals.
        ''' </summary>
        Public Shared Sub DrawPlan_WalerGenWiz(ByRef g As Graphics, ByRef P3 As Project3D_Deep, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer)
            Dim PX1 As Integer, PY1 As Integer, PX2 As Integer, PY2 As Integer
            Dim myPen As Pen = New Pen(Color.Blue)

            For Each current In P3.tempLines
                PX1 = Xo + (current.N1.X - MyG.Xmin) * MyG.ScaleX
                PX2 = Xo + (current.N2.X - MyG.Xmin) * MyG.ScaleX
                ' Y is flipped from Ymax so larger model Y sits higher on screen, and
                ' ReverseX/ReverseY are ignored. For example, Ymax=50, ScaleY=4 and y=45 give
                ' Yo+20.
                PY1 = Yo + (MyG.Ymax - current.N1.Y) * MyG.ScaleY
                PY2 = Yo + (MyG.Ymax - current.N2.Y) * MyG.ScaleY
                g.DrawLine(myPen, PX1, PY1, PX2, PY2)
                ' Waler1 and Waler2 are indices into P3.WaleSegments; each label sits 10 px below
                ' its end of the line.
                g.DrawString(P3.WaleSegments(current.Waler1).Name & ": " & Math.Round(current.Offset1, 3), MyFontLarge, Brushes.Red, PX1, PY1 + 10)
                g.DrawString(P3.WaleSegments(current.Waler2).Name & ": " & Math.Round(current.Offset2, 3), MyFontLarge, Brushes.Red, PX2, PY2 + 10)
            Next
            ' Only the pen is disposed, because Brushes.Red is a shared system brush.
            myPen.Dispose()

        End Sub
    End Class

End Module
