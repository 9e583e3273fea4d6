' Draws plan-view graphics for a support model: rakers and struts as steel members with schematic
' marks, and wale-segment results as line loads, point loads and displacements. The raker and
' strut routines take a support, its strut section and a stage. They turn model coordinates into
' pixels through the GraphSetting scale and axis reversal, and pass member outlines to
' MOD_Draw2DPlan.DrawPlan_Beam (and, for double members, to
' DrawPlan_StrutFlangeBracesDoubleStrut). They then overlay unbraced-length ticks and a prestress
' label. The result routines scale every segment's diagram against one maximum taken over the
' whole list, and choose segments by a visible-index list, by all active segments, or by the
' lowest active level. The member routines dispose the pens, brush and fonts they create, while
' the result routines draw with shared brushes and pens.
Partial Module MOD_3D_ProjectDraw
    Partial Public Class ProjectPlanDraw
        ' *************************************************************************************************
        ' Raker
        ' *************************************************************************************************
        Public Shared Sub DrawPlan_Raker(ByRef g As System.Drawing.Graphics,
                                         ByRef MySP As MOD_Supports.Support,
                                         ByRef MyStrut As MOD_Struts.Strut,
                                         ByRef MyStage As Integer,
                                         ByVal Xo As Integer, ByVal Yo As Integer,
                                         ByRef Ycoord As Double,
                                         ByRef MyG As MODgraphs.GraphSetting,
                                         ByRef MyI As MODprojectInfo.ProjectInformation,
                                         ByRef DS As MOD_DesignSection.DesignSection,
                                         ByRef Xcoord As Double,
                                         ByRef THETArad As Double,
                                         ByRef P3 As MOD_3D_Project.Project3D_Deep)

            ' Draws one raker in plan for the given stage. Active rakers are drawn as steel
            ' members from the support towards decreasing X, with unbraced-length marks and a
            ' prestress label. Inactive rakers are drawn as a dashed gray line. The loop counter i
            ' is used below to step the unbraced-length marks.
            Dim i As Integer

            ' Beam pens
            Dim MyPen As New Pen(Color.DimGray)
            Dim MyPenDash As New Pen(Color.DimGray)

            ' Graphics settings
            Dim sX As Double = MyG.ScaleX
            Dim sY As Double = MyG.ScaleY
            Dim AxX As Integer
            Dim AxY As Integer
            Dim xG As Double
            Dim yG As Double
            Dim StrutLabel As String
            Dim myXText As Single
            Dim myYText As Single
            Dim myYPos As Single

            ' Graphics brush
            Dim bAnn As New Drawing.SolidBrush(Color.LightGray)

            ' Select reference system


            If Not MyG.ReverseX Then AxX = 1 : xG = MyG.Xmin Else AxX = -1 : xG = MyG.Xmax
            ' Axis reversal picks the origin and sign: without ReverseX the origin is Xmin and X
            ' grows to the right, with it the origin is Xmax and the sign flips, so larger X moves
            ' left on screen; Y works the same way.
            If Not MyG.ReverseY Then AxY = 1 : yG = MyG.Ymin Else AxY = -1 : yG = MyG.Ymax
            ' Xi,Yi is the support end in pixels; Xj is reached after the horizontal projection
            ' Lfree·cos(Angle) toward decreasing X, e.g. Lfree 10 and Angle 60° give 5 model
            ' units, which at ScaleX 20 without reversal puts Xj 100 px left of Xi.
            Dim Xi As Integer = Xo + (MySP.X - xG) * AxX * sX
            Dim Yi As Integer = Yo + (Ycoord - yG) * AxY * sY
            Dim Xj As Integer = Xo + (MySP.X - MySP.Lfree * Math.Cos(MySP.Angle * Math.PI / 180) - xG) * AxX * sX
            ' Yj equals Yi, so the schematic line is always horizontal on screen whatever THETArad
            ' is.
            Dim Yj As Integer = Yi


            ' Variables
            Dim DIM_B As Double
            Dim DIM_T As Double

            ' Conversion factor
            Dim ConvD As Double = MyI.ConvDX

            ' Define a beam
            Dim BM As New MOD_SteelBeams.SteelBeam()

            Dim ROT As Double
            ' i1 and i2 hold the member ends in model coordinates, not pixels; they go to
            ' DrawPlan_Beam together with the origin and scales.
            Dim i1 As New MOD_NodeClass.NODE(False)
            Dim i2 As New MOD_NodeClass.NODE(False)

            ' Double struts
            Dim j1a As New MOD_NodeClass.NODE(False)
            ' j1a and j1b hold the second member of a double strut and stay untouched for a single
            ' member.
            Dim j1b As New MOD_NodeClass.NODE(False)

            '' Set graphics dimension
            If MySP.IsActive(MyStage) Then
                ' Define beam
                i1.X = Xcoord
                i1.Y = Ycoord

                ' Draw
                Dim sX1 As Double = MyG.ScaleX
                ' The second scale handed to DrawPlan_Beam is ScaleX times the ConvDX factor, not
                ' ScaleY.
                Dim sY1 As Double = sX1 * ConvD

                ' BM is filled from the strut before drawing, while the rotation is read from the
                ' strut's own BM.
                MOD_Struts.Pass_Strut_To_Beam(MyStrut, BM)

                ROT = MyStrut.BM.Rotation
                If MyStrut.IsDoubleMember = False Then


                    ' The far end lies Lfree·cos(Angle) along plan direction THETArad: Lfree 10,
                    ' Angle 60° and THETArad 0 put i2 at (Xcoord + 5, Ycoord).
                    i2.X = Xcoord + MySP.Lfree * Math.Cos(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180.0)
                    i2.Y = Ycoord + MySP.Lfree * Math.Sin(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180.0)

                    MOD_Draw2DPlan.DrawPlan_Beam(g, BM, Xo, Yo, MyG, sX1, sY1, i1, i2, ROT, 0, False, 0, 0, Nothing, Brushes.Crimson, True)

                Else
                    ' For a double member each end is shifted by Hspace/2 along (sin θ, −cos θ),
                    ' perpendicular to the member; with THETArad 0 and Hspace 2 this member runs
                    ' at Ycoord − 1.
                    i1.X = Xcoord + MyStrut.Hspace * 0.5 * Math.Sin(THETArad)
                    i1.Y = Ycoord - MyStrut.Hspace * 0.5 * Math.Cos(THETArad)
                    i2.X = Xcoord + MySP.Lfree * Math.Cos(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180.0) + MyStrut.Hspace * 0.5 * Math.Sin(THETArad)
                    i2.Y = Ycoord + MySP.Lfree * Math.Sin(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180.0) - MyStrut.Hspace * 0.5 * Math.Cos(THETArad)

                    MOD_Draw2DPlan.DrawPlan_Beam(g, BM, Xo, Yo, MyG, sX1, sY1, i1, i2, ROT, 0, False, 0, 0, Nothing, Brushes.Crimson, True)

                    ' Duplicate
                    j1a.X = Xcoord - MyStrut.Hspace * 0.5 * Math.Sin(THETArad)
                    ' The twin is offset the opposite way, so with THETArad 0 and Hspace 2 it runs
                    ' at Ycoord + 1; the two members are Hspace apart and centred on the support
                    ' line.
                    j1a.Y = Ycoord + MyStrut.Hspace * 0.5 * Math.Cos(THETArad)
                    j1b.X = Xcoord + MySP.Lfree * Math.Cos(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180.0) - MyStrut.Hspace * 0.5 * Math.Sin(THETArad)
                    j1b.Y = Ycoord + MySP.Lfree * Math.Sin(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180.0) + MyStrut.Hspace * 0.5 * Math.Cos(THETArad)
                    MOD_Draw2DPlan.DrawPlan_Beam(g, BM, Xo, Yo, MyG, sX1, sY1, j1a, j1b, ROT, 0, False, 0, 0, Nothing, Brushes.Crimson, True)

                    ' Flange braces
                    DrawPlan_StrutFlangeBracesDoubleStrut(g, MyStrut, Xo, Yo, MyG, sX1, sY1, i1, i2, j1a, j1b)
                End If

            End If


            ' *********************************************
            ' Represent maximum area in which levels occur
            ' *********************************************
            ' Full length strut with elastic supports
            If THETArad <> Math.PI Then

                If MyStrut.BM.Type = MOD_SteelBeams.SteelShape.UC_HE_IPE_IPN_UB_UBP Then
                    If MyStrut.BM.IsFlat Then
                        DIM_B = MyStrut.BM.D
                        DIM_T = MyStrut.BM.D - 2.0 * MyStrut.BM.tf
                    Else
                        DIM_B = MyStrut.BM.bf
                        DIM_T = MyStrut.BM.tw
                    End If
                ElseIf MyStrut.BM.Type = MOD_SteelBeams.SteelShape.UC_CircularHollowSection Then
                    DIM_B = MyStrut.BM.D
                    DIM_T = MyStrut.BM.D - 2.0 * MyStrut.BM.tP
                End If

                ' Plot beam
                MyPen.Color = Color.DimGray
                Dim Xp1 As Integer
                Dim Xp2 As Integer

                ' The pen starts dashed DimGray; only the inactive branch draws with it, which
                ' gives the dashed gray line of a raker not active in this stage.
                MyPen.DashStyle = Drawing2D.DashStyle.Dash

                ' Draw load application points
                If MySP.IsActive(MyStage) Then

                    MyPen.DashStyle = Drawing2D.DashStyle.Solid
                    MyPenDash.DashStyle = Drawing2D.DashStyle.Dash
                    MyPen.Color = Color.Black
                    MyPenDash.Color = Color.Black

                    ' Draw the equivalent pile or the flanges
                    MyPen.Width = DIM_B

                    ' Web
                    Xp1 = DIM_T * ConvD / 2.0 * MyG.ScaleY
                    ' flanges
                    Xp2 = DIM_B * ConvD / 2.0 * MyG.ScaleY
                Else
                    ' The pen was created with width 1, so this evaluates to Math.Max(-1, 1) = 1.
                    MyPen.Width = Math.Max(MyPen.Width - 2, 1)

                    ' Plot beam
                    g.DrawLine(MyPen, Xi, Yi, Xj, Yj)

                End If

                ' For an active raker the members were already drawn by DrawPlan_Beam; here a 1 px
                ' white centre line is laid over them before the green marks.
                If MySP.IsActive(MyStage) Then

                    ' Draw beam
                    MyPen.Width = 1
                    MyPen.Color = Color.White
                    g.DrawLine(MyPen, Xi, Yi, Xj, Yj)

                    '' Unbraced length

                    If MySP.UseCustomUnbraced = True Then

                        Dim UnbracedLA_X As Double
                        Dim UnbracedLA_Y As Double

                        MyPen.Color = Color.Green
                        MyPen.Width = 2
                        ' Spacings are LuV and LuH in model units times ScaleX. When Xj > Xi they
                        ' are floored at one model unit. Otherwise they are negated so the loop
                        ' counts down from Xi to Xj. Because i is an Integer, each step becomes
                        ' whole pixels. E.g. LuV 2 at ScaleX 15 gives a tick every 30 px.
                        If (Xj > Xi) Then
                            UnbracedLA_X = Math.Max(MySP.LuV, 1) * MyG.ScaleX
                            UnbracedLA_Y = Math.Max(MySP.LuH, 1) * MyG.ScaleX
                        Else
                            UnbracedLA_X = -1 * MySP.LuV * MyG.ScaleX
                            UnbracedLA_Y = -1 * MySP.LuH * MyG.ScaleX
                        End If

                        ' Each tick is two short vertical dashes, from 6 to 2 px above and from 2
                        ' to 6 px below the line, leaving a 4 px gap on the line itself.
                        Dim n2 As Integer = Yi - 3 * 2
                        Dim n3 As Integer = Yi - 1 * 2
                        Dim n4 As Single = Yi + 1 * 2
                        Dim n5 As Single = Yi + 3 * 2
                        For i = Xi To Xj Step UnbracedLA_X
                            g.DrawLine(MyPen, i, n2, i, n3)
                            g.DrawLine(MyPen, i, n4, i, n5)
                        Next

                        ' LuH spacing is marked separately with 4 px circles centred on the line,
                        ' so ticks and circles can fall at different intervals.
                        For i = Xi To Xj Step UnbracedLA_Y
                            g.DrawEllipse(MyPen, i - 1 * 2, Yi - 1 * 2, 2 * 2, 2 * 2)
                        Next

                    End If
                End If


                ' The label is the stage prestress divided by MySP.S, rounded to a whole number,
                ' with k/ft or kN/m chosen by the design section's unit system; Prestress 300 with
                ' S 2.5 gives "p 120 kN/m".
                If MySP.IsPrestressed(MyStage) Then
                    Dim MyFont As New Font("Arial", 8 * 1.5, FontStyle.Bold)
                    If (DS.MyInfo.UnitSystem = DeepException.ENUM_UnitSystem.English) Then
                        StrutLabel = "p " + CStr(Math.Round(MySP.Prestress(MyStage) / MySP.S)) + " k/ft"
                    Else
                        StrutLabel = "p " + CStr(Math.Round(MySP.Prestress(MyStage) / MySP.S)) + " kN/m"
                    End If

                    ' Text is roughly centred by moving 5 px left per character and 12 px above
                    ' the line midpoint; "p 120 kN/m" has 10 characters, so it starts 50 px left
                    ' of the midpoint.
                    myXText = (Xi + Xj) / 2.0 - StrutLabel.Length * 2.5 * 2
                    myYPos = (Yi + Yj) / 2.0
                    myYText = myYPos - 6 * 2
                    g.DrawString(StrutLabel, MyFont, bAnn, myXText, myYText)
                    MyFont.Dispose()
                End If


            End If

            ' The pens and the brush are created for each call and released here on every path
            ' that does not throw.
            MyPen.Dispose()
            MyPenDash.Dispose()
            bAnn.Dispose()

        End Sub


        ' *************************************************************************************************
        ' Struts
        ' *************************************************************************************************
        Public Shared Sub DrawPlan_Strut(ByRef g As System.Drawing.Graphics,
                                         ByRef MySP As MOD_Supports.Support,
                                         ByRef MyStrut As MOD_Struts.Strut,
                                         ByRef MyStage As Integer,
                                         ByVal Xo As Integer, ByVal Yo As Integer,
                                         ByRef Ycoord As Double,
                                         ByRef MyG As MODgraphs.GraphSetting,
                                         ByRef MyI As MODprojectInfo.ProjectInformation,
                                         ByRef DS As MOD_DesignSection.DesignSection,
                                         ByRef Xcoord As Double,
                                         ByRef THETArad As Double,
                                         ByRef P3 As MOD_3D_Project.Project3D_Deep)


            ' Draws one strut in plan for the given stage. Steel members are drawn for any
            ' direction, while the marks and label are drawn only when THETArad is exactly
            ' Math.PI. The loop counter i is used below to step the unbraced-length marks.
            Dim i As Integer

            ' Beam pens
            Dim MyPen As New Pen(Color.DimGray)
            Dim MyPenDash As New Pen(Color.DimGray)

            ' Graphics settings
            Dim sX As Double = MyG.ScaleX
            Dim sY As Double = MyG.ScaleY
            Dim AxX As Integer
            Dim AxY As Integer
            Dim xG As Double
            Dim yG As Double
            Dim StrutLabel As String
            Dim myXText As Single
            Dim myYText As Single
            Dim myYPos As Single

            ' Graphics brush
            Dim bAnn As New Drawing.SolidBrush(Color.LightGray)

            ' Select reference system


            If Not MyG.ReverseX Then AxX = 1 : xG = MyG.Xmin Else AxX = -1 : xG = MyG.Xmax
            ' Same axis selection as DrawPlan_Raker; here xG and yG are used only inside the
            ' THETArad = Math.PI branch below.
            If Not MyG.ReverseY Then AxY = 1 : yG = MyG.Ymin Else AxY = -1 : yG = MyG.Ymax

            ' Variables
            Dim DIM_B As Double
            Dim DIM_T As Double

            ' Conversion factor
            Dim ConvD As Double = MyI.ConvDX

            ' Draw it
            Dim BM As New MOD_SteelBeams.SteelBeam()

            Dim ROT As Double
            Dim i1 As New MOD_NodeClass.NODE(False)
            Dim i2 As New MOD_NodeClass.NODE(False)

            ' Double struts
            Dim j1a As New MOD_NodeClass.NODE(False)
            Dim j1b As New MOD_NodeClass.NODE(False)


            '' Set graphics dimension
            If MySP.IsActive(MyStage) Then


                ' Define beam
                i1.X = Xcoord
                i1.Y = Ycoord

                ' Draw
                Dim sX1 As Double = MyG.ScaleX
                Dim sY1 As Double = sX1 * ConvD

                ' Member drawing matches DrawPlan_Raker: one member from i1 along THETArad, or two
                ' members Hspace apart joined by flange braces.
                MOD_Struts.Pass_Strut_To_Beam(MyStrut, BM)

                ROT = MyStrut.BM.Rotation
                If MyStrut.IsDoubleMember = False Then


                    ' With THETArad = Math.PI, Lfree 8 and Angle 0, i2 lands at Xcoord − 8, and
                    ' the Y term is only the tiny floating-point value of sin π times 8.
                    i2.X = Xcoord + MySP.Lfree * Math.Cos(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180.0)
                    i2.Y = Ycoord + MySP.Lfree * Math.Sin(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180.0)

                    MOD_Draw2DPlan.DrawPlan_Beam(g, BM, Xo, Yo, MyG, sX1, sY1, i1, i2, ROT, 0, False, 0, 0, Nothing, Brushes.Crimson, True)

                Else
                    i1.X = Xcoord + MyStrut.Hspace * 0.5 * Math.Sin(THETArad)
                    i1.Y = Ycoord - MyStrut.Hspace * 0.5 * Math.Cos(THETArad)
                    i2.X = Xcoord + MySP.Lfree * Math.Cos(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180.0) + MyStrut.Hspace * 0.5 * Math.Sin(THETArad)
                    i2.Y = Ycoord + MySP.Lfree * Math.Sin(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180.0) - MyStrut.Hspace * 0.5 * Math.Cos(THETArad)

                    MOD_Draw2DPlan.DrawPlan_Beam(g, BM, Xo, Yo, MyG, sX1, sY1, i1, i2, ROT, 0, False, 0, 0, Nothing, Brushes.Crimson, True)

                    ' Duplicate
                    j1a.X = Xcoord - MyStrut.Hspace * 0.5 * Math.Sin(THETArad)
                    j1a.Y = Ycoord + MyStrut.Hspace * 0.5 * Math.Cos(THETArad)
                    j1b.X = Xcoord + MySP.Lfree * Math.Cos(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180.0) - MyStrut.Hspace * 0.5 * Math.Sin(THETArad)
                    j1b.Y = Ycoord + MySP.Lfree * Math.Sin(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180.0) + MyStrut.Hspace * 0.5 * Math.Cos(THETArad)
                    MOD_Draw2DPlan.DrawPlan_Beam(g, BM, Xo, Yo, MyG, sX1, sY1, j1a, j1b, ROT, 0, False, 0, 0, Nothing, Brushes.Crimson, True)

                    ' Flange braces
                    DrawPlan_StrutFlangeBracesDoubleStrut(g, MyStrut, Xo, Yo, MyG, sX1, sY1, i1, i2, j1a, j1b)

                End If

            End If


            ' *********************************************
            ' Represent maximum area in which levels occur
            ' *********************************************
            ' Full length strut with elastic supports
            If THETArad = Math.PI Then
                ' Plot beam
                Dim Xi As Integer = Xo + (MySP.X - xG) * AxX * sX
                ' The schematic is drawn only when THETArad equals Math.PI exactly. Unlike the
                ' raker, Xj extends Lfree toward increasing X with no Angle factor: Lfree 8 at
                ' ScaleX 20 without reversal puts Xj 160 px right of Xi.
                Dim Yi As Integer = Yo + (Ycoord - yG) * AxY * sY
                Dim Xj As Integer = Xo + (MySP.X + MySP.Lfree - xG) * AxX * sX
                Dim Yj As Integer = Yi

                If MyStrut.BM.Type = MOD_SteelBeams.SteelShape.UC_HE_IPE_IPN_UB_UBP Then
                    If MyStrut.BM.IsFlat = True Then
                        DIM_B = MyStrut.BM.D
                        DIM_T = MyStrut.BM.D - 2 * MyStrut.BM.tf
                        MyPenDash.DashStyle = Drawing2D.DashStyle.Solid
                    Else
                        DIM_B = MyStrut.BM.bf
                        DIM_T = MyStrut.BM.tw
                        MyPenDash.DashStyle = Drawing2D.DashStyle.Dash
                    End If
                ElseIf MyStrut.BM.Type = MOD_SteelBeams.SteelShape.UC_CircularHollowSection Then
                    DIM_B = MyStrut.BM.D
                    DIM_T = MyStrut.BM.D - 2.0 * MyStrut.BM.tP
                    MyPenDash.DashStyle = Drawing2D.DashStyle.Dash
                End If
                MyPen.Color = Color.DimGray
                Dim Xp1 As Integer
                Dim Xp2 As Integer

                MyPen.DashStyle = Drawing2D.DashStyle.Dash

                ' Draw load application points
                If MySP.IsActive(MyStage) Then

                    MyPen.DashStyle = Drawing2D.DashStyle.Solid
                    MyPen.Color = Color.Black
                    MyPenDash.Color = Color.Black
                    bAnn.Color = Color.LightGray

                    ' Draw the equivalent pile or the flanges
                    MyPen.Width = 1

                    ' Web
                    Xp1 = DIM_T * ConvD / 2.0 * MyG.ScaleY
                    ' flanges
                    Xp2 = DIM_B * ConvD / 2.0 * MyG.ScaleY
                Else
                    ' The pen width ends at 1 in both branches, since the inactive case is
                    ' Math.Max(1 − 2, 1).
                    MyPen.Width = Math.Max(MyPen.Width - 2, 1)

                End If

                ''Draw sides of the beam
                If MySP.IsActive(MyStage) Then

                    ' Draw beam
                    MyPen.Width = 1
                    ' Unlike the raker, no centre line is drawn for an active strut; the white
                    ' colour is replaced by green before any mark is drawn.
                    MyPen.Color = Color.White

                    '' Unbraced length

                    If MySP.UseCustomUnbraced = True Then

                        Dim UnbracedLA_X As Double
                        Dim UnbracedLA_Y As Double

                        MyPen.Color = Color.Green
                        MyPen.Width = 2
                        ' Same spacing rule as DrawPlan_Raker; without X reversal and with
                        ' positive Lfree and ScaleX, Xj > Xi holds here, so the floored spacings
                        ' apply.
                        If (Xj > Xi) Then
                            UnbracedLA_X = Math.Max(MySP.LuV, 1) * MyG.ScaleX
                            UnbracedLA_Y = Math.Max(MySP.LuH, 1) * MyG.ScaleX
                        Else
                            UnbracedLA_X = -1 * MySP.LuV * MyG.ScaleX
                            UnbracedLA_Y = -1 * MySP.LuH * MyG.ScaleX
                        End If

                        Dim n2 As Integer = Yi - 3 * 2
                        Dim n3 As Integer = Yi - 1 * 2
                        Dim n4 As Single = Yi + 1 * 2
                        Dim n5 As Single = Yi + 3 * 2
                        For i = Xi To Xj Step UnbracedLA_X
                            g.DrawLine(MyPen, i, n2, i, n3)
                            g.DrawLine(MyPen, i, n4, i, n5)
                        Next

                        For i = Xi To Xj Step UnbracedLA_Y
                            g.DrawEllipse(MyPen, i - 1 * 2, Yi - 1 * 2, 2 * 2, 2 * 2)
                        Next

                    End If


                End If

                ' Prestressin' cable
                If MySP.IsPrestressed(MyStage) Then
                    ' The label is built and placed as in DrawPlan_Raker, around the midpoint of
                    ' the Xi–Xj schematic.
                    Dim MyFont As New Font("Arial", 8 * 1.5, FontStyle.Bold)
                    If (DS.MyInfo.UnitSystem = DeepException.ENUM_UnitSystem.English) Then
                        StrutLabel = "p " + CStr(Math.Round(MySP.Prestress(MyStage) / MySP.S)) + " k/ft"
                    Else
                        StrutLabel = "p " + CStr(Math.Round(MySP.Prestress(MyStage) / MySP.S)) + " kN/m"
                    End If

                    myXText = (Xi + Xj) / 2.0 - StrutLabel.Length * 2.5 * 2
                    myYPos = (Yi + Yj) / 2.0
                    myYText = myYPos - 6 * 2
                    g.DrawString(StrutLabel, MyFont, bAnn, myXText, myYText)
                    MyFont.Dispose()
                End If


                MyPen.Width = 1 * 2
                MyPen.Color = Color.DimGray

            End If

            ' Released here after the width and colour reset above, which is the only exit of the
            ' method when nothing throws.
            MyPen.Dispose()
            MyPenDash.Dispose()
            bAnn.Dispose()

        End Sub


        ' ***********************************************************************
        ' Line Loads
        ' ***********************************************************************
        Public Shared Sub DrawPlan_Results_LineLoad(ByRef MyN As Integer,
                                             ByRef g As System.Drawing.Graphics,
                                             ByRef WL3 As Collections.Generic.List(Of MOD_Wales3D.WaleSegment),
                                             ByRef MyG As MODgraphs.GraphSetting,
                                             ByRef MyI As MODprojectInfo.ProjectInformation,
                                             ByRef MyXo As Integer, ByRef MyYo As Integer,
                                             ByRef MyOffset As Double,
                                             ByRef OptShowAll As Boolean, ByRef MyCurrentLevel As Integer,
                                             ByRef p3 As MOD_3D_Project.Project3D_Deep, ByRef ShowMinMax As Boolean, ByVal OptShowVisible As Boolean)

            ' Any runtime error, for example reading WL3(0) from an empty list, jumps to L0 and
            ' ends the drawing without a message.
            On Error GoTo L0
            Dim i As Integer
            Dim j As Integer

            ' These fallback factors, half of Width_PointLoadWidth, stay in use whenever the
            ' matching maximum is zero.
            Dim LineLoadFactor As Double = 1 * Width_PointLoadWidth / 2.0
            Dim PointLoadFactor As Double = 1 * Width_PointLoadWidth / 2.0
            Dim MaxLoadLine As Double
            Dim MaxLoadPoint As Double
            If WL3 IsNot Nothing Then
                ' The maxima are taken over the whole list, so every segment is drawn against one
                ' common scale. If WL3 is Nothing, both maxima stay zero.
                MaxLoadLine = WL3(0).ReturnMaxLineLoad(WL3)
                MaxLoadPoint = WL3(0).ReturnMaxPointoad(WL3)
            End If

            '' Define maximum load
            Dim N As Integer
            ' The largest load is drawn MaxLoadX/2 model units long: 1.5 in metric units, 5 in
            ' English units.
            Dim MaxLoadX As Double = 3

            If MyI.UnitSystem = ENUM_UnitSystem.English Then
                MaxLoadX = 10
            End If

            If MaxLoadLine <> 0 Then
                ' E.g. metric units, ScaleX 20 and MaxLoadLine 50 give 1.5·20/50 = 0.6 px per load
                ' unit, so the largest line load draws 30 px.
                LineLoadFactor = 1 * MaxLoadX / 2.0 * MyG.ScaleX / MaxLoadLine
            End If
            If MaxLoadPoint <> 0 Then
                PointLoadFactor = 1 * (MaxLoadX / 2.0 * MyG.ScaleX) / MaxLoadPoint
            End If

            ' Display active at current phase
            If OptShowVisible Then

                ' Visible mode wins over OptShowAll and draws every listed index without an
                ' IsActive check; point loads are added here whenever any exist.
                For Each j In p3.WaleSegmentsVisible
                    ' N clamps the stage to the last entry of the segment's IsActive array, so a
                    ' segment with fewer stages keeps its final state; upper bound 4 with MyN 7
                    ' gives N = 4.
                    N = Math.Min(WL3(j).IsActive.GetUpperBound(0), MyN)

                    WL3(j).Draw_Waler_LineLoad(g, N, WL3(j).MyWaler, MyG, LineLoadFactor, MyXo, MyYo, DrawResultsSettings(3).MyFillBrush, MyOffset, p3.GeneralInfo, ShowMinMax)

                    If MaxLoadPoint <> 0 Then
                        WL3(j).Draw_Waler_PointLoads(g, N, WL3(j).MyWaler, MyG, PointLoadFactor, MyXo, MyYo, Pens.Red, MyOffset, p3.GeneralInfo)
                    End If

                Next

                ' Display all phases
            ElseIf OptShowAll = True Then

                If WL3 IsNot Nothing Then
                    ' All-phases mode draws the line loads of each segment active at N but no
                    ' point loads, because the concentrated-load block below is skipped when
                    ' OptShowAll is True.
                    For j = 0 To WL3.Count - 1
                        N = Math.Min(WL3(j).IsActive.GetUpperBound(0), MyN)
                        If WL3(j).IsActive(N) = True Then

                            WL3(j).Draw_Waler_LineLoad(g, N, WL3(j).MyWaler, MyG, LineLoadFactor, MyXo, MyYo, DrawResultsSettings(3).MyFillBrush, MyOffset, p3.GeneralInfo, ShowMinMax)

                        End If
                    Next
                End If

            Else
                Dim mL As Double = p3.ViewingHeight
                ' The default mode keeps only segments active at N whose Z passes
                ' VAL_IsWithinTolerance against the lowest level for this stage and current level,
                ' with ViewingHeight as the tolerance argument.
                Dim ZLevel As Double = Project3D_Deep.Return_3D_LowestLevel(MyN, p3.WaleSegments, MyCurrentLevel, p3)

                If WL3 IsNot Nothing Then
                    ' Display current phase
                    For j = 0 To WL3.Count - 1
                        N = Math.Min(WL3(j).IsActive.GetUpperBound(0), MyN)
                        If WL3(j).IsActive(N) = True Then
                            If VAL_IsWithinTolerance(WL3(j).Z, ZLevel, mL) = True Then

                                WL3(j).Draw_Waler_LineLoad(g, N, WL3(j).MyWaler, MyG, LineLoadFactor, MyXo, MyYo, DrawResultsSettings(3).MyFillBrush, MyOffset, p3.GeneralInfo, ShowMinMax)

                            End If
                        End If
                    Next
                End If

            End If


            ' *******************************
            '  Concentrated loads
            ' *******************************
            If OptShowAll = False And MaxLoadPoint <> 0 Then

                ' Point loads run whenever OptShowAll is False, including visible mode, and use
                ' the same level filter as the default branch.
                Dim mL As Double = p3.ViewingHeight
                Dim ZLevel As Double = Project3D_Deep.Return_3D_LowestLevel(MyN, p3.WaleSegments, MyCurrentLevel, p3)
                If WL3 IsNot Nothing Then
                    For i = 0 To WL3.Count - 1
                        N = Math.Min(WL3(i).IsActive.GetUpperBound(0), MyN)
                        If WL3(i).IsActive(N) = True Then
                            If VAL_IsWithinTolerance(WL3(i).Z, ZLevel, mL) = True Then
                                WL3(i).Draw_Waler_PointLoads(g, N, WL3(i).MyWaler, MyG, PointLoadFactor, MyXo, MyYo, Pens.Red, MyOffset, p3.GeneralInfo)
                            End If
                        End If
                    Next
                End If

            End If


' Both normal completion and the error jump end here.
L0:
        End Sub


        ' ***********************************************************************
        ' Displacements
        ' ***********************************************************************
        Public Shared Sub DrawPlan_Results_Displacements(ByRef MyN As Integer,
                                                  ByRef g As System.Drawing.Graphics,
                                                  ByRef WL3 As Collections.Generic.List(Of MOD_Wales3D.WaleSegment),
                                                  ByRef MyG As MODgraphs.GraphSetting,
                                                  ByRef MyI As MODprojectInfo.ProjectInformation,
                                                  ByRef MyXo As Integer, ByRef MyYo As Integer,
                                                  ByRef MyOffset As Double,
                                                  ByRef OptShowAll As Boolean, ByRef MyCurrentLevel As Integer,
                                                  ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef ShowMinMax As Boolean, ByVal OptShowVisible As Boolean)


            ' As in the line-load routine, any runtime error ends the drawing at L0.
            On Error GoTo L0
            Dim i As Integer
            Dim j As Integer

            Dim DisplacementFactor As Double = 1
            Dim MaxDisp As Double
            If WL3 IsNot Nothing Then
                ' One maximum over all segments sets a shared scale; a zero maximum leaves the
                ' factor at 1.
                MaxDisp = WL3(0).ReturnMaxDisplacements(WL3)
            End If

            ' Define maximum load
            Dim N As Integer
            ' E.g. metric units, ScaleX 20 and MaxDisp 0.02 give −1.5·20/0.02 = −1500, so the
            ' largest displacement spans 30 px, with the opposite sign to the load factors.
            Dim MaxLoadX As Double = 3
            If MyI.UnitSystem = ENUM_UnitSystem.English Then
                MaxLoadX = 10
            End If

            ' Max displacement
            If MaxDisp <> 0 Then DisplacementFactor = -1 * MaxLoadX / 2.0 * MyG.ScaleX / MaxDisp

            ' Same three modes as the line loads: listed visible indices with no IsActive check,
            ' all segments active at N, or active segments filtered by level.
            If OptShowVisible Then
                For Each j In P3.WaleSegmentsVisible

                    ' The stage is clamped to the segment's last IsActive entry, as for the loads.
                    N = Math.Min(WL3(j).IsActive.GetUpperBound(0), MyN)

                    WL3(j).Draw_Waler_Displacements(g, N, WL3(j).MyWaler, MyG, DisplacementFactor, MyXo, MyYo, Brushes.Green, MyOffset, P3.GeneralInfo, ShowMinMax)

                Next
            ElseIf OptShowAll = True Then
                If WL3 IsNot Nothing Then
                    For j = 0 To WL3.Count - 1

                        N = Math.Min(WL3(j).IsActive.GetUpperBound(0), MyN)
                        If WL3(j).IsActive(N) = True Then

                            WL3(j).Draw_Waler_Displacements(g, N, WL3(j).MyWaler, MyG, DisplacementFactor, MyXo, MyYo, Brushes.Green, MyOffset, P3.GeneralInfo, ShowMinMax)

                        End If
                    Next
                End If

            Else

                ' ZLevel comes from Return_3D_LowestLevel and ViewingHeight is the tolerance
                ' argument, matching the line-load default mode.
                Dim ZLevel As Double = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
                Dim mL As Double = P3.ViewingHeight

                If WL3 IsNot Nothing Then
                    For j = 0 To WL3.Count - 1

                        N = Math.Min(WL3(j).IsActive.GetUpperBound(0), MyN)
                        If WL3(j).IsActive(N) = True Then
                            If VAL_IsWithinTolerance(WL3(j).Z, ZLevel, mL) = True Then

                                WL3(j).Draw_Waler_Displacements(g, N, WL3(j).MyWaler, MyG, DisplacementFactor, MyXo, MyYo, Brushes.Green, MyOffset, P3.GeneralInfo, ShowMinMax)

                            End If
                        End If
                    Next

                End If

            End If
' Reached on completion or after any runtime error.
L0:
        End Sub


    End Class

End Module
