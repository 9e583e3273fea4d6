' Draws the supports and borings of a deep excavation section onto a GDI+ Graphics surface in
' pixels. Model coordinates become pixels by taking the offset from the graph minimum, or from the
' maximum when an axis is reversed, multiplying by the axis scale and adding the origin Xo/Yo.
' DrawRaker builds a strut outline as a GraphicsPath, fills it with a color that
' SupportStressColor can supply, and labels prestress and stress ratios. DrawWaleSupport,
' DrawSoilNails and DrawSoilReinforcements pass each element to that element's own Draw method.
' DrawBoringSection stacks colored layer rectangles with soil names and stage-dependent
' parameters. Routines that create pens, brushes or paths dispose them at the end.
Imports System.Drawing.Drawing2D

Partial Module MOD_DrawDeepEX2D
    Partial Public Class DrawDeepEX2D

        ''' <summary>
        ''' Draws one inclined support for stage MyStage from its head at the wall face to its foot
        ''' Lfree along Angle. For example, Angle 45 and Lfree 10 put the foot about 7.07 back in X
        ''' and 7.07 lower in Z before the mapping to pixels. An active support is filled and
        ''' outlined. An inactive one is a single dashed line. Labels are added after the shape.
        ''' </summary>
        Public Shared Sub DrawRaker(ByRef g As Graphics, ByRef MySP As Support, ByVal MyST As TimberSection, ByVal MyStage As Integer, Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef DS As DesignSection)
            Dim MyP As Drawing2D.GraphicsPath, MyPen As Pen
            Dim SupProfu As Integer, SupProfd As Integer, SupProfu_d As Integer

            Dim MyBrush As SolidBrush
            Dim maxD As Integer, strw As Integer
            Dim xTxT As Single, yTxT As Single
            Dim ScaleX As Double, ScaleY As Double

            ' Defaults for the inactive look, a dim gray dashed pen. BurlyWood is the fill unless
            ' stress colouring replaces it.
            MyPen = New Pen(Color.DimGray)

            MyBrush = New SolidBrush(Color.BurlyWood)

            ScaleX = MyG.ScaleX
            ScaleY = MyG.ScaleY


            ' Divisor that turns the section depth D into a stroke width. It is 12 for unit
            ' systems below mmt and 100 for mmt and above.
            Dim ScaleD As Double = 12.0

            ''''''''''''''''''''''' Is metric

            If DS.ProjectInfo.UnitSystem >= enumUnitSystemGeo.mmt Then
                ScaleD = 100
            End If

            Dim ix As Double
            Dim iy As Double

            Dim XP1 As Double, YP1 As Double, YP0 As Double, YP2 As Integer
            Dim Xsoil As Double, Ysoil2 As Integer

            Dim angle As Double

            Dim MyS As String

            ' When X is reversed, the reference becomes Xmax and ix = -1, so (X - Xmax) * -1 *
            ' ScaleX grows as X falls below Xmax. The Y axis below works the same way.
            If MyG.ReverseX = False Then
                ix = 1
                XP1 = MyG.Xmin

            Else
                ix = -1
                XP1 = MyG.Xmax
            End If

            If MyG.ReverseY = False Then
                iy = 1
                YP0 = MyG.Ymin
            Else
                iy = -1
                YP0 = MyG.Ymax
            End If


            ' The head normally sits at the support's own X. If it is tied to a wale beam, that
            ' beam's tempXface is used instead. Any exception during the lookup leaves Xsoil at
            ' MySP.X.
            Xsoil = MySP.X

            'This is the waler shifted in plan
            Try

                If MySP.WaleBeamIndex >= 0 Then
                    Xsoil = DS.WaleBeams(MySP.WaleBeamIndex).tempXface
                End If
            Catch ex As Exception

            End Try

            ' Pixel position of the head: SupProfu horizontally and Ysoil2 vertically.
            SupProfu = Xo + (Xsoil - XP1) * ix * ScaleX
            Ysoil2 = Yo + (MySP.Z - YP0) * iy * ScaleY

            ' Pixel position of the foot: subtract Lfree·cos(Angle) in X and Lfree·sin(Angle) in Z
            ' in model units, then map to pixels like the head.
            SupProfd = Xo + (Xsoil - MySP.Lfree * Math.Cos(MySP.Angle * Math.PI / 180) - XP1) * ix * ScaleX
            YP2 = Yo + (MySP.Z - MySP.Lfree * Math.Sin(MySP.Angle * Math.PI / 180) - YP0) * iy * ScaleY

            angle = MySP.Angle * Math.PI / 180
            MyP = New Drawing.Drawing2D.GraphicsPath

            ' Half-thickness of the drawn band in pixels, at least 2. For example, D = 24 with
            ' ScaleX = 5 and ScaleD = 12 gives 0.5·24·5/12 = 5.
            strw = Math.Max(2, 0.5 * MyST.D * ScaleX / ScaleD)

            MyPen.Width = strw

            MyPen.Color = Color.DimGray
            MyPen.DashStyle = Drawing2D.DashStyle.Dash

            ' Transparency keeps the RGB and replaces only the alpha with TranLevel.
            If ShowTransparentB = True Then
                MyPen.Color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
                MyBrush.Color = Color.FromArgb(TranLevel, MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)
            End If

            ' An active support is drawn as a closed four-sided band with a thin black solid
            ' outline.
            If MySP.IsActive(MyStage) Then
                MyPen.DashStyle = Drawing2D.DashStyle.Solid

                MyPen.Width = 1
                MyPen.Color = Color.Black

                If ShowTransparentB = True Then
                    MyPen.Color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
                End If

                ' Top-edge values for the shallow-angle branch: strw pixels above the head and the
                ' foot.
                maxD = Ysoil2 - strw
                YP1 = YP2 - strw

                ' For 60 to 120 degrees the band is offset across the strut axis, x by ±strw·sin
                ' and y by ±strw·cos. At 90 degrees with strw 4 this gives a vertical band 8 px
                ' wide. XP1 is reused here as a pixel coordinate, no longer Xmin/Xmax.
                If MySP.Angle >= 60 And MySP.Angle <= 120 Then
                    SupProfu_d = SupProfu + strw * Math.Sin(angle)
                    SupProfu = SupProfu - strw * Math.Sin(angle)
                    XP1 = SupProfd + strw * Math.Sin(angle)
                    SupProfd = SupProfd - strw * Math.Sin(angle)
                    maxD = Ysoil2 + strw * Math.Cos(angle)
                    Ysoil2 = Ysoil2 - strw * Math.Cos(angle)
                    YP1 = YP2 + strw * Math.Cos(angle)
                    YP2 = YP2 - strw * Math.Cos(angle)

                    MyP.AddLine(SupProfu, Ysoil2, SupProfd, YP2)
                    MyP.AddLine(CSng(SupProfd), CSng(YP2), CSng(XP1), CSng(YP1))
                    MyP.AddLine(CSng(XP1), CSng(YP1), CSng(SupProfu_d), CSng(maxD))
                    MyP.AddLine(SupProfu_d, maxD, SupProfu, Ysoil2)
                Else
                    ' At other angles the thickness is measured vertically. The head and foot ends
                    ' are vertical segments 2·strw tall, and SupProfu_d equals the head x for the
                    ' label placement.
                    SupProfu_d = SupProfu
                    MyP.AddLine(CSng(SupProfu), CSng(maxD), CSng(SupProfd), CSng(YP1))
                    MyP.AddLine(SupProfd, YP2 - strw, SupProfd, YP2 + strw)
                    MyP.AddLine(SupProfd, YP2 + strw, SupProfu, Ysoil2 + strw)
                    MyP.AddLine(SupProfu, Ysoil2 + strw, SupProfu, Ysoil2 - strw)
                End If

                ' The STR stress ratio (Type 1) sets the fill color. That same brush also draws
                ' the prestress text below, so the text takes the same color.
                If ShowStressCheckB = True Then
                    MyBrush.Color = SupportStressColor(MySP, MyStage, 1, ResultOptionB)
                End If

                g.FillPath(MyBrush, MyP)
                g.DrawPath(MyPen, MyP)
            End If

            ' An inactive support is only a line along the axis, using the dashed pen of width
            ' strw.
            If MySP.IsActive(MyStage) = False Then
                g.DrawLine(MyPen, SupProfu, Ysoil2, SupProfd, YP2)
            End If

            'd. Stresses
            If MySP.IsPrestressed(MyStage) = True Then 'Prestressed

                ' Prestress is shown per unit spacing, Prestress/S, rounded to 2 decimals. For a
                ' C-shape it is also multiplied by cos(AnglePlane). For example, 100 with S = 2
                ' and AnglePlane 60 gives 25.
                If DS.ShapeType <> enumShapeType.CShape Then
                    MyS = "p " & Math.Round(MySP.Prestress(MyStage) / MySP.S, 2) & MyI.UnitF & "/" & MyI.UnitL
                Else
                    MyS = "p " & Math.Round(Math.Cos(MySP.AnglePlane * Math.PI / 180) * MySP.Prestress(MyStage) / MySP.S, 2) & MyI.UnitF & "/" & MyI.UnitL
                End If


                ' Centres the text roughly on the band's midpoint, taking about 10 px per
                ' character, so Length·5 is half the width.
                xTxT = CSng((SupProfu_d + SupProfd) / 2 - MyS.Length * 5)
                yTxT = CSng((maxD + YP2) / 2 - 6)

                g.DrawString(MyS, MyFont, MyBrush, xTxT, yTxT)
            End If

            Try
                ' STR ratio label, only for an active support with stress checks shown. The flags
                ' are applied in order, so the global envelope overrides the envelope, which
                ' overrides the stage value.
                If MySP.IsActive(MyStage) = True And ShowStressCheckB = True Then
                    MyS = Math.Round(MySP.StressCheckSTR(MyStage), 3)
                    If Show_Envelopes = True Then MyS = Math.Round(MySP.StressCheckMaxSTR, 3)
                    If Show_GlobalEnvelopes = True Then MyS = Math.Round(MySP.StressCheckMaxSTRGlobal, 3)
                    MyS = "STR= " & MyS

                    ' The GEO ratio is appended only for supports connected to a heel block, with
                    ' the same envelope override order.
                    If MySP.IsConnectedToHeelBlock = True Then
                        Dim SGEO As String
                        SGEO = Math.Round(MySP.StressCheckGEO(MyStage), 3)
                        If Show_Envelopes = True Then SGEO = Math.Round(MySP.StressCheckMaxGEO, 3)
                        If Show_GlobalEnvelopes = True Then SGEO = Math.Round(MySP.StressCheckMaxGEOGlobal, 3)
                        MyS = MyS & " GEO=" & SGEO
                    End If

                    'Now maybe I need rotated text to make it nice
                    Dim RootAngle As Double = MySP.Angle * Math.PI / 180.0
                    Dim RotateAngle As Double

                    ' Text angle in screen space: the on-screen slope is tan(Angle)·ScaleY/ScaleX.
                    ' For example, 30 degrees with ScaleY = 2·ScaleX gives atan(0.577·2) ≈ 49.1
                    ' degrees, so the text follows the drawn strut even when the axes are scaled
                    ' differently.
                    RotateAngle = Math.Atan(Math.Sin(RootAngle) * MyG.ScaleY / (Math.Cos(RootAngle) * MyG.ScaleX)) * 180 / Math.PI

                    xTxT = (SupProfu + SupProfd) / 2
                    yTxT = (maxD + YP2) / 2 - strw / 2

                    ' Any exception in this block only skips the ratio label.
                    DrawRotatedText(g, MyS, -RotateAngle, xTxT, yTxT, MyFont, Brushes.Black)

                End If

            Catch ex As Exception

            End Try

            MyP.Dispose()
            MyBrush.Dispose()
            MyPen.Dispose()
        End Sub

        ''' <summary>
        ''' Hands drawing to the wale support object at MySP.Index. Its vertical scale is
        ''' ScaleX·ConvDX rather than MyG.ScaleY, and ScaleY is passed before ScaleX. The
        ''' transparency level passed is ShowTransparentLevel. On any error, control jumps to L0 and
        ''' the sub ends.
        ''' </summary>
        Public Shared Sub DrawWaleSupport(ByRef g As Graphics, ByRef MySP As Support, ByVal MyStage As Integer, Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef DS As DesignSection,
                                    ByRef ShowStressCheckB As Boolean, ByRef ShowSTRmaxB As Boolean, ByRef ShowSTRmaxGlobalB As Boolean, ByRef OptShowAtExactX As Boolean, ByRef P3 As Project3D_Deep)
            On Error GoTo L0

            Dim ScaleX As Double, ScaleY As Double

            ScaleX = MyG.ScaleX
            ScaleY = MyG.ScaleX * MyI.ConvDX

            Dim WaleBeam = WaleSupports(MySP.Index)

            WaleBeam.Draw(g, MySP, MyG, ScaleY, ScaleX, Xo, Yo, P3.WaleSections, DS, MyStage, ShowStressCheckB, ShowSTRmaxB, ShowSTRmaxGlobalB, ShowTransparentB, ShowTransparentLevel, OptShowAtExactX, P3.HydraulicWalers, P3)
L0:
        End Sub

        ''' <summary>
        ''' Picks a stress ratio and maps it through interpolatedColor. Type chooses combined (0),
        ''' STR (1) or GEO (2). StressResultB chooses the stage value (0), the envelope maximum (1)
        ''' or the global maximum (2). Other codes leave SVal at 0. If an exception occurs, the
        ''' default Color.Empty is returned.
        ''' </summary>
        Public Shared Function SupportStressColor(ByRef MySP As Support, ByRef MyN As Integer, ByRef Type As Integer, ByRef StressResultB As Integer) As Color
            'Type =0 standard
            'Type =1 STR
            'Type =2 GEO
            Dim colorS As Color

            Dim SVal As Double

            Try

                Select Case Type
                    Case 0 'All Values
                        Select Case StressResultB
                            Case 0
                                SVal = MySP.StressCheck(MyN)
                            Case 1
                                SVal = MySP.StressCheckMax

                            Case 2
                                SVal = MySP.StressCheckMaxGlobal
                        End Select

                    Case 1 'STR
                        Select Case StressResultB
                            Case 0
                                SVal = MySP.StressCheckSTR(MyN)
                            Case 1
                                SVal = MySP.StressCheckMaxSTR

                            Case 2
                                SVal = MySP.StressCheckMaxSTRGlobal
                        End Select

                    Case 2 'GEO
                        Select Case StressResultB
                            Case 0
                                SVal = MySP.StressCheckGEO(MyN)
                            Case 1
                                SVal = MySP.StressCheckMaxGEO

                            Case 2
                                SVal = MySP.StressCheckMaxGEOGlobal
                        End Select

                End Select


                colorS = interpolatedColor(SVal)


            Catch ex As Exception
            End Try

            Return colorS
        End Function

        ''' <summary>
        ''' Each soil nail draws itself using the tieback definition at its own TiebackIndex. An
        ''' exception stops the loop, so the nails after it are not drawn.
        ''' </summary>
        Public Shared Sub DrawSoilNails(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef g As Graphics, Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef Tiebacks As Tieback(), ByRef BearingPlates As List(Of BearingPlate))
            Dim i As Integer

            If DS.SoilNails.Count <> 0 Then

                Try
                    For i = 0 To DS.SoilNails.Count - 1
                        DS.SoilNails(i).Draw(g, Tiebacks(DS.SoilNails(i).TiebackIndex), MyN, Xo, Yo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, BearingPlates)
                    Next i
                Catch ex As Exception
                End Try

            End If

        End Sub

        ''' <summary>
        ''' Each soil reinforcement draws itself and is always given the first tieback definition,
        ''' P3.Tiebacks(0). An exception ends the loop.
        ''' </summary>
        Public Shared Sub DrawSoilReinforcements(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef g As Graphics, Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef P3 As Project3D_Deep)
            Dim i As Integer

            If DS.SoilReinforcements.Count <> 0 Then

                Try
                    For i = 0 To DS.SoilReinforcements.Count - 1
                        DS.SoilReinforcements(i).Draw(g, P3.Tiebacks(0), MyN, Xo, Yo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, P3)
                    Next i
                Catch ex As Exception
                End Try

            End If

        End Sub

        ''' <summary>
        ''' Draws a boring as a 10 px column of layer rectangles with soil names and, when
        ''' Show_Soil_CF is set, parameters for stage MyN. Layers are indexed from 1 to Nlayers. All
        ''' drawing is inside the ReverseY = True branch; otherwise only the disposal runs.
        ''' </summary>
        Public Shared Sub DrawBoringSection(ByRef g As Graphics, ByRef MyB As Boring, MyG As GraphSetting, Xo As Double, Yo As Double, MyN As Integer, ByRef DS As DesignSection, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font, ByRef MyFontC As Font, ByRef Soils As List(Of Soil))

            Dim MyPen As Pen, j As Integer

            MyPen = New Pen(Color.Black)
            MyPen.Width = 1

            Dim xLw As Integer, ytyp As Integer, maxY As Integer, minY As Integer, HL As Integer, WL As Integer
            Dim MyBrushWhite As SolidBrush, MyBrush As SolidBrush, Mys As String, ScaleY As Double
            Dim Np As Integer, ys As String

            MyBrush = New SolidBrush(Color.Black)
            ' This brush draws all the text, and its color is black.
            MyBrushWhite = New SolidBrush(Color.Black)

            ScaleY = MyG.ScaleY

            Np = MyB.Nlayers

            'a. Layers
            WL = 10

            If MyG.ReverseY = True Then

                ' A layer top at elevation EL maps to Yo + (Ymax - EL)·ScaleY, which grows
                ' downward from Ymax. minY is the pixel row of Ymin, the bottom of the graph.
                maxY = Yo - (MyG.Ymax - MyB.MyLayers(1).EL) * ScaleY
                minY = Math.Abs(MyG.Ymax - MyG.Ymin) * ScaleY + Yo
                xLw = Xo
                Mys = MyB.Name
                ytyp = Yo + (MyG.Ymax - MyB.MyLayers(1).EL) * ScaleY

                ' The boring name goes 15 px above the first layer top and is centred using about
                ' 2.8 px per character.
                g.DrawString(Mys, MyFont, MyBrushWhite, xLw + WL / 2 - Mys.Length * 2.8, ytyp - 15)
                For j = 1 To Np
                    maxY = Yo + (MyG.Ymax - MyB.MyLayers(j).EL) * ScaleY
                    MyBrush.Color = Soils(MyB.MyLayers(j).LayerIndx).Color
                    If ShowTransparentB = True Then MyBrush.Color = Color.FromArgb(TranLevel, MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)

                    If j < Np Then
                        ' Height in pixels down to the next layer top, never negative. A layer
                        ' that crosses Ymin is cut off at Ymin. For example, EL 5, next layer −10,
                        ' Ymin −4 and ScaleY 10 give 90 px instead of 150.
                        HL = Math.Max(0, (MyB.MyLayers(j).EL - MyB.MyLayers(j + 1).EL) * ScaleY)

                        If MyB.MyLayers(j).EL > MyG.Ymin And MyB.MyLayers(j + 1).EL < MyG.Ymin Then
                            HL = Math.Max(0, (MyB.MyLayers(j).EL - MyG.Ymin) * ScaleY)
                        End If
                    Else
                        ' The last layer reaches down to the bottom of the graph.
                        HL = Math.Max(0, (minY - maxY))
                    End If

                    ' Layers whose top lies below Ymin are not drawn at all.
                    If MyB.MyLayers(j).EL >= MyG.Ymin Then
                        g.FillRectangle(MyBrush, xLw, maxY, 10, HL)

                        g.DrawRectangle(MyPen, xLw, maxY, 10, HL)

                        Dim drLB As String = ""
                        ' The drainage tag for cohesive soils comes from stage MyN's analysis
                        ' type. Partially undrained tags every cohesive layer UND. Undrained tags
                        ' only soils flagged IsUndrained.
                        If Soils(MyB.MyLayers(j).LayerIndx).SoilType = enumSoilType.Cohesive Then
                            Select Case DS.Staging(0).S(MyN).UndrainedAnalysis
                                Case enumDesignTypeUndrained.Drained
                                    drLB = " (DR.)"
                                Case enumDesignTypeUndrained.PartiallyUndrained
                                    drLB = " (UND.)"
                                Case enumDesignTypeUndrained.Undrained
                                    drLB = " (DR.)"
                                    If Soils(MyB.MyLayers(j).LayerIndx).IsUndrained = True Then drLB = " (UND.)"

                            End Select

                        End If

                        Mys = Soils(MyB.MyLayers(j).LayerIndx).Name & drLB
                        g.DrawString(Mys, MyFont, MyBrushWhite, xLw + WL / 2 - Mys.Length * 3, maxY + HL / 2 - 4)

                        'Now I have to show the parameters
                        If Show_Soil_CF = True Then
                            ' Defaults for non-cohesive soils. The drained cohesive case replaces
                            ' them with unrounded c and FR, so phi is shown without rounding
                            ' there.
                            Dim Lc As Double, Lfi As Double
                            Lc = Math.Round(Soils(MyB.MyLayers(j).LayerIndx).c, 0)
                            Lfi = Math.Round(Soils(MyB.MyLayers(j).LayerIndx).FR, 2)
                            Dim stringC As String = "c= "

                            If Soils(MyB.MyLayers(j).LayerIndx).SoilType = enumSoilType.Cohesive Then
                                ' Drained shows c' and phi. Partially undrained shows Su with phi
                                ' 0. Undrained shows Su with phi 0 for soils flagged undrained,
                                ' and c' and phi for the others.
                                Select Case DS.Staging(0).S(MyN).UndrainedAnalysis
                                    Case enumDesignTypeUndrained.Drained
                                        stringC = "c'= "
                                        Lc = Soils(MyB.MyLayers(j).LayerIndx).c
                                        Lfi = Soils(MyB.MyLayers(j).LayerIndx).FR
                                    Case enumDesignTypeUndrained.PartiallyUndrained
                                        stringC = "Su="
                                        Lc = Soils(MyB.MyLayers(j).LayerIndx).Su
                                        Lfi = 0
                                    Case enumDesignTypeUndrained.Undrained
                                        If Soils(MyB.MyLayers(j).LayerIndx).IsUndrained = True Then
                                            stringC = "Su"
                                            Lc = Soils(MyB.MyLayers(j).LayerIndx).Su
                                            Lfi = 0
                                        Else
                                            stringC = "c'= "
                                        End If
                                End Select

                            End If

                            Mys = "γ= " & Math.Round(Soils(MyB.MyLayers(j).LayerIndx).gt, 3) & " " & DS.ProjectInfo.UnitDS & ", " & stringC & Math.Round(Lc, 0) & " " & DS.ProjectInfo.UnitC
                            ' Language 1 labels the angle unit "grad", and every other language
                            ' uses "deg".
                            If LangNumber <> 1 Then
                                Mys = Mys & ", ɸ'= " & Lfi & " deg"
                            Else
                                Mys = Mys & ", ɸ'= " & Lfi & " grad"
                            End If

                            g.DrawString(Mys, MyFontC, MyBrushWhite, xLw + WL / 2 - Mys.Length * 2.5, maxY + 10 + HL / 2 - 4)

                            ' With springs in use, a second line shows the stiffness for the soil
                            ' model. Models not listed leave a blank string. It is placed one font
                            ' size plus 4 px below the first line.
                            If Show_Soil_CF And DS.UseSprings Then
                                ys = " "

                                Select Case Soils(MyB.MyLayers(j).LayerIndx).Model
                                    Case enumSoilModel.Elasticity
                                        ys = "E= " & Math.Round(Soils(MyB.MyLayers(j).LayerIndx).E, 0) & " " & DS.ProjectInfo.UnitS & ", rEur= " & Math.Round(Soils(MyB.MyLayers(j).LayerIndx).rEur, 1)
                                    Case enumSoilModel.Mindlin
                                        ys = "E= " & Math.Round(Soils(MyB.MyLayers(j).LayerIndx).E, 0) & " " & DS.ProjectInfo.UnitS & ", rEur=" & Math.Round(Soils(MyB.MyLayers(j).LayerIndx).rEur, 1) & " e= " & Math.Round(Soils(MyB.MyLayers(j).LayerIndx).m, 3)
                                    Case enumSoilModel.Terzaghi
                                        ys = "kvc= " & Math.Round(Soils(MyB.MyLayers(j).LayerIndx).f, 0) & " " & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & "3, rkur= " & Math.Round(Soils(MyB.MyLayers(j).LayerIndx).rkur, 1)
                                    Case enumSoilModel.SoilConstants
                                        ys = "Eu= " & Math.Round(Soils(MyB.MyLayers(j).LayerIndx).Eu, 0) & " " & DS.ProjectInfo.UnitS
                                End Select

                                g.DrawString(ys, MyFontC, MyBrushWhite, xLw + WL / 2 - ys.Length * 2.5, maxY + 10 + HL / 2 - 4 + MyFontC.Size + 4)
                            End If

                            'Try to find the changed values for this stage
                            Try
                                ' Soil property changes for this stage are drawn 100 px right of
                                ' the column at the layer top. An exception skips only this text.
                                Mys = RETURN_SoilChangeString(DS.Soil_Changes, MyB.MyLayers(j).LayerIndx, MyN, DS.ProjectInfo.UnitSystem, Soils, j, MyB, DS.ProjectInfo)
                                If Mys <> "" Then
                                    g.DrawString(Mys, MyFontC, MyBrushWhite, xLw + 100, maxY + 2)
                                End If
                            Catch ex As Exception

                            End Try

                        End If
                    End If
                Next j
            End If

            MyBrush.Dispose()
            MyBrushWhite.Dispose()
            MyPen.Dispose()
        End Sub

    End Class

End Module
