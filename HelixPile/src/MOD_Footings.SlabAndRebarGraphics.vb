' Draws the footing's slab in two ways: GDI+ plan views of strip results, placed rebars and
' punching perimeters, and OpenGL scenes of the slab, its reinforcement, the soil mesh and the
' piles. Data is nested as SlabStrips, then each strip's Strips segments, then each segment's
' RPLACEDtop and RPLACEDbot bars. Every 2D routine maps model X and Y to pixels with the same
' GraphSetting offsets and scales, and drops Z. The update methods clear and refill
' graphicObjectsSlab, graphicsObjectsSlabReinf and graphicObjects3dSoil, and the render methods
' only draw what those lists hold. So an update must run for the current design section and stage
' before its render.
Imports OpenTK.Graphics.OpenGL
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_PileCapResults
Imports HelixPile.MOD_RC_Columns
Imports HelixPile.MOD_RC_Slab
Imports HelixPile.MOD_SlabStrip
Imports HelixPile.MODgraphs

Partial Module MOD_Footings

    Partial Public Class Footing


        ''' <summary>
        ''' Rebuilds the positions of every strip segment from the footing's own x, y and rotation
        ''' THETA, so calling it again after the footing moves or turns brings the segments along.
        ''' </summary>
        Public Sub GenerateSlabStripGlobalCoordinates()

            For i = 0 To SlabStrips.Count - 1
                SlabStrips(i).RegenerateSegmentPositions(x, y, THETA)
            Next i
        End Sub

        ''' <summary>
        ''' ResToView picks the diagram: 1 draws bending moments using result settings 8, 2 draws
        ''' shears using settings 9. MyN is the stage index into each segment's RES list.
        ''' </summary>
        Public Sub DrawSlabStripResults(ByRef MyN As Integer, ByRef ResToView As Integer, ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef DS As DesignSection)
            '----------------------------------------------------
            'Draws the moment or shear results of the slab strips
            '----------------------------------------------------
            Dim ResDD As Double = 0.1
            Dim RealOffset As Integer = 0

            ' Any other ResToView value draws nothing.
            Select Case ResToView
                Case 1
                    Dim Dh As Double = 100
                    'the following call is needed to compute the draw scale
                    Dh = 3 * MyG.ScaleX / (2)
                    Dh = Math.Max(Dh, 5)
                    Dim ResMax, ResMin As Double
                    ' The returned scale is divided by 10 and negated, so moment diagrams are
                    ' drawn with the opposite sign to the shear diagrams below.
                    ResDD = -DS.ReturnResultDrawScalePileCaps(6, Dh, ResMax, ResMin) / 10

                    For Each S In SlabStrips
                        For Each seg In S.Strips
                            ' A segment that has no result stored for stage MyN is skipped.
                            If seg.RES.Count - 1 >= MyN Then
                                Dim OneRes = seg.RES.Item(MyN)
                                MOD_DrawHelicalPileResults.DrawHelicalPileResults.Draw_SlabStripResultsMoment(g, OneRes, MyG, ResDD, Xo, Yo, ModMain.DrawResultsSettings(8).MyFillBrush, ModMain.DrawResultsSettings(8).MyPen, RealOffset, 1, MOD_3D_Project.Project3D.GeneralInfo.UnitM, False, True)
                                seg.RES.Item(MyN) = OneRes
                            End If
                        Next seg
                    Next S
                Case 2
                    Dim Vh As Double = 100
                    ' Shear uses twice the moment base height, 3 times ScaleX, again floored at 5;
                    ' ScaleX = 1 gives 3, raised to 5.
                    Vh = 3 * MyG.ScaleX
                    Vh = Math.Max(Vh, 5)

                    Dim ResMax, ResMin As Double
                    ResDD = DS.ReturnResultDrawScalePileCaps(4, Vh, ResMax, ResMin) / 10

                    For Each S In SlabStrips
                        For Each seg In S.Strips
                            If seg.RES.Count - 1 >= MyN Then
                                Dim OneRes = seg.RES.Item(MyN)
                                MOD_DrawHelicalPileResults.DrawHelicalPileResults.Draw_SlabStripResultsShear(g, OneRes, MyG, ResDD, Xo, Yo, ModMain.DrawResultsSettings(9).MyFillBrush, ModMain.DrawResultsSettings(9).MyPen, RealOffset, 1, MOD_3D_Project.Project3D.GeneralInfo.UnitF, False, True)
                                seg.RES.Item(MyN) = OneRes
                            End If
                        Next seg
                    Next S
            End Select

        End Sub

        ''' <summary>
        ''' Draws every bottom bar of every segment as a polyline; the top-bar method below is the
        ''' same but reads RPLACEDtop.
        ''' </summary>
        Public Sub DrawBotRebars3D(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyColor As Color)
            For Each sStrip In SlabStrips
                For Each seg In sStrip.Strips
                    For Each R3 In seg.RPLACEDbot
                        DrawRebar3D(R3, g, MyG, Xo, Yo, MyColor)
                    Next R3
                Next seg
            Next sStrip
        End Sub

        Public Sub DrawTopRebars3D(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyColor As Color)
            For Each sStrip In SlabStrips
                For Each seg In sStrip.Strips
                    For Each R3 In seg.RPLACEDtop
                        DrawRebar3D(R3, g, MyG, Xo, Yo, MyColor)
                    Next R3
                Next seg
            Next sStrip
        End Sub

        ''' <summary>
        ''' A bar with no nodes is skipped.
        ''' </summary>
        Public Sub DrawRebar3D(ByRef R3 As Rebar3D, ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyColor As Color)

            'initiallisation
            If R3.N.Count < 1 Then Exit Sub
            Dim curPen As Drawing.Pen
            ' Line width is the bar diameter converted by ConvDX and scaled to pixels. Storing it
            ' in an Integer rounds it, and the next line keeps at least 1 pixel so thin bars stay
            ' visible.
            Dim W As Integer = R3.R.D * GeneralInfo.ConvDX * MyG.ScaleX
            W = Math.Max(W, 1)
            curPen = New Pen(MyColor, W)

            Dim p(R3.N.Count - 1) As PointF    'Linecoordinates
            For i = 0 To R3.N.Count - 1
                ' Model to screen: X grows right from Xmin and Y is flipped against Ymax. With Xo
                ' = 10, Xmin = 0, ScaleX = 50 and X = 2, the pixel X is 110; with Yo = 10, Ymax =
                ' 4, ScaleY = 50 and Y = 1, the pixel Y is 160.
                p(i).X = Xo + (R3.N(i).X - MyG.Xmin) * MyG.ScaleX
                p(i).Y = Yo + (MyG.Ymax - R3.N(i).Y) * MyG.ScaleY
            Next i

            Dim myPath As New Drawing2D.GraphicsPath
            myPath.AddLines(p)
            g.DrawPath(curPen, myPath)
            myPath.Dispose()
            ' The pen and path are created here, so they are disposed here.
            curPen.Dispose()
        End Sub
        ''' <summary>
        ''' Writes the bar's name along its first segment, so it reads nodes 0 and 1.
        ''' </summary>
        Public Sub DrawRebar3Dname(ByRef R3 As Rebar3D, ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyBrush As Brush, ByVal offset As Integer)
            'prints top number
            'initiallisation
            If R3.N.Count < 1 Then Exit Sub

            Dim p(R3.N.Count - 1) As PointF    'Linecoordinates
            For i = 0 To R3.N.Count - 1
                p(i).X = Xo + (R3.N(i).X - MyG.Xmin) * MyG.ScaleX
                p(i).Y = Yo + (MyG.Ymax - R3.N(i).Y) * MyG.ScaleY
            Next i
            'find angles
            Dim Myangle1, Myangle2, MyangleDegrees As Double

            ' The angle is in radians; a degree copy is kept for the text rotation. Adding a
            ' quarter turn gives the direction normal to the bar.
            Myangle1 = FindAnglefromX(R3.N(0), R3.N(1))
            Myangle2 = Myangle1
            MyangleDegrees = Myangle1 * 180 / Math.PI
            Myangle1 += Math.PI / 2

            ' The label sits at the midpoint of the first segment, moved offset pixels along the
            ' normal and 20 pixels back along the bar.
            Dim Xp1 As Single = (p(0).X + p(1).X) * 0.5 + offset * Math.Cos(Myangle1) - 20 * Math.Cos(Myangle2)
            Dim Yp1 As Single = ((p(0).Y + p(1).Y) * 0.5 + offset * Math.Sin(Myangle1) - 20 * Math.Sin(Myangle2))

            Call RotateStringCentered(g, R3.R.Name, MyangleDegrees, Xp1, Yp1, MyFontMedium, False)
        End Sub
        ''' <summary>
        ''' Exit For labels only the first bottom bar of each segment. Offset -10 puts bottom labels
        ''' on the opposite side of the bar to top labels, which use +10.
        ''' </summary>
        Public Sub DrawBotRebars3Dname(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyBrush As Brush)
            For Each sStrip In SlabStrips
                For Each seg In sStrip.Strips
                    For Each R3 In seg.RPLACEDbot
                        DrawRebar3Dname(R3, g, MyG, Xo, Yo, MyBrush, -10)
                        Exit For
                    Next R3
                Next seg
            Next sStrip
        End Sub
        Public Sub DrawTopRebars3Dname(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyBrush As Brush)
            For Each sStrip In SlabStrips
                For Each seg In sStrip.Strips
                    For Each R3 In seg.RPLACEDtop
                        DrawRebar3Dname(R3, g, MyG, Xo, Yo, MyBrush, 10)
                        Exit For
                    Next R3
                Next seg
            Next sStrip
        End Sub


        ''' <summary>
        ''' OptTensionOnly selects the tension-stage perimeters in orange-red; otherwise the stage
        ''' perimeters are drawn in red. Both use dashed lines.
        ''' </summary>
        Public Sub DrawPunchingShearLines(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyColor As Color, ByRef MyN As Integer, OptTensionOnly As Boolean)

            Dim myPEN As Pen
            If OptTensionOnly Then GoTo TensionOnly

            myPEN = New Pen(Color.Red)
            myPEN.DashStyle = Drawing2D.DashStyle.Dash
            'draws the punching perimeters
            Try
                ' Any exception while reading stage MyN, such as an index past the stored stages,
                ' ends drawing quietly, and the pen is still disposed after the Try.
                With PunchingResults.StageRes(MyN)
                    For Each PSPERS In .Cases 'includes only al perimeters as calculated on top of the piles
                        ' Cases with a null or empty perimeter list are passed over.
                        If Not PSPERS.PERS Is Nothing Then
                            If PSPERS.PERS.Count > 0 Then
                                ' draw next perimeter (if there is any)
                                For Each PER In PSPERS.PERS
                                    DrawLinePath(PER, g, MyG, Xo, Yo, myPEN)
                                Next PER
                            End If
                        End If
                    Next PSPERS
                End With
            Catch ex As Exception
            End Try
            myPEN.Dispose()
            Exit Sub

TensionOnly:

            myPEN = New Pen(Color.OrangeRed)
            myPEN.DashStyle = Drawing2D.DashStyle.Dash
            'draws the punching perimeters
            Try
                With PunchingResults.StageResTension(MyN)
                    For Each PSPERS In .Cases 'includes only al perimeters as calculated on top of the piles
                        If Not PSPERS.PERS Is Nothing Then
                            If PSPERS.PERS.Count > 0 Then
                                ' draw next perimeter (if there is any)
                                For Each PER In PSPERS.PERS
                                    DrawLinePath(PER, g, MyG, Xo, Yo, myPEN)
                                Next PER
                            End If
                        End If
                    Next PSPERS
                End With
            Catch ex As Exception
            End Try
            myPEN.Dispose()
            Exit Sub

        End Sub
        ''' <summary>
        ''' Uses the same flipped-Y mapping as DrawRebar3D. The pen belongs to the caller and is not
        ''' disposed here.
        ''' </summary>
        Public Sub DrawLinePath(ByRef R3 As LinePath, ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPEN As Pen)

            'initiallisation
            If R3.PTS.Count < 1 Then Exit Sub

            Dim p(R3.PTS.Count - 1) As PointF    'Linecoordinates
            For i = 0 To R3.PTS.Count - 1
                p(i).X = Xo + (R3.PTS(i).X - MyG.Xmin) * MyG.ScaleX
                p(i).Y = Yo + (MyG.Ymax - R3.PTS(i).Y) * MyG.ScaleY
            Next i

            Dim myPath As New Drawing2D.GraphicsPath
            myPath.AddLines(p)
            g.DrawPath(MyPEN, myPath)
            myPath.Dispose()
        End Sub
        ''' <summary>
        ''' Slab and reinforcement objects are drawn only when the slab list is not empty, with the
        ''' reinforcement drawn first.
        ''' </summary>
        Public Sub renderSlabGraphics(ByVal currentDS, ByVal currentstg)

            If graphicObjectsSlab.Count > 0 Then
                For i = 0 To graphicsObjectsSlabReinf.Count - 1
                    graphicsObjectsSlabReinf(i).drawWire()
                    graphicsObjectsSlabReinf(i).drawGraphicsOpacity(1)
                Next i

                For i = 0 To graphicObjectsSlab.Count - 1
                    graphicObjectsSlab(i).drawWire()
                    If MOD_3D_Project.DesignSections(currentDS).IsCalculated And Not IsNothing(graphicObjectsSlab(i).texcoords) Then
                        ' The texture coordinate array is enabled only around the textured draw,
                        ' so later untextured draws do not read it.
                        GL.EnableClientState(ArrayCap.TextureCoordArray)
                        graphicObjectsSlab(i).drawGraphicsTexture(1)
                        GL.DisableClientState(ArrayCap.TextureCoordArray)
                    ElseIf ShowTopReinforcementBars Or ShowBottomReinforcementBars Then
                        ' When bars are shown and no result texture applies, the slab is drawn at
                        ' 0.2 opacity so the bars inside stay visible.
                        graphicObjectsSlab(i).drawGraphicsOpacity(0.2)
                    Else
                        graphicObjectsSlab(i).drawGraphicsOpacity(1)
                    End If
                Next i
            End If
            ' For a non-negative stage this holds only when currentstg is a valid index into
            ' SlabResults. A positive SLabFEMresults selects the post-processed result plot;
            ' otherwise the bare mesh is drawn.
            If SlabResults.Count - currentstg > 0 Then
                If ModMain.SLabFEMresults > 0 Then
                    SlabResults(currentstg).renderGraphics_Post()
                Else
                    SlabResults(currentstg).renderGraphics_Mesh()
                End If

            End If
        End Sub
        Public Sub renderSoilFemGraphics(ByVal currentDS)

            If graphicObjects3dSoil.Count <> 0 Then
                For i = 0 To graphicObjects3dSoil.Count - 1
                    graphicObjects3dSoil(i).drawWire()
                    ' In both branches the soil objects are drawn at full opacity; the texture
                    ' coordinate array is turned on only for calculated sections whose objects
                    ' carry texcoords.
                    If MOD_3D_Project.DesignSections(currentDS).IsCalculated And Not IsNothing(graphicObjects3dSoil(i).texcoords) Then
                        GL.EnableClientState(ArrayCap.TextureCoordArray)
                        graphicObjects3dSoil(i).drawGraphicsOpacity(1)
                        GL.DisableClientState(ArrayCap.TextureCoordArray)
                    Else
                        graphicObjects3dSoil(i).drawGraphicsOpacity(1)
                    End If
                Next i

            End If

        End Sub
        ''' <summary>
        ''' Each pile draws itself; renderpilegraphics and drawpilegraphics differ only in which
        ''' pile method they call.
        ''' </summary>
        Public Sub renderpilegraphics()
            For i = 0 To Piles.Count - 1
                Piles(i).MyPile.renderGraphics3D()
            Next i
        End Sub
        Public Sub drawpilegraphics()
            For i = 0 To Piles.Count - 1
                Piles(i).MyPile.drawGraphics3D()
            Next i
        End Sub
        ''' <summary>
        ''' Both slab lists are cleared first, so stale objects from an earlier section or stage are
        ''' never rendered.
        ''' </summary>
        Public Sub updateSlabGraphics(ByVal currentDS, ByVal currentStg, ByVal Lmax, ByVal xmin, ByVal xmax, ByVal ymin, ByVal ymax, ByVal deformscale)
            graphicObjectsSlab.Clear()
            graphicsObjectsSlabReinf.Clear()
            Dim d = MOD_3D_Project.DesignSections(currentDS)
            ' An uncalculated section gets a plain model with zero height and deltas of 1% of the
            ' plan extent; a 10-unit-wide footing gives tmpDx = 0.1. Its reinforcement objects are
            ' then rebuilt and the method returns.
            If Not d.IsCalculated Then
                'create CAD model with the points
                Dim tmpH = 0
                Dim tmpDx = (xmax - xmin) * 0.01
                Dim tmpDy = (ymax - ymin) * 0.01
                Me.update3D(tmpH, tmpDx, tmpDy)
                Me.updateSlabReinGraphics()
                Exit Sub

            End If
            ' On the calculated path, the stage must be a valid index; the post-processed branch
            ' passes a temporary systematicFEMmodel3D and the stage's ShellCoords.
            If SlabResults.Count - currentStg > 0 Then
                If ModMain.SLabFEMresults > 0 Then
                    Dim tempSOILSEM = New systematicFEMmodel3D(0, 0)
                    SlabResults(currentStg).updateGraphics_Post(0, True, tempSOILSEM.DaldadexTodEEPEXslabresults(ModMain.SLabFEMresults), ShellCoords(currentStg), False, 0, tempSOILSEM)
                Else
                    SlabResults(currentStg).updateGraphics_Mesh(0, True)
                End If
            End If

        End Sub
        Public Sub updateSlabReinGraphics()

            ' Only layers switched on are rebuilt, top before bottom, so hidden layers add no
            ' objects.
            If ShowTopReinforcementBars Then
                For Each SL In SlabStrips
                    For Each seg In SL.Strips
                        updateRebarSet3D(seg.RPLACEDtop)
                    Next seg
                Next SL
            End If

            If ShowBottomReinforcementBars Then
                For Each SL In SlabStrips
                    For Each seg In SL.Strips
                        updateRebarSet3D(seg.RPLACEDbot)
                    Next seg
                Next SL
            End If
        End Sub
        Public Sub updateRebarSet3D(ByRef L As List(Of Rebar3D))
            ' Copies each bar's node coordinates into separate X, Y and Z lists, then appends one
            ' new object to graphicsObjectsSlabReinf for that bar.
            For Each s In L

                Dim RB = s.R
                Dim GEN = GeneralInfo()

                Dim tmpcoordsx = New List(Of Double)
                Dim tmpcoordsy = New List(Of Double)
                Dim tmpcoordsz = New List(Of Double)

                For Each coo In s.N
                    tmpcoordsx.Add(coo.X)
                    tmpcoordsy.Add(coo.Y)
                    tmpcoordsz.Add(coo.Z)
                Next coo

                Dim tmpGraphObj = New GraphicsObjectInt

                graphicsObjectsSlabReinf.Add(tmpGraphObj)
            Next s

        End Sub
        Public Sub update3dSOILGraphics(ByVal currentDS, ByVal currentStg, ByVal Lmax, ByVal xmin, ByVal xmax, ByVal ymin, ByVal ymax, ByVal deformscale)
            ' The soil list is cleared every time, so an uncalculated section leaves it empty and
            ' renderSoilFemGraphics draws nothing.
            graphicObjects3dSoil.Clear()

            If MOD_3D_Project.DesignSections(currentDS).IsCalculated Then
                ' The deformed mesh is scaled by deformscale; otherwise the undeformed mesh is
                ' built. Either way one object for stage currentStg is added, from the xg, yg and
                ' zg coordinates.
                If SlabDeformedMeshIsVisible Then
                    graphicObjects3dSoil.Add(soilMeshResults(currentStg).update3dDeform(xg, yg, zg, deformscale))

                Else
                    graphicObjects3dSoil.Add(soilMeshResults(currentStg).update3d(xg, yg, zg))
                End If

            End If
        End Sub
    End Class
End Module
