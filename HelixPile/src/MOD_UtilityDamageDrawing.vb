''' <summary>
''' Draws per-stage pile result lines into a 2D GDI+ view: horizontal displacement arrows, and
''' colour-graded polylines with optional numeric labels for vertical settlement, axial strain,
''' three shear-strain measures and damage category score. Each *_Coloring or list overload walks a
''' List(Of LineResults3d), asks each line for its NodeResult3DSET at stage MyN and hands it to a
''' per-set drawing routine. The per-set routines share one world-to-pixel mapping driven by the
''' GraphSetting window (Xmin, Xmax, Ymin, Ymax, ScaleX, ScaleY) and the pixel origin MyXo/MyYo.
''' Colours come from interpolatedColor fed with a value divided by a scale, and the labels read the
''' shared flags and fonts Show_MinMax and MyFontSmall.
''' </summary>
Module MOD_UtilityDamageDrawing
    ''' <summary>
    ''' Holds only shared subs and no instance state, so every call depends on its arguments and on
    ''' globals such as Project3D, GlobalSettlementMaxMin and Show_MinMax.
    ''' </summary>
    Public Class UtilityDamageDrawing
#Region "Graph Drawing Functions 2D and 3D"
        ''' <summary>
        ''' Draws the displacement arrows of every line in L for stage MyN by passing each line's
        ''' result set to the per-set overload; a null or empty list draws nothing.
        ''' </summary>
        Public Shared Sub DrawSettlementPointsDXY_Arrow(ByRef L As List(Of LineResults3d), ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, Optional CheckLims As Boolean = False)
            Dim MyRes As NodeResult3DSET
            If (L Is Nothing) Then Exit Sub
            If (L.Count = 0) Then Exit Sub
            For Each i In L
                ' A line with no result set for this stage returns Nothing and is skipped, so one
                ' unsolved line does not stop the others from drawing.
                MyRes = i.ReturnSetOnStage(MyN)
                If (MyRes Is Nothing) Then Continue For
                DrawSettlementPointsDXY_Arrow(MyRes, g, MyG, MyXo, MyYo, CheckLims)
            Next
        End Sub

        ''' <summary>
        ''' Draws one arrow for each node that lies inside the view window and whose horizontal
        ''' displacement Dxy exceeds 0.01, with colour and length both proportional to Dxy /
        ''' MaxDHshow.
        ''' </summary>
        Public Shared Sub DrawSettlementPointsDXY_Arrow(ByRef RES As NodeResult3DSET, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, Optional CheckLims As Boolean = False)
            If (RES Is Nothing) Then Exit Sub
            If (RES.RES Is Nothing) Then Exit Sub
            Dim Xp As New Single
            Dim Yp As New Single
            Dim curD As New Integer
            Dim Xn As New Single
            Dim Yn As New Single
            Dim MyC As Color
            ' Base arrow length in pixels per unit of ScaleX for a node that carries the largest
            ' displacement shown.
            Dim MyConstantCol As Double = 6
            Dim i As Integer
            ' Unit systems ordered after eUnitSystem.I halve the base length to 3.
            If (Project3D.GeneralInfo.UnitSystem > eUnitSystem.I) Then MyConstantCol = 3
            ' Pixels per unit of Dxy: the node at MaxDHshow gets an arrow MyConstantCol * ScaleX
            ' long, for example 6 * 4 = 24 px, and a node at half that displacement gets 12 px.
            Dim MyS As Double = MyConstantCol * MyG.ScaleX / GlobalSettlementMaxMin.MaxDHshow
            ' When CheckLims is False the arrows depend only on Show_MinMax; when it is True they
            ' also need ScaleX above 3, so they disappear at coarse zoom.
            If (Not CheckLims) Then
                If (Show_MinMax) Then
                    For i = 0 To RES.RES.Count - 1
                        ' The window test is inclusive on all four sides, so nodes exactly on the
                        ' frame edge are still drawn.
                        If (MyG.Xmin <= RES.RES(i).POS.X And RES.RES(i).POS.X <= MyG.Xmax And RES.RES(i).POS.Y <= MyG.Ymax And RES.RES(i).POS.Y >= MyG.Ymin) Then
                            ' Displacements of 0.01 or less are skipped, which keeps near-zero
                            ' arrows off the plot.
                            If (RES.RES(i).Dxy > 0.01) Then
                                ' Maps world X to pixels: with MyXo = 50, Xmin = 10, ScaleX = 4
                                ' and X = 12.5, Xn = 50 + 2.5 * 4 = 60.
                                Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX
                                ' Y is measured down from Ymax because screen Y grows downward:
                                ' with MyYo = 30, Ymax = 20, Y = 15 and ScaleY = 4, Yn = 30 + 5 *
                                ' 4 = 50.
                                Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                                ' The colour ratio is 1 when Dxy equals MaxDHshow and falls
                                ' linearly toward 0 for smaller displacements.
                                MyC = interpolatedColor(RES.RES(i).Dxy / GlobalSettlementMaxMin.MaxDHshow)
                                ' curD is an Integer, so the scaled length is rounded to whole
                                ' pixels on assignment.
                                curD = MyS * RES.RES(i).Dxy
                                Using MyPen As New Pen(MyC)
                                    ' Passes the arrow start point, the length curD, the direction
                                    ' DIR and Dxy rounded to three decimals; a new pen per node
                                    ' keeps each arrow in its own colour, and Using disposes it
                                    ' straight after.
                                    Draw_Arrow_From(g, 5, Xn, Yn, curD, RES.RES(i).DIR, Math.Round(RES.RES(i).Dxy, 3), True, MyPen, MyFontSmall)
                                End Using
                                Yp = Yn
                                Xp = Xn
                            End If
                        End If
                    Next
                End If
            Else
                ' The same per-node drawing as the branch above, only run when the view is zoomed
                ' past ScaleX 3.
                If (Show_MinMax And MyG.ScaleX > 3) Then
                    For i = 0 To RES.RES.Count - 1
                        If (MyG.Xmin <= RES.RES(i).POS.X And RES.RES(i).POS.X <= MyG.Xmax And RES.RES(i).POS.Y <= MyG.Ymax And RES.RES(i).POS.Y >= MyG.Ymin) Then
                            If (RES.RES(i).Dxy > 0.01) Then
                                Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX
                                Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                                MyC = interpolatedColor(RES.RES(i).Dxy / GlobalSettlementMaxMin.MaxDHshow)
                                curD = MyS * RES.RES(i).Dxy
                                Using MyPen As New Pen(MyC)
                                    Draw_Arrow_From(g, 5, Xn, Yn, curD, RES.RES(i).DIR, Math.Round(RES.RES(i).Dxy, 3), True, MyPen, MyFontSmall)
                                End Using
                                Yp = Yn
                                Xp = Xn
                            End If
                        End If
                    Next
                End If
            End If

        End Sub
        ''' <summary>
        ''' Draws the vertical-settlement polyline of every line in L at stage MyN; lines without a
        ''' result set for that stage are skipped.
        ''' </summary>
        Public Shared Sub DrawSettlements_Coloring(ByRef L As List(Of LineResults3d), ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, Optional CheckLims As Boolean = False)
            Dim MyRes As NodeResult3DSET
            If (L Is Nothing) Then Exit Sub
            If (L.Count = 0) Then Exit Sub
            For Each i In L
                MyRes = i.ReturnSetOnStage(MyN)
                If (MyRes Is Nothing) Then Continue For
                DrawSettlementPointsDZ(MyRes, g, MyG, MyXo, MyYo, CheckLims)
            Next
        End Sub

        ''' <summary>
        ''' Joins consecutive nodes with 2 px segments coloured by vertical displacement Z /
        ''' MaxDHshow, then writes each node's Z value beside it when Show_MinMax allows.
        ''' </summary>
        Public Shared Sub DrawSettlementPointsDZ(ByRef RES As NodeResult3DSET, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, Optional CheckLims As Boolean = False)
            If (RES Is Nothing) Then Exit Sub
            If (RES.RES Is Nothing) Then Exit Sub
            Dim Xp As New Single
            Dim Yp As New Single
            Dim Xn As New Single
            Dim Yn As New Single
            Dim MyC As Color
            Dim i As Integer
            Dim MyConstantCol As Double = 6
            If (Project3D.GeneralInfo.UnitSystem > eUnitSystem.I) Then MyConstantCol = 3
            Dim MyS As Double = MyConstantCol * MyG.ScaleX / GlobalSettlements3D.MaxDV
            i = 0
            ' Node 0 only seeds the start point of the polyline; it is not tested against the
            ' window or the Dxy threshold, and the loop below starts at 1.
            Xp = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX
            Yp = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
            ' A node that fails either test leaves Xp/Yp unchanged, so the next accepted node is
            ' joined straight to the last drawn vertex and the gap is bridged.
            For i = 1 To RES.RES.Count - 1
                If (MyG.Xmin <= RES.RES(i).POS.X And RES.RES(i).POS.X <= MyG.Xmax And RES.RES(i).POS.Y <= MyG.Ymax And RES.RES(i).POS.Y >= MyG.Ymin) Then
                    ' Segments are gated on horizontal displacement Dxy, while their colour below
                    ' comes from the vertical displacement Z.
                    If (RES.RES(i).Dxy > 0.01) Then
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        ' Uses the same MaxDHshow divisor as the arrows, so a Z equal to MaxDHshow
                        ' gives ratio 1.
                        MyC = interpolatedColor(RES.RES(i).Displacement.Z / GlobalSettlementMaxMin.MaxDHshow)
                        Using MyPen As New Pen(MyC, 2)
                            g.DrawLine(MyPen, Xp, Yp, Xn, Yn)
                        End Using
                        ' Advancing the previous point only after a drawn segment chains the
                        ' segments into one continuous line.
                        Yp = Yn
                        Xp = Xn
                    End If
                End If
            Next
            ' Labels are drawn for every node, including those outside the window and those the
            ' line pass skipped; with CheckLims they also need ScaleX above 3.
            If (CheckLims) Then
                If (Show_MinMax And MyG.ScaleX > 3) Then
                    For i = 0 To RES.RES.Count - 1
                        ' Shifts the label 3 px right of the node so the text does not sit on the
                        ' line.
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX + 3
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        MyC = interpolatedColor(RES.RES(i).Displacement.Z / GlobalSettlementMaxMin.MaxDHshow)
                        Using MyBrush As New SolidBrush(MyC)
                            ' Rounds Z to the project's RoundDX digits and writes it in the same
                            ' colour as the segment.
                            g.DrawString(Math.Round(RES.RES(i).Displacement.Z, Project3D.GeneralInfo.RoundDX), MyFontSmall, MyBrush, Xn, Yn)
                        End Using
                    Next
                End If
            Else
                ' Without CheckLims the labels depend on Show_MinMax alone, whatever the zoom.
                If (Show_MinMax) Then
                    For i = 0 To RES.RES.Count - 1
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX + 3
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        MyC = interpolatedColor(RES.RES(i).Displacement.Z / GlobalSettlementMaxMin.MaxDHshow)
                        Using MyBrush As New SolidBrush(MyC)
                            g.DrawString(Math.Round(RES.RES(i).Displacement.Z, Project3D.GeneralInfo.RoundDX), MyFontSmall, MyBrush, Xn, Yn)
                        End Using
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' Draws the axial-strain polyline of every line in L at stage MyN, skipping lines with no
        ''' result set for that stage.
        ''' </summary>
        Public Shared Sub DrawAxialStrains_Coloring(ByRef L As List(Of LineResults3d), ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, Optional CheckLims As Boolean = False)
            Dim MyRes As NodeResult3DSET
            If (L Is Nothing) Then Exit Sub
            If (L.Count = 0) Then Exit Sub
            For Each i In L
                MyRes = i.ReturnSetOnStage(MyN)
                If (MyRes Is Nothing) Then Continue For
                DrawAxialStrainPoints(MyRes, g, MyG, MyXo, MyYo, CheckLims)
            Next
        End Sub
        ''' <summary>
        ''' Same polyline and label scheme as the settlement plot, but colours and labels come from
        ''' StrainAxial on a fixed scale rather than a global maximum.
        ''' </summary>
        Public Shared Sub DrawAxialStrainPoints(ByRef RES As NodeResult3DSET, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, Optional CheckLims As Boolean = False)
            If (RES Is Nothing) Then Exit Sub
            If (RES.RES Is Nothing) Then Exit Sub
            Dim Xp As New Single
            Dim Yp As New Single
            Dim Xn As New Single
            Dim Yn As New Single
            Dim MyC As Color
            Dim i As Integer
            ' Fixed colour scale: a strain of 0.003 gives ratio 1 and 0.0015 gives 0.5, whatever
            ' the results hold.
            Dim MyS As Double = 0.003
            i = 0
            Xp = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX
            Yp = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
            For i = 1 To RES.RES.Count - 1
                If (MyG.Xmin <= RES.RES(i).POS.X And RES.RES(i).POS.X <= MyG.Xmax And RES.RES(i).POS.Y <= MyG.Ymax And RES.RES(i).POS.Y >= MyG.Ymin) Then
                    If (RES.RES(i).Dxy > 0.01) Then
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        ' Segments are still gated on Dxy above 0.01, so a node with axial strain
                        ' but little horizontal displacement adds no segment.
                        MyC = interpolatedColor(RES.RES(i).StrainAxial / MyS)
                        Using MyPen As New Pen(MyC, 2)
                            g.DrawLine(MyPen, Xp, Yp, Xn, Yn)
                        End Using
                        Yp = Yn
                        Xp = Xn
                    End If
                End If
            Next
            If (CheckLims) Then
                If (Show_MinMax And MyG.ScaleX > 3) Then
                    For i = 0 To RES.RES.Count - 1
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX + 3
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        MyC = interpolatedColor(RES.RES(i).StrainAxial / MyS)
                        Using MyBrush As New SolidBrush(MyC)
                            ' Writes the strain as a percentage to three decimals: 0.0015 * 100 =
                            ' 0.15, shown as "0.15%".
                            g.DrawString(Math.Round(RES.RES(i).StrainAxial * 100, 3) & "%", MyFontSmall, MyBrush, Xn, Yn)
                        End Using
                    Next
                End If
            Else
                If (Show_MinMax) Then
                    For i = 0 To RES.RES.Count - 1
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX + 3
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        MyC = interpolatedColor(RES.RES(i).StrainAxial / MyS)
                        Using MyBrush As New SolidBrush(MyC)
                            g.DrawString(Math.Round(RES.RES(i).StrainAxial * 100, 3) & "%", MyFontSmall, MyBrush, Xn, Yn)
                        End Using
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' Draws the ShearStrainZ polyline of every line in L at stage MyN, skipping lines with no
        ''' result set for that stage.
        ''' </summary>
        Public Shared Sub DrawShearStrainsV_Coloring(ByRef L As List(Of LineResults3d), ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, Optional CheckLims As Boolean = False)
            Dim MyRes As NodeResult3DSET
            If (L Is Nothing) Then Exit Sub
            If (L.Count = 0) Then Exit Sub
            For Each i In L
                MyRes = i.ReturnSetOnStage(MyN)
                If (MyRes Is Nothing) Then Continue For
                DrawShearStrainVPoints(MyRes, g, MyG, MyXo, MyYo, CheckLims)
            Next
        End Sub
        ''' <summary>
        ''' Mirrors DrawAxialStrainPoints with ShearStrainZ in place of StrainAxial, using the same
        ''' window test, Dxy gate and 0.003 colour scale.
        ''' </summary>
        Public Shared Sub DrawShearStrainVPoints(ByRef RES As NodeResult3DSET, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, Optional CheckLims As Boolean = False)
            If (RES Is Nothing) Then Exit Sub
            If (RES.RES Is Nothing) Then Exit Sub
            Dim Xp As New Single
            Dim Yp As New Single
            Dim Xn As New Single
            Dim Yn As New Single
            Dim MyC As Color
            Dim i As Integer
            ' A ShearStrainZ of 0.003 maps to ratio 1 in interpolatedColor.
            Dim MyS As Double = 0.003
            i = 0
            Xp = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX
            Yp = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
            For i = 1 To RES.RES.Count - 1
                If (MyG.Xmin <= RES.RES(i).POS.X And RES.RES(i).POS.X <= MyG.Xmax And RES.RES(i).POS.Y <= MyG.Ymax And RES.RES(i).POS.Y >= MyG.Ymin) Then
                    If (RES.RES(i).Dxy > 0.01) Then
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        ' Colours the segment ending at node i by that node's shear strain, so
                        ' each segment takes the colour of its far end.
                        MyC = interpolatedColor(RES.RES(i).ShearStrainZ / MyS)
                        Using MyPen As New Pen(MyC, 2)
                            g.DrawLine(MyPen, Xp, Yp, Xn, Yn)
                        End Using
                        Yp = Yn
                        Xp = Xn
                    End If
                End If
            Next
            ' The label pass shows ShearStrainZ * 100 to three decimals with a percent sign, gated
            ' as in the other plots.
            If (CheckLims) Then
                If (Show_MinMax And MyG.ScaleX > 3) Then
                    For i = 0 To RES.RES.Count - 1
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX + 3
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        MyC = interpolatedColor(RES.RES(i).ShearStrainZ / MyS)
                        Using MyBrush As New SolidBrush(MyC)
                            g.DrawString(Math.Round(RES.RES(i).ShearStrainZ * 100, 3) & "%", MyFontSmall, MyBrush, Xn, Yn)
                        End Using
                    Next
                End If
            Else
                If (Show_MinMax) Then
                    For i = 0 To RES.RES.Count - 1
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX + 3
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        MyC = interpolatedColor(RES.RES(i).ShearStrainZ / MyS)
                        Using MyBrush As New SolidBrush(MyC)
                            g.DrawString(Math.Round(RES.RES(i).ShearStrainZ * 100, 3) & "%", MyFontSmall, MyBrush, Xn, Yn)
                        End Using
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Draws the ShearStrainH polyline of every line in L at stage MyN, skipping lines with no
        ''' result set for that stage.
        ''' </summary>
        Public Shared Sub DrawShearStrainsH_Coloring(ByRef L As List(Of LineResults3d), ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, Optional CheckLims As Boolean = False)
            Dim MyRes As NodeResult3DSET
            If (L Is Nothing) Then Exit Sub
            If (L.Count = 0) Then Exit Sub
            For Each i In L
                MyRes = i.ReturnSetOnStage(MyN)
                If (MyRes Is Nothing) Then Continue For
                DrawShearStrainHPoints(MyRes, g, MyG, MyXo, MyYo, CheckLims)
            Next
        End Sub
        ''' <summary>
        ''' Mirrors the other strain plots with ShearStrainH as the plotted value, on the same 0.003
        ''' colour scale.
        ''' </summary>
        Public Shared Sub DrawShearStrainHPoints(ByRef RES As NodeResult3DSET, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, Optional CheckLims As Boolean = False)
            If (RES Is Nothing) Then Exit Sub
            If (RES.RES Is Nothing) Then Exit Sub
            Dim Xp As New Single
            Dim Yp As New Single
            Dim Xn As New Single
            Dim Yn As New Single
            Dim MyC As Color
            Dim i As Integer
            Dim MyS As Double = 0.003
            i = 0
            Xp = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX
            Yp = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
            For i = 1 To RES.RES.Count - 1
                If (MyG.Xmin <= RES.RES(i).POS.X And RES.RES(i).POS.X <= MyG.Xmax And RES.RES(i).POS.Y <= MyG.Ymax And RES.RES(i).POS.Y >= MyG.Ymin) Then
                    If (RES.RES(i).Dxy > 0.01) Then
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        ' The colour ratio is ShearStrainH / 0.003, for example 0.006 gives ratio
                        ' 2, so values above the scale pass ratios greater than 1 to
                        ' interpolatedColor.
                        MyC = interpolatedColor(RES.RES(i).ShearStrainH / MyS)
                        Using MyPen As New Pen(MyC, 2)
                            g.DrawLine(MyPen, Xp, Yp, Xn, Yn)
                        End Using
                        Yp = Yn
                        Xp = Xn
                    End If
                End If
            Next
            If (CheckLims) Then
                If (Show_MinMax And MyG.ScaleX > 3) Then
                    For i = 0 To RES.RES.Count - 1
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX + 3
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        MyC = interpolatedColor(RES.RES(i).ShearStrainH / MyS)
                        Using MyBrush As New SolidBrush(MyC)
                            g.DrawString(Math.Round(RES.RES(i).ShearStrainH * 100, 3) & "%", MyFontSmall, MyBrush, Xn, Yn)
                        End Using
                    Next
                End If
            Else
                If (Show_MinMax) Then
                    For i = 0 To RES.RES.Count - 1
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX + 3
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        MyC = interpolatedColor(RES.RES(i).ShearStrainH / MyS)
                        Using MyBrush As New SolidBrush(MyC)
                            g.DrawString(Math.Round(RES.RES(i).ShearStrainH * 100, 3) & "%", MyFontSmall, MyBrush, Xn, Yn)
                        End Using
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' Draws the ShearStrainCOMB polyline of every line in L at stage MyN, skipping lines with
        ''' no result set for that stage.
        ''' </summary>
        Public Shared Sub DrawShearStrainsC_Coloring(ByRef L As List(Of LineResults3d), ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, Optional CheckLims As Boolean = False)
            Dim MyRes As NodeResult3DSET
            If (L Is Nothing) Then Exit Sub
            If (L.Count = 0) Then Exit Sub
            For Each i In L
                MyRes = i.ReturnSetOnStage(MyN)
                If (MyRes Is Nothing) Then Continue For
                DrawShearStrainCPoints(MyRes, g, MyG, MyXo, MyYo, CheckLims)
            Next
        End Sub
        ''' <summary>
        ''' Mirrors the other strain plots with ShearStrainCOMB as the plotted value, on the same
        ''' 0.003 colour scale and Dxy gate.
        ''' </summary>
        Public Shared Sub DrawShearStrainCPoints(ByRef RES As NodeResult3DSET, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, Optional CheckLims As Boolean = False)
            If (RES Is Nothing) Then Exit Sub
            If (RES.RES Is Nothing) Then Exit Sub
            Dim Xp As New Single
            Dim Yp As New Single
            Dim Xn As New Single
            Dim Yn As New Single
            Dim MyC As Color
            Dim i As Integer
            Dim MyS As Double = 0.003
            i = 0
            Xp = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX
            Yp = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
            For i = 1 To RES.RES.Count - 1
                If (MyG.Xmin <= RES.RES(i).POS.X And RES.RES(i).POS.X <= MyG.Xmax And RES.RES(i).POS.Y <= MyG.Ymax And RES.RES(i).POS.Y >= MyG.Ymin) Then
                    If (RES.RES(i).Dxy > 0.01) Then
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        ' The colour ratio is ShearStrainCOMB / 0.003 and the label shows the same
                        ' value times 100 as a percentage.
                        MyC = interpolatedColor(RES.RES(i).ShearStrainCOMB / MyS)
                        Using MyPen As New Pen(MyC, 2)
                            g.DrawLine(MyPen, Xp, Yp, Xn, Yn)
                        End Using
                        Yp = Yn
                        Xp = Xn
                    End If
                End If
            Next
            If (CheckLims) Then
                If (Show_MinMax And MyG.ScaleX > 3) Then
                    For i = 0 To RES.RES.Count - 1
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX + 3
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        MyC = interpolatedColor(RES.RES(i).ShearStrainCOMB / MyS)
                        Using MyBrush As New SolidBrush(MyC)
                            g.DrawString(Math.Round(RES.RES(i).ShearStrainCOMB * 100, 3) & "%", MyFontSmall, MyBrush, Xn, Yn)
                        End Using
                    Next
                End If
            Else
                If (Show_MinMax) Then
                    For i = 0 To RES.RES.Count - 1
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX + 3
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        MyC = interpolatedColor(RES.RES(i).ShearStrainCOMB / MyS)
                        Using MyBrush As New SolidBrush(MyC)
                            g.DrawString(Math.Round(RES.RES(i).ShearStrainCOMB * 100, 3) & "%", MyFontSmall, MyBrush, Xn, Yn)
                        End Using
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' Draws damage-score polylines of every line in L at stage MyN, passing each line's
        ''' diameter in display units so the stroke width follows the real pile width.
        ''' </summary>
        Public Shared Sub DamageScorePoints_Coloring(ByRef L As List(Of LineResults3d), ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyI As ProjectInformation, Optional CheckLims As Boolean = False)
            Dim MyRes As NodeResult3DSET
            If (L Is Nothing) Then Exit Sub
            If (L.Count = 0) Then Exit Sub
            Dim DIAM As Double
            For Each i In L
                MyRes = i.ReturnSetOnStage(MyN)
                ' Converts the line's DiamDX by the project's ConvDX factor before the width is
                ' scaled to pixels further on.
                DIAM = i.DiamDX * MyI.ConvDX
                If (MyRes Is Nothing) Then Continue For
                DrawDamageScorePoints(MyRes, g, MyG, MyXo, MyYo, DIAM, CheckLims)
            Next
        End Sub
        ''' <summary>
        ''' Draws segments coloured by CategoryScore and as wide as the pile diameter on screen,
        ''' then writes the score beside each node when Show_MinMax allows.
        ''' </summary>
        Public Shared Sub DrawDamageScorePoints(ByRef RES As NodeResult3DSET, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef DiamL As Double, Optional CheckLims As Boolean = False)
            If (RES Is Nothing) Then Exit Sub
            If (RES.RES Is Nothing) Then Exit Sub
            Dim Xp As New Single
            Dim Yp As New Single
            Dim Xn As New Single
            Dim Yn As New Single
            Dim MyC As Color
            Dim i As Integer
            ' Score scale: a CategoryScore of 3 gives colour ratio 1 and a score of 1.5 gives 0.5.
            Dim MyS As Double = 3#
            i = 0
            Xp = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX
            Yp = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
            ' Stroke width is the diameter in pixels with a floor of 2: a diameter of 0.6 at
            ' ScaleX 4 gives 2.4 px, while 0.3 gives 1.2, which is raised to 2.
            Dim CurD As Double = Math.Max(2, DiamL * MyG.ScaleX)
            For i = 1 To RES.RES.Count - 1
                If (MyG.Xmin <= RES.RES(i).POS.X And RES.RES(i).POS.X <= MyG.Xmax And RES.RES(i).POS.Y <= MyG.Ymax And RES.RES(i).POS.Y >= MyG.Ymin) Then
                    ' Unlike the other plots, segments are gated on a positive CategoryScore
                    ' rather than on Dxy, so nodes scored 0 or below are bridged over.
                    If (RES.RES(i).CategoryScore > 0) Then
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        MyC = interpolatedColor(RES.RES(i).CategoryScore / MyS)
                        ' The pen is as wide as the pile, so neighbouring segments overlap at
                        ' their joints.
                        Using MyPen As New Pen(MyC, CurD)
                            g.DrawLine(MyPen, Xp, Yp, Xn, Yn)
                        End Using
                        ' Moving the start point on only after a drawn segment keeps the line
                        ' continuous across skipped nodes.
                        Yp = Yn
                        Xp = Xn
                    End If
                End If
            Next
            If (CheckLims) Then
                If (Show_MinMax And MyG.ScaleX > 3) Then
                    For i = 0 To RES.RES.Count - 1
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX + 3
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        MyC = interpolatedColor(RES.RES(i).CategoryScore / MyS)
                        Using MyBrush As New SolidBrush(MyC)
                            ' Shows the score rounded to one decimal, placed 3 px right of the
                            ' node.
                            g.DrawString(Math.Round(RES.RES(i).CategoryScore, 1), MyFontSmall, MyBrush, Xn, Yn)
                        End Using
                    Next
                End If
            Else
                ' Without CheckLims the score labels depend on Show_MinMax alone, at any zoom
                ' level.
                If (Show_MinMax) Then
                    For i = 0 To RES.RES.Count - 1
                        Xn = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX + 3
                        Yn = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                        MyC = interpolatedColor(RES.RES(i).CategoryScore / MyS)
                        Using MyBrush As New SolidBrush(MyC)
                            g.DrawString(Math.Round(RES.RES(i).CategoryScore, 1), MyFontSmall, MyBrush, Xn, Yn)
                        End Using
                    Next
                End If
            End If
        End Sub
#End Region

    End Class
End Module
