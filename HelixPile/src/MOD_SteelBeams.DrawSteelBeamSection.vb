' Draws steel beam cross-sections (I/H shapes and doubled H, pipe, channel, angle and cold-formed
' C) onto a Graphics surface, builds matching outline paths, and converts beam load and beam check
' values between unit systems. Each polygonal shape is built in local section units centred on
' (0,0), with depth D along x and flange width bf along y. The shape is rotated by THETA degrees
' when THETA is non-zero, then scaled by SCL and shifted to (Xo, Yo), with y flipped for screen
' space. Draw_SteelBeamSection fills and strokes each outline and copies it into grpPLAN, while
' GeneratePath_SteelBeamSection only appends outlines to a caller's path. The two ModifyUnits
' routines scale fields in place by the factors in a UnitConversion and can round them.
Imports System.Drawing.Drawing2D
Imports HelixPile.ModMain

Partial Module MOD_SteelBeams

    ''************************************************************************************************
    ' ''' <summary> Draw SteelBeam Section, Channels 1 goes up(down for construction purposes); channel 2 goes down(up) </summary>
    ' ''' <remarks> Addapted from Draw_CylindricalPileSection [for L shapes]</remarks>
    Sub Draw_SteelBeamSection(ByRef S As SteelBeam, ByRef THETA As Double, ByRef g As Graphics, ByRef SCL As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef FILLcol As Color, ByRef IntFillColor As Color, ByRef UseDoubleChannelB1 As Boolean, ByRef ChannelOffset1 As Double, ByRef UseDashB As Boolean, ByRef MyPenC As Color, Optional ByVal grpPLAN As GraphicsPath = Nothing)

        ' Local copies let the SteelBeam_Type_DoubleH case force double mode and a zero offset
        ' without writing back into the caller's ByRef arguments.
        Dim UseDoubleH As Boolean = UseDoubleChannelB1
        Dim ChannelOffset As Double = ChannelOffset1

        ' The pen and both brushes are built from the colour arguments on every call and released
        ' in the Finally block, including when the single-channel path returns early.
        Dim MyP As New Pen(MyPenC)
        Dim SolidBrush_Fill As New SolidBrush(FILLcol)
        Dim Solid_InternalFillBrush As New SolidBrush(IntFillColor)

        ' Dashing affects only outlines stroked with MyP; the angle and cold-formed branches
        ' stroke with the stock black pen, so they stay solid and ignore MyPenC.
        If UseDashB = True Then
            MyP.DashStyle = Drawing2D.DashStyle.Dash
            MyP.DashOffset = 3
        End If

        ' When the caller passes no path, a local one is created so the AddPath calls below always
        ' have a target; only this local path is disposed in Finally, and a caller's path is never
        ' disposed here.
        Dim OwnsPLAN As Boolean = grpPLAN Is Nothing
        If OwnsPLAN Then
            grpPLAN = New GraphicsPath
        End If


        ' The Try/Finally releases the GDI+ objects above even if drawing throws or a branch
        ' returns.
        Try
        ' Values 0 and SteelBeam_Type_DoubleH draw H shapes, 1 a pipe, 2 an angle, 3 a channel and
        ' 6 a cold-formed C; 4, 5, 7, 8, 9 and any value not listed draw nothing.
        Select Case S.Type
            Case 0, SteelBeam_Type_DoubleH

                ' A DoubleH section is always drawn as two H shapes whose flange tips touch,
                ' whatever UseDoubleChannelB1 and ChannelOffset1 hold.
                If S.Type = SteelBeam_Type_DoubleH Then
                    UseDoubleH = True
                    ChannelOffset = 0
                End If
                If UseDoubleH = False Then


                    ' Thirteen vertices (0..12) trace the H outline; vertex 12 repeats vertex 0,
                    ' so the loop itself closes the figure.
                    Dim xC(12) As Double
                    Dim yC(12) As Double
                    Dim xC2(12) As Integer
                    Dim yC2(12) As Integer

                    Dim PATH As New Drawing2D.GraphicsPath

                    'left flange and right flange
                    'left flange
                    Dim DX As Double = 0.5 * (S.D - S.tf)
                    ' DX is the inner face of each flange and Dy its outer face, both measured
                    ' from the centre along x. Example D=10, tf=1 gives DX=4.5 and Dy=5, so each
                    ' flange spans x 4.5..5 on both sides.
                    Dim Dy As Double = 0.5 * S.D
                    'draw a line from one point to the another

                    xC(0) = -DX
                    xC(1) = -DX
                    xC(2) = -Dy
                    xC(3) = -Dy

                    xC(4) = -DX
                    xC(5) = -DX

                    xC(6) = DX
                    xC(7) = DX
                    xC(8) = Dy
                    xC(9) = Dy

                    xC(10) = DX 'right flange
                    xC(11) = DX
                    xC(12) = xC(0)

                    'web 
                    DX = S.tw / 2
                    ' DX is reused as half the web thickness and Dy as half the flange width along
                    ' y. With tw=0.5 and bf=6 the vertices run (-4.5,-0.25), (-4.5,-3), (-5,-3),
                    ' (-5,3), (-4.5,3), (-4.5,0.25), (4.5,0.25), (4.5,3), (5,3), (5,-3), (4.5,-3),
                    ' (4.5,-0.25), then back to the start.
                    Dy = S.bf / 2
                    yC(0) = -DX
                    yC(1) = -Dy
                    yC(2) = -Dy
                    yC(3) = +Dy
                    yC(4) = +Dy
                    yC(5) = DX

                    yC(6) = DX
                    yC(7) = Dy
                    yC(8) = Dy
                    yC(9) = -Dy
                    yC(10) = -Dy
                    yC(11) = -DX
                    yC(12) = yC(0)

                    'calculate all points
                    If THETA <> 0 Then
                        ' The angle goes in as radians with centre (0,0) while the points are
                        ' still in section units, before scaling and translation; a THETA of
                        ' exactly 0 skips the call.
                        Dim Theta_RAD As Double = THETA * Math.PI / 180 'Convert to Radians
                        Dim Xcen As Double = 0
                        Dim Ycen As Double = 0
                        Rotate_CoordinatesMult(xC, yC, Xcen, Ycen, Theta_RAD)
                    End If

                    Dim I As Integer = 0 'First point
                    DX = Math.Sqrt(xC(I) ^ 2 + yC(I) ^ 2)
                    ' Screen x is xC*SCL + Xo and screen y is -yC*SCL + Yo; the minus sign flips y
                    ' because screen y grows downward. Assigning to Integer rounds to whole
                    ' pixels. Example: local (-4.5,-0.25) with SCL=10 and Xo=Yo=100 maps to (55,
                    ' 102.5), stored as (55, 102).
                    xC2(I) = xC(I) * SCL + Xo
                    yC2(I) = -yC(I) * SCL + Yo
                    For I = 1 To 12
                        xC2(I) = xC(I) * SCL + Xo
                        yC2(I) = -yC(I) * SCL + Yo

                        ' Each segment joins the previous vertex to the current one, so the points
                        ' must be mapped in order; the AddLine after the loop has zero length
                        ' because vertex 12 equals vertex 0.
                        PATH.AddLine(xC2(I - 1), yC2(I - 1), xC2(I), yC2(I))

                    Next
                    PATH.AddLine(xC2(12), yC2(12), xC2(0), yC2(0))

                    ''''''''''''''''' Save path in solid
                    If grpPLAN IsNot Nothing Then
                        ' With connect set to False, the outline stays a separate figure in
                        ' grpPLAN instead of being joined to whatever was added before it.
                        grpPLAN.AddPath(PATH, False)
                    End If
                    ' The fill comes before the stroke so the outline stays visible on top of it.
                    g.FillPath(SolidBrush_Fill, PATH) 'fill the path with these settings

                    'draw path
                    g.DrawPath(MyP, PATH)
                    ' PATH can be disposed here because AddPath has already appended its figure
                    ' data to grpPLAN.
                    PATH.Dispose()

                Else
                    'double Channel

                    Dim ChannelOFF As Double = (ChannelOffset / 2) + S.bf / 2

                    ' ChannelOFF, set just above, is half the requested gap plus half the flange
                    ' width. Example: bf=6 and ChannelOffset=2 give ChannelOFF=4, so after the
                    ' move the two copies span y 1..7 and -7..-1 with a gap of 2. For the DoubleH
                    ' type the offset is 0, so the copies span 0..6 and -6..0 and touch.
                    Dim xC(12) As Double
                    Dim yC(12) As Double
                    Dim xC2(12) As Integer
                    Dim yC2(12) As Integer

                    ' The vertices match the single H; only the y shift applied after them
                    ' differs.
                    Dim PATH As New Drawing2D.GraphicsPath

                    'left flange and right flange
                    'left flange
                    Dim DX As Double = 0.5 * (S.D - S.tf)
                    Dim Dy As Double = 0.5 * S.D
                    'draw a line from one point to the another

                    xC(0) = -DX
                    xC(1) = -DX
                    xC(2) = -Dy
                    xC(3) = -Dy

                    xC(4) = -DX
                    xC(5) = -DX

                    xC(6) = DX
                    xC(7) = DX
                    xC(8) = Dy
                    xC(9) = Dy

                    xC(10) = DX 'right flange
                    xC(11) = DX
                    xC(12) = xC(0)

                    'web 
                    DX = S.tw / 2
                    Dy = S.bf / 2
                    yC(0) = -DX
                    yC(1) = -Dy
                    yC(2) = -Dy
                    yC(3) = +Dy
                    yC(4) = +Dy
                    yC(5) = DX

                    yC(6) = DX
                    yC(7) = Dy
                    yC(8) = Dy
                    yC(9) = -Dy
                    yC(10) = -Dy
                    yC(11) = -DX
                    yC(12) = yC(0)

                    'move
                    Array_AddVal(yC, ChannelOFF)

                    'calculate all points
                    If THETA <> 0 Then
                        Dim Theta_RAD As Double = THETA * Math.PI / 180 'Convert to Radians
                        Dim Xcen As Double = 0
                        Dim Ycen As Double = 0
                        Rotate_CoordinatesMult(xC, yC, Xcen, Ycen, Theta_RAD)
                    End If

                    Dim I As Integer = 0 'First point
                    DX = Math.Sqrt(xC(I) ^ 2 + yC(I) ^ 2)
                    xC2(I) = xC(I) * SCL + Xo
                    yC2(I) = -yC(I) * SCL + Yo
                    For I = 1 To 12
                        xC2(I) = xC(I) * SCL + Xo
                        yC2(I) = -yC(I) * SCL + Yo

                        PATH.AddLine(xC2(I - 1), yC2(I - 1), xC2(I), yC2(I))

                    Next
                    PATH.AddLine(xC2(12), yC2(12), xC2(0), yC2(0))

                    ''''''''''''''''' Save path in solid
                    g.FillPath(SolidBrush_Fill, PATH) 'fill the path with these settings

                    'draw path
                    g.DrawPath(MyP, PATH)
                    ' In this branch the outline is filled and stroked before it is copied to
                    ' grpPLAN. The CloseFigure call that follows only affects PATH, which is
                    ' disposed right after.
                    If grpPLAN IsNot Nothing Then
                        grpPLAN.AddPath(PATH, False)
                    End If
                    PATH.CloseFigure()
                    PATH.Dispose()


                    '========================SECOND SHAPE=============================

                    PATH = New Drawing2D.GraphicsPath


                    'left flange and right flange
                    'left flange
                    DX = 0.5 * (S.D - S.tf)
                    ' The second H rebuilds every vertex from scratch because the first set was
                    ' shifted, and possibly rotated, in place.
                    Dy = 0.5 * S.D
                    'draw a line from one point to the another

                    xC(0) = -DX
                    xC(1) = -DX
                    xC(2) = -Dy
                    xC(3) = -Dy

                    xC(4) = -DX
                    xC(5) = -DX

                    xC(6) = DX
                    xC(7) = DX
                    xC(8) = Dy
                    xC(9) = Dy

                    xC(10) = DX 'right flange
                    xC(11) = DX
                    xC(12) = xC(0)

                    'web 
                    DX = S.tw / 2
                    Dy = S.bf / 2
                    yC(0) = -DX
                    yC(1) = -Dy
                    yC(2) = -Dy
                    yC(3) = +Dy
                    yC(4) = +Dy
                    yC(5) = DX

                    yC(6) = DX
                    yC(7) = Dy
                    yC(8) = Dy
                    yC(9) = -Dy
                    yC(10) = -Dy
                    yC(11) = -DX
                    yC(12) = yC(0)

                    'move
                    Array_AddVal(yC, -ChannelOFF)

                    'calculate all points
                    If THETA <> 0 Then
                        Dim Theta_RAD As Double = THETA * Math.PI / 180 'Convert to Radians
                        Dim Xcen As Double = 0
                        Dim Ycen As Double = 0
                        Rotate_CoordinatesMult(xC, yC, Xcen, Ycen, Theta_RAD)
                    End If

                    I = 0 'First point
                    DX = Math.Sqrt(xC(I) ^ 2 + yC(I) ^ 2)
                    xC2(I) = xC(I) * SCL + Xo
                    yC2(I) = -yC(I) * SCL + Yo
                    For I = 1 To 12
                        xC2(I) = xC(I) * SCL + Xo
                        yC2(I) = -yC(I) * SCL + Yo

                        PATH.AddLine(xC2(I - 1), yC2(I - 1), xC2(I), yC2(I))

                    Next
                    PATH.AddLine(xC2(12), yC2(12), xC2(0), yC2(0))

                    ''''''''''''''''' Save path in solid
                    g.FillPath(SolidBrush_Fill, PATH) 'fill the path with these settings

                    'draw path
                    g.DrawPath(MyP, PATH)

                    ' In this branch each of the two outlines is added to grpPLAN.
                    If grpPLAN IsNot Nothing Then
                        grpPLAN.AddPath(PATH, False)
                    End If
                    PATH.Dispose()

                    '============================================================
                End If


            Case 1 'Pipe


                ' The pipe is drawn as concentric circles centred on (Xo, Yo); THETA is not used.
                Dim xC(0) As Double
                Dim yC(0) As Double


                Dim efftw As Double 'added 10/18/12
                Dim effH As Double

                Dim xC2(2) As Single
                Dim yC2(2) As Single

                Dim PATH As New Drawing2D.GraphicsPath
                ' The outer radius is effH = D/2 and the inner disk radius is efftw = (D - tP)/2.
                ' Example: D=10, tP=1, SCL=10 and Xo=Yo=100 put the outer circle's box at (50,50)
                ' with size 100 and the inner disk's box at (55,55) with size 90.
                efftw = 0.5 * (S.D - S.tP)   'this dimension is the outside diameter
                effH = 0.5 * S.D
                xC(0) = Xo - efftw * SCL
                yC(0) = Yo - efftw * SCL

                xC2(0) = xC(0)
                yC2(0) = yC(0)

                ' xC2(1) holds the inner diameter in pixels and yC2(1) the outer one; these arrays
                ' are Single, so no pixel rounding happens in this case.
                xC2(1) = efftw * 2 * SCL
                yC2(1) = effH * 2 * SCL

                xC2(2) = Xo - effH * SCL
                yC2(2) = Yo - effH * SCL

                ' The outer circle uses the outer diameter for both width and height, with its
                ' top-left corner at xC2(2), yC2(2).
                PATH.AddEllipse(xC2(2), yC2(2), yC2(1), yC2(1))

                ' The region starts as the full outer disk, so the Exclude below leaves only the
                ' ring.
                Dim RGN As New Region(PATH)

                Dim PATH2 As New Drawing2D.GraphicsPath
                PATH2.AddEllipse(xC2(0), yC2(0), xC2(1), xC2(1)) 'fill circle
                ' Removing the inner disk leaves a ring. The disk is then filled with
                ' IntFillColor and the ring with FILLcol.
                RGN.Exclude(PATH2) 'make internal gap
                'fill
                g.FillPath(Solid_InternalFillBrush, PATH2)
                g.FillRegion(SolidBrush_Fill, RGN)

                ' The inner circle's box is recomputed to the same values before stroking.
                efftw = 0.5 * (S.D - S.tP)   'this dimension is the outside diameter

                xC(0) = Xo - efftw * SCL
                yC(0) = Yo - efftw * SCL

                xC2(0) = xC(0)
                yC2(0) = yC(0)

                xC2(1) = efftw * 2 * SCL
                yC2(1) = effH * 2 * SCL


                'draw
                Dim pLwscl As Integer = Math.Max(SCL * S.tP, 2)
                ' Only the inner circle is stroked with MyP, while grpPLAN receives the outer
                ' circle, so the plan outline covers the full diameter.
                g.DrawEllipse(MyP, xC2(0), yC2(0), xC2(1), xC2(1)) 'one circunference
                If grpPLAN IsNot Nothing Then
                    grpPLAN.AddPath(PATH, False)
                End If
                RGN.Dispose()
                PATH2.Dispose()
                PATH.Dispose()


            Case 3 'channel

                ' Nine vertices (0..8) trace one channel; vertex 8 repeats vertex 0.
                Dim xC(8) As Double
                Dim yC(8) As Double
                Dim xC2(8) As Integer
                Dim yC2(8) As Integer
                Dim PATH As New Drawing2D.GraphicsPath

                'left flange and right flange
                'left flange
                Dim DX As Double = 0.5 * (S.D - S.tf)
                Dim Dy As Double = 0.5 * S.D
                'draw a line from one point to the another

                xC(0) = -DX
                xC(1) = -DX
                xC(2) = -Dy
                xC(3) = -Dy

                xC(4) = Dy
                xC(5) = Dy

                xC(6) = DX
                xC(7) = DX
                'duplicate first point
                xC(8) = xC(0)

                'web 
                DX = S.tw / 2
                Dy = S.bf / 2
                ' OffAllSet lifts the channel by half the gap only in double mode; a single
                ' channel starts at y=0.
                Dim OffAllSet As Double = ChannelOffset / 2
                If Not UseDoubleH Then OffAllSet = 0

                ' Example with D=10, tf=1, tw=0.5, bf=6 and OffAllSet=0: the vertices run
                ' (-4.5,0), (-4.5,3), (-5,3), (-5,0.25), (5,0.25), (5,3), (4.5,3), (4.5,0), then
                ' back, so the channel lies entirely at y>=0 and reaches bf/2 above the offset
                ' line.
                yC(0) = OffAllSet
                yC(1) = OffAllSet + Dy
                yC(2) = yC(1)

                yC(3) = DX + OffAllSet
                yC(4) = yC(3)

                yC(5) = yC(1)
                yC(6) = yC(1)
                yC(7) = OffAllSet
                yC(8) = OffAllSet

                'calculate all points
                If THETA <> 0 Then
                    Dim Theta_RAD As Double = THETA * Math.PI / 180 'Convert to Radians
                    Dim Xcen As Double = 0
                    Dim Ycen As Double = 0
                    Rotate_CoordinatesMult(xC, yC, Xcen, Ycen, Theta_RAD)
                End If

                Dim I As Integer = 0 'First point
                DX = Math.Sqrt(xC(I) ^ 2 + yC(I) ^ 2)
                xC2(I) = xC(I) * SCL + Xo
                yC2(I) = -yC(I) * SCL + Yo
                For I = 1 To 8
                    xC2(I) = xC(I) * SCL + Xo
                    yC2(I) = -yC(I) * SCL + Yo

                    PATH.AddLine(xC2(I - 1), yC2(I - 1), xC2(I), yC2(I))

                Next
                PATH.AddLine(xC2(8), yC2(8), xC2(0), yC2(0))

                ''''''''''''''''' Save path in solid
                g.FillPath(SolidBrush_Fill, PATH) 'fill the path with these settings
                'draw path
                g.DrawPath(MyP, PATH)
                If grpPLAN IsNot Nothing Then
                    grpPLAN.AddPath(PATH, False)
                End If

                '================================EXTRA PART
                If Not UseDoubleH Then
                    PATH.Dispose()
                    Return
                End If

                'left flange and right flange
                'left flange
                DX = 0.5 * (S.D - S.tf)
                ' The second channel mirrors the first across y=0 by negating every y value.
                ' Example: with ChannelOffset=2 and bf=6 the first channel spans y 1..4 and this
                ' one spans -1..-4.
                Dy = 0.5 * S.D
                'draw a line from one point to the another

                xC(0) = -DX
                xC(1) = -DX
                xC(2) = -Dy
                xC(3) = -Dy

                xC(4) = Dy
                xC(5) = Dy

                xC(6) = DX
                xC(7) = DX
                'duplicate first point
                xC(8) = xC(0)

                'web 
                DX = S.tw / 2
                Dy = S.bf / 2
                OffAllSet = ChannelOffset / 2
                If Not UseDoubleH Then OffAllSet = 0

                yC(0) = -OffAllSet
                yC(1) = -OffAllSet - Dy
                yC(2) = yC(1)

                yC(3) = -DX - OffAllSet
                yC(4) = yC(3)

                yC(5) = yC(1)
                yC(6) = yC(1)
                yC(7) = -OffAllSet
                yC(8) = -OffAllSet

                'calculate all points
                If THETA <> 0 Then
                    Dim Theta_RAD As Double = THETA * Math.PI / 180 'Convert to Radians
                    Dim Xcen As Double = 0
                    Dim Ycen As Double = 0
                    Rotate_CoordinatesMult(xC, yC, Xcen, Ycen, Theta_RAD)
                End If

                ' Reset clears the first channel's figure so PATH can be reused; that outline has
                ' already been drawn and copied to grpPLAN.
                PATH.Reset()

                I = 0 'First point
                DX = Math.Sqrt(xC(I) ^ 2 + yC(I) ^ 2)
                xC2(I) = xC(I) * SCL + Xo
                yC2(I) = -yC(I) * SCL + Yo
                For I = 1 To 8
                    xC2(I) = xC(I) * SCL + Xo
                    yC2(I) = -yC(I) * SCL + Yo

                    PATH.AddLine(xC2(I - 1), yC2(I - 1), xC2(I), yC2(I))

                Next
                PATH.AddLine(xC2(8), yC2(8), xC2(0), yC2(0))

                ''''''''''''''''' Save path in solid
                g.FillPath(SolidBrush_Fill, PATH) 'fill the path with these settings
                'draw path
                g.DrawPath(MyP, PATH)
                If grpPLAN IsNot Nothing Then
                    grpPLAN.AddPath(PATH, False)
                End If
                PATH.Dispose()

            Case 2 'Angle 


                ' The angle is drawn as a hollow rectangle: an inner rectangle is cut out of an
                ' outer one and the remaining frame is filled.
                Dim xC(3) As Double
                Dim yC(3) As Double


                Dim effH As Double

                Dim xC2(3) As Integer
                Dim yC2(3) As Integer

                Dim PATH As New Drawing2D.GraphicsPath

                effH = 0.5 * S.D
                ' Example D=10, bf=6, tf=1, tw=0.5: the outer rectangle spans x ±5 and y ±3. The
                ' inner one spans x ±4 and y ±2.5, leaving walls tf thick at the x ends and tw
                ' thick at the y ends.
                Dim effB As Double = 0.5 * S.bf


                'lower left corner
                xC(0) = -effH
                xC(1) = -effH
                xC(2) = effH
                xC(3) = effH

                yC(0) = effB
                yC(1) = -effB
                yC(2) = -effB
                yC(3) = effB

                If THETA <> 0 Then
                    Dim Theta_RAD As Double = THETA * Math.PI / 180 'Convert to Radians
                    Dim Xcen As Double = 0
                    Dim Ycen As Double = 0
                    Rotate_CoordinatesMult(xC, yC, Xcen, Ycen, Theta_RAD)
                End If


                Dim I As Integer = 0 'First point
                effH = Math.Sqrt(xC(I) ^ 2 + yC(I) ^ 2)
                xC2(I) = xC(I) * SCL + Xo
                yC2(I) = -yC(I) * SCL + Yo
                ' GetUpperBound(0) is 3, so the loop adds three sides and the AddLine after it
                ' closes the fourth.
                For I = 1 To xC2.GetUpperBound(0)
                    xC2(I) = xC(I) * SCL + Xo
                    yC2(I) = -yC(I) * SCL + Yo

                    PATH.AddLine(xC2(I - 1), yC2(I - 1), xC2(I), yC2(I))

                Next
                PATH.AddLine(xC2(xC2.GetUpperBound(0)), yC2(xC2.GetUpperBound(0)), xC2(0), yC2(0))

                ' The region takes the outer outline before PATH2 is built, so the Exclude later
                ' removes only the inner rectangle from it.
                Dim Rgn As New Region(PATH)

                Dim PATH2 As New Drawing2D.GraphicsPath
                effH = 0.5 * S.D - S.tf
                ' The inner half-sizes subtract the full tf and tw from the outer half-sizes.
                effB = 0.5 * S.bf - S.tw


                'lower left corner
                xC(0) = -effH
                xC(1) = -effH
                xC(2) = effH
                xC(3) = effH

                yC(0) = effB
                yC(1) = -effB
                yC(2) = -effB
                yC(3) = effB

                If THETA <> 0 Then
                    Dim Theta_RAD As Double = THETA * Math.PI / 180 'Convert to Radians
                    Dim Xcen As Double = 0
                    Dim Ycen As Double = 0
                    Rotate_CoordinatesMult(xC, yC, Xcen, Ycen, Theta_RAD)
                End If

                I = 0 'First point
                effH = Math.Sqrt(xC(I) ^ 2 + yC(I) ^ 2)
                xC2(I) = xC(I) * SCL + Xo
                yC2(I) = -yC(I) * SCL + Yo
                For I = 1 To xC2.GetUpperBound(0)
                    xC2(I) = xC(I) * SCL + Xo
                    yC2(I) = -yC(I) * SCL + Yo

                    PATH2.AddLine(xC2(I - 1), yC2(I - 1), xC2(I), yC2(I))

                Next

                ' The Exclude subtracts the inner rectangle's area, so FillRegion paints only the
                ' frame and leaves the inside unpainted.
                Rgn.Exclude(PATH2)

                'fill
                g.FillRegion(SolidBrush_Fill, Rgn)


                'can only use CLOSED POLYGON for GRAPHIC PATH
                g.DrawPath(System.Drawing.Pens.Black, PATH)
                g.DrawPath(System.Drawing.Pens.Black, PATH2)
                ' Only the outer rectangle goes to grpPLAN. The stock black pen is shared by the
                ' system and is not disposed here.
                If grpPLAN IsNot Nothing Then
                    grpPLAN.AddPath(PATH, False)
                End If
                Rgn.Dispose()
                PATH2.Dispose()
                PATH.Dispose()

                ''''''''''''''''' Save path in solid

            Case 4, 5, 7, 8, 9

            ' The cold-formed C is a solid D by bf rectangle centred on (0,0); for example D=6 and
            ' bf=2 give corners at (±3, ±1). It is filled, then outlined in black.
            Case 6
                ''Cold formed C-chanel
                Dim xC(3) As Double
                Dim yC(3) As Double
                Dim xC2(3) As Integer
                Dim yC2(3) As Integer
                Dim PATH As New Drawing2D.GraphicsPath

                'left flange and right flange
                'left flange
                Dim DX As Double = 0.5 * S.D
                Dim Dy As Double = 0.5 * S.bf
                'draw a line from one point to the another

                xC(0) = -DX
                xC(1) = -DX
                xC(2) = +DX
                xC(3) = +DX

                yC(0) = +Dy
                yC(1) = -Dy
                yC(2) = -Dy
                yC(3) = +Dy

                'calculate all points
                If THETA <> 0 Then
                    Dim Theta_RAD As Double = THETA * Math.PI / 180 'Convert to Radians
                    Dim Xcen As Double = 0
                    Dim Ycen As Double = 0
                    Rotate_CoordinatesMult(xC, yC, Xcen, Ycen, Theta_RAD)
                End If

                Dim I As Integer = 0 'First point
                DX = Math.Sqrt(xC(I) ^ 2 + yC(I) ^ 2)
                xC2(I) = xC(I) * SCL + Xo
                yC2(I) = -yC(I) * SCL + Yo
                ' uLimit is 3, so the loop adds three sides and the AddLine after it closes the
                ' fourth from vertex 3 back to 0.
                Dim uLimit As Integer = xC2.GetUpperBound(0)
                For I = 1 To uLimit
                    xC2(I) = xC(I) * SCL + Xo
                    yC2(I) = -yC(I) * SCL + Yo

                    PATH.AddLine(xC2(I - 1), yC2(I - 1), xC2(I), yC2(I))

                Next


                PATH.AddLine(xC2(uLimit), yC2(uLimit), xC2(0), yC2(0))

                ''''''''''''''''' Save path in solid
                g.FillPath(SolidBrush_Fill, PATH) 'fill the path with these settings

                'draw path
                g.DrawPath(Pens.Black, PATH)
                If grpPLAN IsNot Nothing Then
                    grpPLAN.AddPath(PATH, False)
                End If
                PATH.Dispose()

        End Select
        Finally
            ' The Finally block disposes only what this routine created; grpPLAN is disposed only
            ' when it was created locally.
            MyP.Dispose()
            SolidBrush_Fill.Dispose()
            Solid_InternalFillBrush.Dispose()
            If OwnsPLAN Then grpPLAN.Dispose()
        End Try

    End Sub

    ''*****************************************************************************************************************************
    Sub GeneratePath_SteelBeamSection(ByRef GRP As GraphicsPath, ByRef S As SteelBeam, ByRef THETA As Double, ByRef SCL As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef UseDoubleChannelB As Boolean, ByRef ChannelOffset As Double)


        ' Only type values 0, 1, 2 and 3 add anything to GRP; any other value leaves it unchanged.
        ' Nothing is drawn here, and no pen or brush is involved.
        If S.Type = 0 Then
            Dim xC(12) As Double
            Dim yC(12) As Double
            Dim xC2(12) As Integer
            Dim yC2(12) As Integer

            'left flange and right flange
            'left flange
            Dim DX As Double = 0.5 * (S.D - S.tf)
            Dim Dy As Double = 0.5 * S.D
            'draw a line from one point to the another

            'Outer Flange
            If Math.Round(DX * SCL, 0) + 2 > Math.Round(Dy * SCL, 0) Then
                DX = (Dy * SCL - 2) / SCL
            End If

            xC(0) = -DX
            xC(1) = -DX
            xC(2) = -Dy
            xC(3) = -Dy

            xC(4) = -DX
            xC(5) = -DX

            xC(6) = DX
            xC(7) = DX
            xC(8) = Dy
            xC(9) = Dy

            xC(10) = DX 'right flange
            xC(11) = DX
            xC(12) = xC(0)

            'web 
            DX = S.tw / 2
            ' A web under about one pixel thick is widened by 2/SCL on each side. Example tw=0.5,
            ' SCL=1: DX=0.25 rounds to 0, so DX becomes 2.25.
            If Math.Round(DX * SCL, 0) < 1 Then
                DX = ((DX * SCL) + 2) / SCL
            End If
            Dy = S.bf / 2
            yC(0) = -DX
            yC(1) = -Dy
            yC(2) = -Dy
            yC(3) = +Dy
            yC(4) = +Dy
            yC(5) = DX

            yC(6) = DX
            yC(7) = Dy
            yC(8) = Dy
            yC(9) = -Dy
            yC(10) = -Dy
            yC(11) = -DX
            yC(12) = yC(0)

            'calculate all points
            If THETA <> 0 Then
                Dim Theta_RAD As Double = THETA * Math.PI / 180 'Convert to Radians
                Dim Xcen As Double = 0
                Dim Ycen As Double = 0
                Rotate_CoordinatesMult(xC, yC, Xcen, Ycen, Theta_RAD)
            End If

            Dim I As Integer = 0 'First point
            DX = Math.Sqrt(xC(I) ^ 2 + yC(I) ^ 2)
            xC2(I) = xC(I) * SCL + Xo
            yC2(I) = -yC(I) * SCL + Yo
            For I = 1 To 12
                xC2(I) = xC(I) * SCL + Xo
                yC2(I) = -yC(I) * SCL + Yo

                ' AddLine is used with no StartFigure, so these segments continue GRP's current
                ' open figure rather than starting a separate one.
                GRP.AddLine(xC2(I - 1), yC2(I - 1), xC2(I), yC2(I))

            Next
            GRP.AddLine(xC2(12), yC2(12), xC2(0), yC2(0))

            Exit Sub
        ElseIf S.Type = 1 Then  '1 circle

            Dim xC(0) As Double
            Dim yC(0) As Double


            Dim efftw As Double 'added 10/18/12
            Dim effH As Double

            Dim xC2(2) As Single
            Dim yC2(2) As Single

            efftw = 0.5 * (S.D - S.tw)   'overgrout is passed to this routine
            effH = 0.5 * S.D
            xC(0) = Xo - efftw * SCL
            yC(0) = Yo - efftw * SCL

            xC2(0) = xC(0)
            yC2(0) = yC(0)

            xC2(1) = efftw * 2 * SCL
            yC2(1) = effH * 2 * SCL

            xC2(2) = Xo - effH * SCL
            yC2(2) = Yo - effH * SCL

            ' Only the outer circle, with diameter D*SCL, is added, with its box's top-left at (Xo
            ' - D/2*SCL, Yo - D/2*SCL). Example: D=10, SCL=10 and Xo=Yo=100 give a box at (50,50)
            ' of size 100.
            GRP.AddEllipse(xC2(2), yC2(2), yC2(1), yC2(1)) 'one circunference

            Exit Sub

        ElseIf S.Type = 3 Then  '3 channel

            Dim xC(8) As Double
            Dim yC(8) As Double
            Dim xC2(8) As Integer
            Dim yC2(8) As Integer

            'left flange and right flange
            'left flange
            Dim DX As Double = 0.5 * (S.D - S.tf)
            Dim Dy As Double = 0.5 * S.D
            'draw a line from one point to the another

            xC(0) = -DX
            xC(1) = -DX
            xC(2) = -Dy
            xC(3) = -Dy

            xC(4) = +Dy
            xC(5) = +Dy

            xC(6) = DX
            xC(7) = DX
            'duplicate first point
            xC(8) = xC(0)

            'web 
            DX = S.tw / 2
            Dy = S.bf / 2

            ' The offset and the mirrored second channel use the same vertices as the channel case
            ' of Draw_SteelBeamSection.
            Dim Offset As Double = ChannelOffset / 2
            If Not UseDoubleChannelB Then Offset = 0
            yC(0) = +Offset
            yC(1) = Offset + Dy
            yC(2) = yC(1)

            yC(3) = DX + Offset
            yC(4) = yC(3)

            yC(5) = yC(1)
            yC(6) = yC(1)
            yC(7) = Offset
            yC(8) = Offset


            'calculate all points
            If THETA <> 0 Then
                Dim Theta_RAD As Double = THETA * Math.PI / 180 'Convert to Radians
                Dim Xcen As Double = 0
                Dim Ycen As Double = 0
                Rotate_CoordinatesMult(xC, yC, Xcen, Ycen, Theta_RAD)
            End If

            Dim I As Integer = 0 'First point
            DX = Math.Sqrt(xC(I) ^ 2 + yC(I) ^ 2)
            xC2(I) = xC(I) * SCL + Xo
            yC2(I) = -yC(I) * SCL + Yo
            For I = 1 To 8
                xC2(I) = xC(I) * SCL + Xo
                yC2(I) = -yC(I) * SCL + Yo

                GRP.AddLine(xC2(I - 1), yC2(I - 1), xC2(I), yC2(I))
            Next
            GRP.AddLine(xC2(8), yC2(8), xC2(0), yC2(0))

            ' A single channel stops after one outline; otherwise the mirrored half below y=0 is
            ' appended to the same figure with no break.
            If Not UseDoubleChannelB Then Exit Sub
            'left flange and right flange
            'left flange
            DX = 0.5 * (S.D - S.tf)
            Dy = 0.5 * S.D
            'draw a line from one point to the another

            xC(0) = -DX
            xC(1) = -DX
            xC(2) = -Dy
            xC(3) = -Dy

            xC(4) = +Dy
            xC(5) = +Dy

            xC(6) = DX
            xC(7) = DX
            'duplicate first point
            xC(8) = xC(0)

            'web 
            DX = S.tw / 2
            Dy = S.bf / 2

            Offset = ChannelOffset / 2
            If Not UseDoubleChannelB Then Offset = 0
            yC(0) = -Offset
            yC(1) = -Offset - Dy
            yC(2) = yC(1)

            yC(3) = -DX - Offset
            yC(4) = yC(3)

            yC(5) = yC(1)
            yC(6) = yC(1)
            yC(7) = -Offset
            yC(8) = -Offset


            'calculate all points
            If THETA <> 0 Then
                Dim Theta_RAD As Double = THETA * Math.PI / 180 'Convert to Radians
                Dim Xcen As Double = 0
                Dim Ycen As Double = 0
                Rotate_CoordinatesMult(xC, yC, Xcen, Ycen, Theta_RAD)
            End If

            I = 0 'First point
            DX = Math.Sqrt(xC(I) ^ 2 + yC(I) ^ 2)
            xC2(I) = xC(I) * SCL + Xo
            yC2(I) = -yC(I) * SCL + Yo
            For I = 1 To 8
                xC2(I) = xC(I) * SCL + Xo
                yC2(I) = -yC(I) * SCL + Yo

                GRP.AddLine(xC2(I - 1), yC2(I - 1), xC2(I), yC2(I))
            Next
            GRP.AddLine(xC2(8), yC2(8), xC2(0), yC2(0))

        ElseIf S.Type = 2 Then  '2 Angle
            ' Only the outer D by bf rectangle is added, unlike the drawing, which also cuts out
            ' an inner rectangle; there are five vertices and the last repeats the first.
            Dim xC(4) As Double
            Dim yC(4) As Double
            Dim xC2(4) As Integer
            Dim yC2(4) As Integer

            Dim D As Double = 0.5 * S.D
            xC(0) = -D
            xC(1) = -D
            xC(2) = +D
            xC(3) = +D
            xC(4) = xC(0)

            D = S.bf / 2
            yC(0) = -D
            yC(1) = +D
            yC(2) = +D
            yC(3) = -D
            yC(4) = yC(0)

            Dim I As Integer

            'calculate all points
            If THETA <> 0 Then
                Dim Theta_RAD As Double = THETA * Math.PI / 180 'Convert to Radians
                Dim Xcen As Double = 0
                Dim Ycen As Double = 0
                Rotate_CoordinatesMult(xC, yC, Xcen, Ycen, Theta_RAD)
            End If

            I = 0 'First point
            xC2(I) = xC(I) * SCL + Xo
            yC2(I) = -yC(I) * SCL + Yo
            For I = 1 To 4
                xC2(I) = xC(I) * SCL + Xo
                yC2(I) = -yC(I) * SCL + Yo

                GRP.AddLine(xC2(I - 1), yC2(I - 1), xC2(I), yC2(I))
            Next
            GRP.AddLine(xC2(4), yC2(4), xC2(0), yC2(0))

        End If

    End Sub

    ''*****************************************************************************************************************************
    Sub ModifyUnits_BeamLoad(ByRef MyL As BeamLoad, ByRef U As UnitConversion, ByRef DoRound As Boolean)

        ''metric to english
        MyL.Mx *= U.M
        ' Moment fields, including the dead-load parts and T, scale by U.M, and P, Vx and Vy scale
        ' by U.F. The change happens in place through ByRef, so calling twice applies the factor
        ' twice; with U.M=2, an Mx of 3 becomes 6.
        MyL.MxDL *= U.M

        MyL.Myy *= U.M
        MyL.MyDL *= U.M

        MyL.P *= U.F
        MyL.T *= U.M
        MyL.Vx *= U.F
        MyL.Vy *= U.F

        ' Rounding runs after scaling, with U.rM digits for the moment-scaled fields and U.rF for
        ' forces. Math.Round defaults to round-half-to-even, so 2.5 at 0 digits gives 2, and digit
        ' counts outside 0..15 throw.
        If DoRound Then
            MyL.Mx = Math.Round(MyL.Mx, U.rM)
            MyL.MxDL = Math.Round(MyL.MxDL, U.rM)

            MyL.Myy = Math.Round(MyL.Myy, U.rM)
            MyL.MyDL = Math.Round(MyL.MyDL, U.rM)

            MyL.P = Math.Round(MyL.P, U.rF)
            MyL.T = Math.Round(MyL.T, U.rM)
            MyL.Vx = Math.Round(MyL.Vx, U.rF)
            MyL.Vy = Math.Round(MyL.Vy, U.rF)

        End If

    End Sub
    ''*****************************************************************************************************************************
    Sub ModifyUnits_BeamCheck(ByRef MyC As Beam_Check, ByRef U As UnitConversion, ByRef DOROund As Boolean)

        ''metric to english
        MyC.Fa *= U.fc
        ' Stresses Fa, Fbx and Fby scale by U.fc, lengths Lb, Lx and Ly by U.L, moments MaX and
        ' MaY by U.M, and Pa by U.F, each in place.
        MyC.Fbx *= U.fc
        MyC.Fby *= U.fc

        MyC.Lb *= U.L
        MyC.Lx *= U.L
        MyC.Ly *= U.L

        MyC.MaX *= U.M
        MyC.MaY *= U.M
        MyC.Pa *= U.F

        ' Each field rounds with the digit count matching the factor that scaled it (rfc, rL, rM
        ' or rF), with the same half-to-even behaviour as ModifyUnits_BeamLoad.
        If DOROund Then
            MyC.Fa = Math.Round(MyC.Fa, U.rfc)
            MyC.Fbx = Math.Round(MyC.Fbx, U.rfc)
            MyC.Fby = Math.Round(MyC.Fby, U.rfc)

            MyC.Lb = Math.Round(MyC.Lb, U.rL)
            MyC.Lx = Math.Round(MyC.Lx, U.rL)
            MyC.Ly = Math.Round(MyC.Ly, U.rL)

            MyC.MaX = Math.Round(MyC.MaX, U.rM)
            MyC.MaY = Math.Round(MyC.MaY, U.rM)
            MyC.Pa = Math.Round(MyC.Pa, U.rF)
        End If
    End Sub

End Module
