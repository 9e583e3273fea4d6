' Draws slope-stability search inputs and results onto a Graphics surface, and writes and reads
' the custom slope surfaces of each stage as text. Each drawing routine maps model coordinates to
' pixels in the same way: screen x = Xo + (x - Xmin)*ScaleX and screen y = Yo + (Ymax - y)*ScaleY,
' so model elevation grows upward while pixel rows grow downward. DrawSlopeCriticalAssumptions
' finds a pixel anchor from the center search box and passes it to
' DrawSlopeCriticalAssumptionsBase, which builds and prints the result text. Per-stage data is
' read from DS.Staging(0).S(stage). CustomSlopeSurfacesToString and StringToCustumSlopeSurfaces
' share one line-based layout, and the reader moves a caller-owned character offset through it.
Option Explicit On
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports System.Math
Imports Microsoft.Office.Interop
Imports System.Data.SqlTypes


Partial Module MOD_SlopeStabl


    ''' <summary>
    ''' Draws a dimension line between the two block corners, a small mark at each interior division
    ''' point, and optionally the corner coordinates. For example, BL_Ndiv = 4 gives three marks at
    ''' 1/4, 1/2 and 3/4 of the way from PT1 to PT2.
    ''' </summary>
    Public Sub DrawSlopeBlockRegion(ByRef g As Graphics, ByRef SL As SlopeSearch, ByRef MyN As Integer, ByRef MyG As GraphSetting, _
                                         ByVal MyI As ProjectInformation, ByVal Xo As Integer, ByVal Yo As Integer, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef MyFont As Font, ByRef OptionShowCoord As Boolean)
        ' Draw the bloc rectangular region of analysis

        Dim X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, i As Integer
        Dim Myx1 As Integer, Myy1 As Integer, Myx2 As Integer, Myy2 As Integer
        Dim MyPen As New Pen(Color.DarkGreen, 1)


        X1 = SL.BL_PT1.X
        Y1 = SL.BL_PT1.Y
        X2 = SL.BL_PT2.X
        Y2 = SL.BL_PT2.Y

        ' Model to pixel mapping with the vertical axis flipped. For example, Ymax = 10, Y = 4,
        ' ScaleY = 5 and Yo = 20 give 20 + 6*5 = 50 pixels.
        X1 = Xo + (X1 - MyG.Xmin) * MyG.ScaleX
        X2 = Xo + (X2 - MyG.Xmin) * MyG.ScaleX
        Y1 = Yo + (MyG.Ymax - Y1) * MyG.ScaleY
        Y2 = Yo + (MyG.Ymax - Y2) * MyG.ScaleY

        ' DrawDimension receives pixel coordinates here, not model ones, and a blank label.
        DrawDimension(g, X1, Y1, X2, Y2, 10, 0, " ", Color.DarkGreen, MyFontSmall)

        ' draw circles for the slide surfaces
        Dim dx As Double, dy As Double
        dx = X2 - X1
        dy = Y2 - Y1
        ' With one division or fewer there are no interior points, so no marks are drawn.
        If SL.BL_Ndiv > 1 Then
            For i = 1 To 1 * (SL.BL_Ndiv - 1)
                ' The division point is i/Ndiv of the way along the segment, and one pixel is
                ' subtracted so the 2x2 ellipse sits roughly centred on that point.
                Myx1 = CInt(X1 + i * dx / SL.BL_Ndiv - 1)
                Myy1 = CInt(Y1 + i * dy / SL.BL_Ndiv - 1)
                g.DrawEllipse(MyPen, Myx1, Myy1, 2, 2)
            Next
        End If
        ' The pen is only used for the division marks, so it is released before the text is drawn.
        MyPen.Dispose()

        ' write coordinates
        If OptionShowCoord = True Then
            Dim MyStr As String, LenXstr As Integer
            MyStr = "(" & Math.Round(SL.BL_PT1.X, 3) & ", " & Math.Round(SL.BL_PT1.Y, 3) & ")"
            ' The measured width plus a 10 pixel gap puts the first label to the left of PT1. For
            ' example, a 60 pixel wide string starts at X1 - 70.
            LenXstr = g.MeasureString(MyStr, MyFont, 100).ToSize.Width
            LenXstr = LenXstr + 10
            g.DrawString(MyStr, MyFont, Brushes.Black, CSng(X1 - 1 * LenXstr), CSng(Y1 + 5))

            MyStr = "(" & Math.Round(SL.BL_PT2.X, 3) & ", " & Math.Round(SL.BL_PT2.Y, 3) & ")"
            ' The second label goes 5 pixels right of and below PT2, so the two labels sit outside
            ' the block on opposite sides.
            g.DrawString(MyStr, MyFont, Brushes.Black, CSng(X2 + 5), CSng(Y2 + 5))
        End If

    End Sub
    ''' <summary>
    ''' Finds the search settings for stage MyN and falls back to DS.SlopeSR(0) when no
    ''' stage-specific assumption exists (index below zero). It draws only when the stage analyzes
    ''' slope stability, the settings ask for a user surface, and the stage holds at least one
    ''' custom surface.
    ''' </summary>
    Public Sub DrawCustomSlopeSurfaces(ByRef g As Graphics, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef MyG As GraphSetting, _
                                         ByVal MyI As ProjectInformation, ByVal Xo As Integer, ByVal Yo As Integer)
        ' draws a custom slide surface into the input

        Dim myIndex As Integer = SlopeStabilityStageAssumptions.GetObjectIndexFromStageNumber(DS.SlopeStageAssumptions, MyN)
        Dim SLR As SlopeSearch
        If myIndex < 0 Then
            SLR = DS.SlopeSR(0)
        Else
            SLR = DS.SlopeStageAssumptions(myIndex).SlopeSR
        End If

        If Not DS.Staging(0).S(MyN).AnalyzeSlopeStability Then Exit Sub
        If Not SLR.UseUserSurface Then Exit Sub


        If DS.Staging(0).S(MyN).CustomSlopeSurface.Count = 0 Then Exit Sub

        ' With Resume Next, a surface that fails to draw does not abort the paint, and the loop
        ' carries on with the next one.
        On Error Resume Next
        Dim n As Integer = DS.Staging(0).S(MyN).CustomSlopeSurface.Count - 1

        Dim MyPen As New Pen(Color.Red, 1)
        MyPen.DashStyle = DashStyle.Dash
        Dim k As Integer
        For k = 0 To n

            ' Each surface draws itself using the same origin and GraphSetting mapping as the rest
            ' of the picture.
            DS.Staging(0).S(MyN).CustomSlopeSurface(k).Draw(g, Xo, Yo, MyG, MyPen)
        Next
    End Sub

    Public Sub DrawAutoSlopeStartSearchSurface(ByRef g As Graphics, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef MyG As GraphSetting, _
                                         ByVal MyI As ProjectInformation, ByVal Xo As Integer, ByVal Yo As Integer)
        ' draws the start surface of the automatic slope search
        If Not DS.Staging(0).S(MyN).AnalyzeSlopeStability Then Exit Sub
        ' The AUTO_Use flag is read from DS.SlopeSR(0) whatever the stage is, while the start
        ' surface itself is taken per stage.
        If Not DS.SlopeSR(0).AUTO_Use Then Exit Sub
        If DS.Staging(0).S(MyN).SlopeAutoSearchStart Is Nothing Then Exit Sub

        On Error Resume Next


        ' The orange-red dash-dot style sets the automatic start surface apart from the red dashed
        ' custom surfaces.
        Dim MyPen As New Pen(Color.OrangeRed, 1)
        MyPen.DashStyle = DashStyle.DashDot

        DS.Staging(0).S(MyN).SlopeAutoSearchStart.Draw(g, Xo, Yo, MyG, MyPen)

    End Sub

    ''' <summary>
    ''' Finds the pixel anchor for the critical-surface text. It builds the four corners of the
    ''' center search box, rotates them, maps them to pixels and passes the anchor to
    ''' DrawSlopeCriticalAssumptionsBase.
    ''' </summary>
    Public Sub DrawSlopeCriticalAssumptions(ByRef g As Graphics, ByRef SLP As SlopePoint, ByRef SL As SlopeSearch, ByRef SF As SlidingSurface, _
                   ByRef DS As DesignSection, ByRef Windex As Integer, ByRef MyG As GraphSetting, ByRef MyFont As Font, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyN As Integer)

        ' Any error, including one raised inside the called Base routine, jumps to L0, so the text
        ' is skipped rather than the paint failing.
        On Error GoTo L0

        Dim i As Integer, k As Integer, X(3) As Double, Y(3) As Double, MyX(3) As Integer, MyY(3) As Integer
        Dim MyPen As New Pen(Color.DarkBlue, 1)
        Dim MyRep As String, j As Integer, X1 As Double, X2 As Double, Y1 As Double, Y2 As Double, dx As Double, dy As Double
        Dim xc As Double, yc As Double, Angle As Double
        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY
        Dim Difx As Single, DifY As Single, LenX As Integer, LenY As Integer
        Dim MyBool As Boolean = True
        ' These two helpers read CenterSearchMethod and decide whether the box is given by
        ' absolute coordinates and whether a single-radius search is used. That choice selects
        ' both the corner construction and the anchor rule below.
        Dim UseExactCoord As Boolean = SlopeReturnUseExactCoord(SL.CenterSearchMethod, MyBool)
        Dim UseSingleRadius As Boolean = SlopeReturnUseSingleCenterRad(SL.CenterSearchMethod, False)

        If Not UseExactCoord Then
            ' In relative mode the box edges are offsets from the wall X position and the wall
            ' top.
            X1 = DS.Staging(Windex).MyWall.X + SL.xL
            X2 = DS.Staging(Windex).MyWall.X + SL.xR
            Y1 = DS.Staging(Windex).MyWall.Top + SL.yT
            Y2 = DS.Staging(Windex).MyWall.Top + SL.yB

            ' construct angle
            Angle = Mod_Math.FindAnglefromX(X2, Y2, X1, Y1)
            ' The corner-to-corner direction is shifted by 3*Pi/2 and the search rotation (in
            ' degrees) is added. The corner distance is then projected on that angle to give the
            ' box extents dx and dy.
            Angle = Angle - (3 * Pi / 2) + SL.Rotation * Pi / 180.0#

            ' defines rotated block
            Dim distance As Double = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
            dx = distance * Math.Sin(Angle)
            dy = -distance * Math.Cos(Angle)
        Else
            ' In exact mode, (Xc, Yc) is one corner and DXX and DZZ are the extents, used without
            ' rotation here.
            X1 = SL.Xc
            X2 = X1 + SL.DXX
            Y1 = SL.Yc
            Y2 = Y1 + SL.DZZ

            ' calculate distances
            dy = Y2 - Y1
            dx = X2 - X1
        End If


        ' find rotated box of pts
        X(0) = X1
        ' The corners are built axis-aligned in order: origin, +dx, +dx+dy, +dy. They are rotated
        ' only afterwards.
        Y(0) = Y1
        X(1) = X1 + dx
        Y(1) = Y(0)
        X(2) = X(1)
        Y(2) = Y1 + dy
        X(3) = X(0)
        Y(3) = Y1 + dy

        Angle = -SL.Rotation * Pi / 180.0#

        ' All four corners are rotated about the first one by the negative rotation angle.
        Rotate_CoordinatesMult(X, Y, X(0), Y(0), Angle)

        ' transform pts to screen carteasian coordinates
        j = 0

        ' For a box search the anchor is 25 pixels right of the rightmost corner, on the topmost
        ' pixel row. For example, corner pixels x 100, 140, 150, 110 and y 200, 180, 190, 210 give
        ' LenX = 175 and LenY = 180.
        If Not SL.UseUserSurface AndAlso Not UseSingleRadius Then
            MyX(j) = CInt(Xo + (X(j) - MyG.Xmin) * ScaleX)
            MyY(j) = CInt(Yo + (MyG.Ymax - Y(j)) * ScaleY)
            LenX = MyX(j)
            LenY = MyY(j)
            For j = 1 To 3
                MyX(j) = CInt(Xo + (X(j) - MyG.Xmin) * ScaleX)
                MyY(j) = CInt(Yo + (MyG.Ymax - Y(j)) * ScaleY)
                LenX = Math.Max(LenX, MyX(j))
                LenY = Math.Min(MyY(j), LenY)
            Next

            ' shift LenX to the right of the box
            LenX = LenX + 25
        Else
            ' For user or single-radius surfaces the anchor is the first corner, moved 10 pixels
            ' down.
            LenX = CInt(Xo + (X(j) - MyG.Xmin) * ScaleX)
            LenY = CInt(Yo + (MyG.Ymax - Y(j)) * ScaleY + 10)
        End If


        Call DrawSlopeCriticalAssumptionsBase(g, SLP, SL, SF, MyG, MyFont, LenX, LenY, DS, MyN)

L0: ' got to here if there is an error in drawing the lines = no need to draw them

    End Sub
    ''' <summary>
    ''' Builds the result text: method and suggested minimum FS, surface type, found wedge angles,
    ''' tension crack, input wedge angles, and the exit points. It then prints everything as one
    ''' string at (MyX, MyY).
    ''' </summary>
    Public Sub DrawSlopeCriticalAssumptionsBase(ByRef g As Graphics, ByRef SLP As SlopePoint, ByRef SS As SlopeSearch, ByRef SF As SlidingSurface, ByVal MyG As GraphSetting, _
                                                ByRef MyFont As Font, ByRef MyX As Integer, ByRef MyY As Integer, ByRef DS As DesignSection, ByRef MyN As Integer)
        ' same as above but for custom zone of the screen

        Dim MyRep As String
        Dim MyStr As String

        ' Type codes 0, 1 and 3 select the method name.
        Select Case SS.Type

            Case 0 ' Bishop simplified
                MyRep = "Bishop"
            Case 1 ' Morgenstern-Price

                MyRep = "Morgenstern-Price"
            Case 3 ' Spencer

                MyRep = "Spencer"
        End Select
        ' The suggested minimum FS is appended only when it is positive.
        If DS.Staging(0).S(MyN).FSslopeMinSuggested > 0 Then
            MyRep = MyRep & ", FSsuggested.min = " & Math.Round(DS.Staging(0).S(MyN).FSslopeMinSuggested, 3)
        End If
        MyStr = MyStr & MyRep & vbCrLf
        MyRep = ""


        ' A user surface takes precedence over block analysis, and block analysis over the
        ' circular description.
        If SS.UseUserSurface Then
            MyRep = "User specified surface"
        ElseIf SS.UseBlockAnalysis Then
            MyRep = "Block analysis"
        Else
            MyRep = "Circular surface x=" & Math.Round(SLP.X, 3) & DS.ProjectInfo.UnitL & ", y= " & Math.Round(SLP.Y, 3) & DS.ProjectInfo.UnitL & ", R= " & Math.Round(SF.R, 3) & DS.ProjectInfo.UnitL
        End If

        MyRep = MyRep & vbCrLf
        Dim MyRep2 As String = ""

        If Not SS.UseUserSurface Then

            ' The found active angle is shown only when the active wedge is included and swept,
            ' and the passive angle whenever the passive wedge is included. With both present the
            ' result reads, for example, "Active wedge: 35 deg, passive wedge: 55 deg".
            If SS.IncludeAct AndAlso SS.Sweep_ActUse Then MyRep2 = "Active wedge: " & Math.Round(SF.Act_Angle, 3) & " deg"
            If SS.IncludePas Then
                If MyRep2 <> "" Then MyRep2 = MyRep2 & ", "
                MyRep2 = MyRep2 & "passive wedge: " & Math.Round(SF.Pas_Angle, 3) & " deg"

            End If
            If MyRep2 <> "" Then
                MyStr = MyStr & MyRep2 & vbCrLf

            End If
            ' tension crack
            MyRep2 = ""
            ' The tension crack line shows either automatic depth or the user depth in length
            ' units, optionally marked as filled with water.
            If SS.UseTensionCrack Then
                If SS.Crack_Auto = True Then
                    MyRep2 = "Auto depth"
                Else
                    MyRep2 = "User depth= " & Math.Round(SS.Crack_Depth, 3) & DS.ProjectInfo.UnitL

                End If
                If SS.Crack_FillWithWater Then MyRep2 = MyRep2 & ", filled with water"

                MyStr = MyStr & "Tension crack: " & MyRep2 & vbCrLf
            End If
        End If

        ' The input wedge angles, with their sweep range in parentheses, are appended to the
        ' surface line in MyRep, not to MyStr.
        If Not SS.UseUserSurface Then
            If SS.IncludeAct Then
                MyRep2 = ""
                If SS.Sweep_ActUse = True Then MyRep2 = " (+-" & SS.Sweep_Act & ")"
                MyRep = MyRep & " Active wedge " & SS.A_act & " deg" & MyRep2 & vbCrLf
            End If
            If SS.IncludePas Then
                MyRep2 = ""
                If SS.Sweep_PasUse = True Then MyRep2 = " (+-" & SS.Sweep_Pas & ")"
                MyRep = MyRep & " Passive wedge " & SS.A_pas & " deg" & MyRep2 & vbCrLf
            End If
        End If


        ' MyRep is added only now, so in the printed text the found-angle and crack lines come
        ' before the surface description.
        MyStr = MyStr & MyRep

        ' add exit points
        MyRep = "(Left exit pt: " & Math.Round(SF.Slices(0).Xs1, 3) & DS.ProjectInfo.UnitL & ", " & Math.Round(SF.Slices(0).ZT1, 3) & DS.ProjectInfo.UnitL & ")" & vbCrLf
        MyStr = MyStr & MyRep
        Dim CC As Integer = SF.Slices.GetUpperBound(0)
        MyRep = "(Right exit pt: " & Math.Round(SF.Slices(CC).Xs2, 3) & DS.ProjectInfo.UnitL & ", " & Math.Round(SF.Slices(CC).ZT2, 3) & DS.ProjectInfo.UnitL & ")" & vbCrLf
        MyStr = MyStr & MyRep


        g.DrawString(MyStr, MyFont, Brushes.Black, CSng(MyX), CSng(MyY))

    End Sub


    ''' <summary>
    ''' Draws the left and then the right allowed entry/exit ranges of the automatic search as two
    ''' labelled dimensions.
    ''' </summary>
    Public Sub DrawSlopeAutoSearchXlimits(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, _
                                          ByRef MyN As Integer, ByRef S As SlopeSearch, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        ' draws retweem xlmax adn xlmin the map of the allowed slope search


        DrawSlopeAutoLeftSearchXlimits(g, Xo, Yo, MyG, MyN, S, DS, P3)
        DrawSlopeAutoRightSearchXlimits(g, Xo, Yo, MyG, MyN, S, DS, P3)

    End Sub
    Public Sub DrawSlopeAutoLeftSearchXlimits(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, _
                                          ByRef MyN As Integer, ByRef S As SlopeSearch, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        ' draws retweem xlmax adn xlmin the map of the allowed slope search
        Dim Y1 As Double
        Dim Y2 As Double

        ' Ground elevation is sampled at both ends of the left range for stage MyN.
        Y1 = Y_SurfaceGeneral(MyN, S.AUTO_XLmin, DS, P3)
        Y2 = Y_SurfaceGeneral(MyN, S.AUTO_XLmax, DS, P3)


        ' The dimension is drawn level at the higher end elevation, so it is not below either end
        ' point. For example, elevations 12 at XLmin and 9 at XLmax put the line at 12.
        Y1 = Math.Max(Y1, Y2)
        Y2 = Y1

        Dim LenX1, LenY1, LenX2, LenY2 As Integer
        LenX1 = CInt(Xo + (S.AUTO_XLmin - MyG.Xmin) * MyG.ScaleX)
        LenX2 = CInt(Xo + (S.AUTO_XLmax - MyG.Xmin) * MyG.ScaleX)
        LenY1 = CInt(Yo + (MyG.Ymax - Y1) * MyG.ScaleY)
        LenY2 = LenY1

        DrawDimension(g, LenX1, LenY1, LenX2, LenY2, 10, 0, "Left search", Color.DarkGreen, MyFontSmall)

    End Sub
    ''' <summary>
    ''' Mirrors the left-range routine using AUTO_XRmin and AUTO_XRmax, with the label "Right
    ''' search".
    ''' </summary>
    Public Sub DrawSlopeAutoRightSearchXlimits(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, _
                                          ByRef MyN As Integer, ByRef S As SlopeSearch, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

        ' draws retweem xlmax adn xlmin the map of the allowed slope search
        Dim Y1 As Double
        Dim Y2 As Double

        Y1 = Y_SurfaceGeneral(MyN, S.AUTO_XRmin, DS, P3)
        Y2 = Y_SurfaceGeneral(MyN, S.AUTO_XRmax, DS, P3)


        Y1 = Math.Max(Y1, Y2)
        Y2 = Y1

        Dim LenX1, LenY1, LenX2, LenY2 As Integer
        LenX1 = CInt(Xo + (S.AUTO_XRmin - MyG.Xmin) * MyG.ScaleX)
        LenX2 = CInt(Xo + (S.AUTO_XRmax - MyG.Xmin) * MyG.ScaleX)
        LenY1 = CInt(Yo + (MyG.Ymax - Y1) * MyG.ScaleY)
        LenY2 = LenY1

        DrawDimension(g, LenX1, LenY1, LenX2, LenY2, 10, 0, "Right search", Color.DarkGreen, MyFontSmall)

    End Sub
    ''' <summary>
    ''' Builds and prints the input assumptions, without results: method, surface definition (block
    ''' corners, or circle center with its radius option), soil code, tension crack, wedges and
    ''' sliding direction.
    ''' </summary>
    Public Sub DrawSlopeGeneralAssumptionsBase(ByRef g As Graphics, ByRef SLP As SlopePoint, ByRef SS As SlopeSearch, ByVal MyG As GraphSetting, _
                                               ByRef MyFont As Font, ByRef MyX As Integer, ByRef MyY As Integer, ByRef DS As DesignSection, ByRef MyN As Integer)

        Dim MyRep As String = ""
        Dim MyStr2 As String = ""
        Dim MyStr As String
        Select Case SS.Type

            Case 0 ' Bishop simplified
                MyRep = "Bishop"
            Case 1 ' Morgenstern-Price
                MyRep = "Morgenstern-Price"
            Case 3 ' Spencer
                MyRep = "Spencer"
        End Select
        MyStr = MyStr & MyRep & vbCrLf
        MyRep = ""


        If SS.UseUserSurface Then
            MyRep = "User specified surface"
        ElseIf SS.UseBlockAnalysis Then
            MyRep = "Block analysis"
            ' For block analysis both corners are listed with length units, on the same line as
            ' "Block analysis".
            MyStr2 = ": PT1 (" & Math.Round(SS.BL_PT1.X, 3) & DS.ProjectInfo.UnitL & ", " & Math.Round(SS.BL_PT1.Y, 3) & DS.ProjectInfo.UnitL & "), PT2 (" & Math.Round(SS.BL_PT2.X, 3) & DS.ProjectInfo.UnitL & ", " & Math.Round(SS.BL_PT2.Y, 3) & DS.ProjectInfo.UnitL & ")"
            MyRep = MyRep & MyStr2
        Else
            MyRep = "Circular surface x=" & Math.Round(SLP.X, 3) & DS.ProjectInfo.UnitL & ", y= " & Math.Round(SLP.Y, 3) & DS.ProjectInfo.UnitL
            ' A single radius is shown on the center line. Otherwise the radii-points and
            ' exact-radius ranges can both appear, each on its own line.
            If SS.UseSingleRadius Then
                MyRep = MyRep & ", Rsingle= " & Math.Round(SS.rSingle, 3) & DS.ProjectInfo.UnitL
            Else
                If SS.UseRadiiPoints Then
                    MyStr2 = "R: Rpt1 (" & Math.Round(SS.RPstart.X, 3) & DS.ProjectInfo.UnitL & ", " & Math.Round(SS.RPstart.Y, 3) & DS.ProjectInfo.UnitL & "), Rpt2 (" & Math.Round(SS.RPfinish.X, 3) & DS.ProjectInfo.UnitL & ", " & Math.Round(SS.RPfinish.Y, 3) & DS.ProjectInfo.UnitL & ")"
                    MyRep = MyRep & vbCrLf & MyStr2
                    MyStr2 = ""
                End If
                If SS.UseExactRadius Then
                    MyStr2 = "R: R1= " & Math.Round(SS.R_Start, 3) & DS.ProjectInfo.UnitL & ", R2= " & Math.Round(SS.R_Fin, 3) & DS.ProjectInfo.UnitL
                    MyRep = MyRep & vbCrLf & MyStr2
                    MyStr2 = ""
                End If
            End If

        End If

        MyRep = MyRep & vbCrLf

        ' soil design code
        If SS.UseCustomSoilCode Then
            'we need to use here the "custom" code for slope stability
            MyStr2 = "Design approach: " & SoilCodes(SS.SoilCode_Index).Name & ", Case: " & SoilCodes(SS.SoilCode_Index).S(SS.SoilCode_Case).Name
            If DS.SoilNails.Count <> 0 Then
                If SS.SoilNails_UseQskinTests Then
                    MyStr2 = MyStr2 & ", FS qS.nails tests= " & SoilCodes(SS.SoilCode_Index).S(SS.SoilCode_Case).F_QskinNailsTests
                Else
                    MyStr2 = MyStr2 & ", FS qS.nails charts= " & SoilCodes(SS.SoilCode_Index).S(SS.SoilCode_Case).F_QskinNails

                End If
            End If
            MyRep = MyRep & MyStr2 & vbCrLf

        Else
            ' we need to use here the project code for slope stability
            If DS.Staging(0).S(0).UseMultipleCodes Then

                If SS.SoilNails_UseQskinTests Then
                    MyStr2 = "Soil nails FS qS.nails tests"
                Else
                    MyStr2 = "Soil nails qS.nails charts"

                End If
                MyRep = MyRep & MyStr2 & vbCrLf
            Else
                'project specified a specific code
                If DS.Staging(0).S(MyN).SoilCode_Use Then

                    If SS.SoilNails_UseQskinTests Then
                        MyStr2 = "Soil nails FS qS.nails tests= " & SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).F_QskinNailsTests
                    Else
                        MyStr2 = "Soill nails FS qS.nails charts= " & SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).F_QskinNails
                    End If
                    MyRep = MyRep & MyStr2 & vbCrLf

                End If
            End If
        End If

        ' tension crack
        MyStr2 = ""
        If Not SS.UseUserSurface Then
            MyStr2 = ""
            If SS.UseTensionCrack Then
                If SS.Crack_Auto = True Then
                    MyStr2 = "Auto depth"
                Else
                    MyStr2 = "User depth= " & Math.Round(SS.Crack_Depth, 3) & DS.ProjectInfo.UnitL

                End If
                If SS.Crack_FillWithWater Then MyStr2 = MyStr2 & ", filled with water"

                ' The crack line goes straight into MyStr, so it is printed before the surface
                ' block in MyRep.
                MyStr = MyStr & "Tension crack: " & MyStr2 & vbCrLf
            End If
        End If

        If Not SS.UseUserSurface Then
            If SS.IncludeAct Then
                MyStr2 = ""
                If SS.Sweep_ActUse = True Then MyStr2 = " (+-" & SS.Sweep_Act & ")"
                MyRep = MyRep & " Active wedge " & SS.A_act & " deg" & MyStr2 & vbCrLf
            End If
            If SS.IncludePas Then
                MyStr2 = ""
                If SS.Sweep_PasUse = True Then MyStr2 = " (+-" & SS.Sweep_Pas & ")"
                MyRep = MyRep & " Passive wedge " & SS.A_pas & " deg" & MyStr2 & vbCrLf
            End If
        End If

        ' Mode -1 means sliding to the right, 1 to the left and 2 from the highest elevation. Any
        ' other value adds no line.
        Select Case SS.DrivingSideMode
            Case -1
                MyRep = MyRep & "Sliding towards right." & vbCrLf ' surface moving to the right


            Case 1
                MyRep = MyRep & "Sliding towards let." & vbCrLf ' surface moving to the left
            Case 2
                MyRep = MyRep & "Sliding from highest EL." & vbCrLf ' always start from highest EL
        End Select

        MyStr = MyStr & MyRep

        g.DrawString(MyStr, MyFont, Brushes.Black, CSng(MyX), CSng(MyY))

    End Sub

    Public Sub GenerateSlidingSurfaceTable(ByRef SF As SlidingSurface, ByRef SS As SlopeSearch, ByRef SLP As SlopePoint, ByRef S(,) As String)

    End Sub
    ''' <summary>
    ''' Clears the calculated flag and the intermediate surface of every stage. The inclusive bound
    ''' treats GetNumberOfStages as the last stage index.
    ''' </summary>
    Public Sub EraseIntermediateSlopeSurfaces(ByRef DS As DesignSection)

        Dim i As Integer
        For i = 0 To DS.GetNumberOfStages
            DS.Staging(0).S(i).SlopeStabIsCalculated = False
            DS.Staging(0).S(i).SlopeSurfaceIntermediate = Nothing
        Next

    End Sub

    ''' <summary>
    ''' Picks the soil code case for the analysis, starting from a default built by
    ''' Set_SoilCodeCase. Multiple codes use the user code's first case, then a custom code on the
    ''' search is used, then the stage's own code. UsesAcodeB is set True only when one of these
    ''' applies and is otherwise left as the caller passed it.
    ''' </summary>
    Public Function ReturnSlopeCodeCase(ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef UserCodeCase1 As Integer, _
                                         ByRef DS As DesignSection, ByRef SL As SlopeSearch, ByRef UsesAcodeB As Boolean) As SoilCodeCase
        ' defines the soil code used for this analysis

        Dim i As Integer
        Dim MyCode As New SoilCodeCase

        Set_SoilCodeCase(MyCode, 1.0#, False)

        If DS.Staging(0).S(0).UseMultipleCodes Then
            MyCode = UserSoilCodes(UserCodeCase1).S(0).Clone
            UsesAcodeB = True
        ElseIf SL.UseCustomSoilCode Then

            MyCode = SoilCodes(SL.SoilCode_Index).S(SL.SoilCode_Case).Clone
            UsesAcodeB = True
        Else
            'project specified a specific code
            If DS.Staging(0).S(MyN).SoilCode_Use Then
                MyCode = SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case)
                UsesAcodeB = True
            End If
        End If

        Return MyCode
    End Function
    ''' <summary>
    ''' Writes a start marker, then for each stage a "*STAGE i" line, a line holding the surface
    ''' count minus one, and each surface's own text, then an end marker. A stage with two surfaces
    ''' writes 1, and an empty stage writes -1.
    ''' </summary>
    Public Function CustomSlopeSurfacesToString(ByRef DS As DesignSection, ByRef DIVS As String, ByRef MyVER As Double) As String

        Dim i As Integer, j As Integer
        Dim MyStr As String = "* START CUSTOM SLOPE FAILURE DATA" & vbCrLf
        Dim MyStr2 As String
        Dim n As Integer

        For i = 0 To DS.GetNumberOfStages
            MyStr = MyStr & "   *STAGE " & i & vbCrLf
            n = DS.Staging(0).S(i).CustomSlopeSurface.Count - 1
            MyStr = MyStr & n & vbCrLf

            If n >= 0 Then
                For j = 0 To n
                    MyStr2 = DS.Staging(0).S(i).CustomSlopeSurface(j).ToString(DIVS, MyVER)
                    MyStr = MyStr & MyStr2
                Next
            End If
        Next

        MyStr = MyStr & "* END CUSTOM SLOPE FAILURE DATA" & vbCrLf
        Return MyStr

    End Function
    ''' <summary>
    ''' Reads the layout written by CustomSlopeSurfacesToString, moving n forward. Every stage list
    ''' is cleared first, so for MyVER up to 8.175 the lists stay empty and n is not moved. The file
    ''' must hold one block per stage of DS.
    ''' </summary>
    Public Sub StringToCustumSlopeSurfaces(ByRef e As String, ByRef n As Integer, ByRef DS As DesignSection, ByRef DIVS As String, ByRef MyVER As Double)

        Dim MyStr As String
        Dim i As Integer, j As Integer, k As Integer, Umax As Integer
        Dim l As Integer = DS.GetNumberOfStages
        For i = 0 To l
            DS.Staging(0).S(i).CustomSlopeSurface.Clear()
        Next
        If MyVER <= 8.175 Then Exit Sub

        ' Each line is found by searching for the next CRLF from n. Adding the line length plus 2
        ' skips the line and its CRLF; this first line is the start marker.
        j = e.IndexOf(vbCrLf, n)
        MyStr = e.Substring(n, j - n)
        n = n + MyStr.Length + 2


        For i = 0 To l
            j = e.IndexOf(vbCrLf, n)
            MyStr = e.Substring(n, j - n)
            n = n + MyStr.Length + 2

            j = e.IndexOf(vbCrLf, n)
            MyStr = e.Substring(n, j - n)
            ' The value read is the upper index, so -1 means the stage has no surfaces.
            Umax = CInt(MyStr)
            n = n + MyStr.Length + 2

            If Umax >= 0 Then
                For k = 0 To Umax
                    ' The new surface is added before FromString so that index k refers to it;
                    ' FromString moves n past that surface's text.
                    DS.Staging(0).S(i).CustomSlopeSurface.Add(New SurfaceLine)
                    DS.Staging(0).S(i).CustomSlopeSurface(k).FromString(e, DIVS, n, MyVER)
                Next
            End If
        Next

        ' Skips the end marker, leaving n at the first character after the block for the caller.
        j = e.IndexOf(vbCrLf, n)
        MyStr = e.Substring(n, j - n)
        n = n + MyStr.Length + 2

        '* END CUSTOM SLOPE FAILURE DATA
    End Sub


End Module
