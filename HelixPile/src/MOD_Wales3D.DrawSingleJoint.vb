' Draws, in GDI+, the plan shape of one hydraulic wale joint plate and its pins, and also gives a
' wale segment's net length between pins, its list of active stages and its planar start and end
' nodes. drawSingleJoint picks a colour and a steel section from curType. It builds model points
' from pBase along azimuth and azimuth + 90, with ssign choosing the side, and converts them with
' getDeepScreenCoord. It then fills and outlines the plate on surf and returns that outline so
' callers can reuse it. GetStartEndNodes takes the segment's ends from a wall segment, fixed or
' variable nodes, or a bracing line. It then may extend the ends, snap them to offset walers and
' shift both by OffsetFromWall, each step reading the nodes the previous step changed.
Imports System.Drawing.Drawing2D
Imports Clipper2Lib
Imports HelixPile.MOD_RC_Slab
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.CompilerServices
Imports Newtonsoft.Json
Imports netDxf
Imports netDxf.Entities
Imports SAP2000v1

Partial Module MOD_Wales3D

    Partial Public Class WaleSegment

        ''' <summary>
        ''' Draws one joint on surf and returns a list that holds the plate outline as one
        ''' GraphicsPath for joint types 0 to 4. The list is empty for any other curJoint.Type, and
        ''' for type 0 when a transverse member (curType 3) is shorter than Linner. Pins and the
        ''' type 0 bottom edges are drawn but not returned. The returned paths are IDisposable and
        ''' the caller owns them.
        ''' </summary>
        Public Function drawSingleJoint(ByVal surf As Drawing.Graphics,
                                        ByRef pBase As CalnotoCad.sVertexType,
                                        ByVal azimuth As Double,
                                        ByVal ssign As Integer,
                                        ByVal curType As Integer,
                                        ByRef wale As MOD_HydraulicWales.HydraulicWale,
                                        ByRef curJoint As MOD_HydraulicWales.JointDimensions,
                                        ByRef hWale As MOD_HydraulicWales.HydraulicWale,
                                        ByVal Xo As Double,
                                        ByVal Yo As Double,
                                        ByRef grSet As MODgraphs.GraphSetting,
                                        ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of Drawing2D.GraphicsPath)
            Dim paths As New List(Of Drawing2D.GraphicsPath)
            Dim myBrush As Drawing.Brush
            Dim myBeam As MOD_SteelBeams.SteelBeam

            ' curType chooses both the fill colour and which section of hWale gives depth D and
            ' flange thickness tf: 1 is HYDout in red, 2 is HYDinn in yellow, 3 is TRANS in
            ' orange, and anything else is MainSection in yellow.
            Select Case curType
                Case 1
                    myBrush = Drawing.Brushes.Red
                    myBeam = hWale.HYDout
                Case 2
                    myBrush = Drawing.Brushes.Yellow
                    myBeam = hWale.HYDinn
                Case 3
                    myBrush = Drawing.Brushes.Orange
                    myBeam = hWale.TRANS
                Case Else
                    myBrush = Drawing.Brushes.Yellow
                    myBeam = hWale.MainSection
            End Select

            ' Only ScaleX is used, to size pins and the joint circle on screen; every point
            ' position goes through getDeepScreenCoord instead.
            Dim sc As Double = grSet.ScaleX
            Dim Linner As Double = curJoint.Linner
            Dim Lbase As Double = curJoint.LbaseFlange
            Dim Louter As Double = curJoint.Louter

            ' PinRadius is already in screen units (scale times half of Dpin times ConvDX), so the
            ' pin ellipses below use it as is. Example: Dpin 40, ConvDX 1 and ScaleX 0.5 give a
            ' radius of 10.
            Dim PinRadius As Double = sc * curJoint.Dpin / 2 * MyI.ConvDX

            ' Section depth and flange thickness are converted with ConvDX, while Linner, Lbase
            ' and Louter above are used as stored in curJoint.
            Dim D = myBeam.D * MyI.ConvDX
            Dim tf = myBeam.tf * MyI.ConvDX

            ' curJoint.Type selects the plate geometry; the cases are not in numeric order and a
            ' type with no case draws nothing.
            Select Case curJoint.Type
                Case 0 ' interno e CCP
                    ' Lpin, the main joint width, sets both the joint circle's radius (w_screen)
                    ' and how far the back points sit on either side of depth D.
                    Dim Lpin = hWale.MainJoint.Width
                    Dim w_screen As Double = sc * Lpin

                    Dim Linn As Double = Lbase
                    Dim Lout As Double = Louter

                    ' For a transverse member the plate is trimmed to hWale.Ltrans. If it is
                    ' shorter than Linner, nothing is drawn; below Lbase both lengths become
                    ' Linner; below Louter only the outer length drops to Lbase; otherwise Lbase
                    ' and Louter stay. Example: Linner 100, Lbase 200, Louter 300 and Ltrans 250
                    ' give Linn 200 and Lout 200.
                    If curType = 3 Then
                        If hWale.Ltrans < Linner Then
                            Return paths
                        Else
                            If hWale.Ltrans < Lbase Then
                                Lout = Linner
                                Linn = Linner
                            Else
                                If hWale.Ltrans < Louter Then
                                    Lout = Lbase
                                End If
                            End If
                        End If
                    End If

                    ' pBasee and pBase0 are the same point, themA_deg from pBase at azimuth + 90
                    ' by D; pBase0 is the centre of both the joint circle and the pin.
                    Dim pBasee As CalnotoCad.sVertexType = pBase.themA_deg(azimuth + 90, D)

                    Dim pBase0 As CalnotoCad.sVertexType = pBase.themA_deg(azimuth + 90, D)
                    Dim pBase0_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBase0, Xo, Yo, grSet)

                    ' pBack_h and pBack_up straddle that centre at D - Lpin and D + Lpin and are
                    ' the two ends of the plate's back.
                    Dim pBack_h As CalnotoCad.sVertexType = pBase.themA_deg(azimuth + 90, D - Lpin)
                    Dim pBack_up As CalnotoCad.sVertexType = pBase.themA_deg(azimuth + 90, D + Lpin)

                    Dim pBack_h_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBack_h, Xo, Yo, grSet)
                    Dim pBack_up_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBack_up, Xo, Yo, grSet)

                    Dim pBack_up_fl As CalnotoCad.sVertexType = pBack_h.themA_deg(azimuth - 90, tf)   ' poiche tf è occupato da altro membro, uso lo spessore della flangia come tf per disegnare le piastre
                    Dim pBack_up_fl_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBack_up_fl, Xo, Yo, grSet)

                    Dim pBack_down_fl As CalnotoCad.sVertexType = pBack_h.themA_deg(azimuth, ssign * Linner)   ' Talloni  esterni lf
                    Dim pBack_down_fl_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBack_down_fl, Xo, Yo, grSet)

                    Dim pBack_down_fl_up As CalnotoCad.sVertexType = pBack_down_fl.themA_deg(azimuth - 90, tf)   ' poiche tf è occupato da altro membro, uso lo spessore della flangia come tf per disegnare le piastre
                    Dim pBack_down_fl_up_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBack_down_fl_up, Xo, Yo, grSet)


                    ' Heel points built from pBack_h always use Linner, while those built from
                    ' pBasee use Linn and Lout, which may have been trimmed above.
                    Dim pBase_inn As CalnotoCad.sVertexType = pBasee.themA_deg(azimuth, ssign * Linn)
                    Dim pBack_down_down_fl As CalnotoCad.sVertexType = pBasee.themA_deg(azimuth, ssign * Lout)   ' Talloni  esterni Lf + tf_long Louter
                    Dim pBase_inn_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBase_inn, Xo, Yo, grSet)
                    Dim pBack_down_down_fl_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBack_down_down_fl, Xo, Yo, grSet)

                    Dim pBase_inn_up As CalnotoCad.sVertexType = pBase_inn.themA_deg(azimuth - 90, tf)
                    Dim pBase_inn_up_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBase_inn_up, Xo, Yo, grSet)

                    Dim pBack_down_down_fl_tf As CalnotoCad.sVertexType = pBack_down_down_fl.themA_deg(azimuth - 90, tf)
                    Dim pBack_down_down_fl_tf_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBack_down_down_fl_tf, Xo, Yo, grSet)

                    Dim pBack_down_down_fl_up As CalnotoCad.sVertexType = pBack_up.themA_deg(azimuth, ssign * Lout)   ' Talloni  esterni Lf + tf_long Louter
                    Dim pBack_down_down_fl_up_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBack_down_down_fl_up, Xo, Yo, grSet)


                    ' rect1 bounds a circle of radius w_screen around the joint centre.
                    Dim rect1 As New RectangleF(CSng(pBase0_screen.x - w_screen), CSng(pBase0_screen.y - w_screen), 2 * w_screen, 2 * w_screen)
                    Dim shape1 As New Drawing2D.GraphicsPath
                    ' Consecutive AddLine calls on an open GraphicsPath are joined end to start,
                    ' so the four calls trace one outline. It runs from pBack_h up by tf, along to
                    ' the Linner heel, across to the Linn point, along to Lout, over to the Lout
                    ' point off pBack_up and back to pBack_up.
                    shape1.AddLine(New PointF(CSng(pBack_h_screen.x), CSng(pBack_h_screen.y)),
                                   New PointF(CSng(pBack_up_fl_screen.x), CSng(pBack_up_fl_screen.y)))
                    shape1.AddLine(New PointF(CSng(pBack_up_fl_screen.x), CSng(pBack_up_fl_screen.y)),
                                   New PointF(CSng(pBack_down_fl_up_screen.x), CSng(pBack_down_fl_up_screen.y)))

                    shape1.AddLine(New PointF(CSng(pBase_inn_up_screen.x), CSng(pBase_inn_up_screen.y)),
                                   New PointF(CSng(pBack_down_down_fl_tf_screen.x), CSng(pBack_down_down_fl_tf_screen.y)))
                    shape1.AddLine(New PointF(CSng(pBack_down_down_fl_up_screen.x), CSng(pBack_down_down_fl_up_screen.y)),
                                   New PointF(CSng(pBack_up_screen.x), CSng(pBack_up_screen.y)))

                    ' shape2 is only stroked. It holds the edges from pBack_h to the Linner heel
                    ' and from the Linn point to the Lout point, joined by the connecting segment,
                    ' and it is disposed here rather than returned.
                    Dim shape2 As New Drawing2D.GraphicsPath
                    shape2.AddLine(New PointF(CSng(pBack_h_screen.x), CSng(pBack_h_screen.y)),
                                   New PointF(CSng(pBack_down_fl_screen.x), CSng(pBack_down_fl_screen.y)))
                    shape2.AddLine(New PointF(CSng(pBase_inn_screen.x), CSng(pBase_inn_screen.y)),
                                   New PointF(CSng(pBack_down_down_fl_screen.x), CSng(pBack_down_down_fl_screen.y)))

                    ' Painting order decides what stays visible: the joint circle first, then the
                    ' plate over it, then the edge lines, and the gray pin last on top.
                    surf.FillEllipse(myBrush, rect1)
                    surf.DrawEllipse(Pens.Black, rect1)

                    surf.FillPath(myBrush, shape1)
                    surf.DrawPath(Pens.Black, shape1)
                    surf.DrawPath(Pens.Black, shape2)
                    shape2.Dispose()
                    ' FillPath closes a figure implicitly but DrawPath does not, so the outline is
                    ' drawn open; CloseFigure comes only afterwards, so the path handed back is
                    ' closed.
                    shape1.CloseFigure()

                    paths.Add(shape1)
                    Dim rectPin As New RectangleF(CSng(pBase0_screen.x - PinRadius), CSng(pBase0_screen.y - PinRadius), 2 * PinRadius, 2 * PinRadius)
                    surf.FillEllipse(Brushes.Gray, rectPin)
                    surf.DrawEllipse(Pens.Black, rectPin)
                Case 1 ' esterna
                    ' p01, at half the depth D, is the pin centre; hLine runs from pBase over the
                    ' full depth D, and the plate edges are offsets of it.
                    Dim p01 = pBase.themA_deg(azimuth + 90, D / 2)
                    Dim pBack_h = pBase.themA_deg(azimuth + 90, D)

                    Dim p01Screen = getDeepScreenCoord(p01, Xo, Yo, grSet)

                    Dim hLine = New CalnotoCad.slineType(pBase, pBack_h, "0", "ByLayer")

                    ' offL0 is hLine shifted by -Lbase * ssign. The inner edge and the outer tab
                    ' are measured from offL0, Linner and Louter further in the ssign direction.
                    ' The tab spans only the middle third (1/3 to 2/3) of the outer line.
                    Dim offL0 = hLine.calcOffset(-Lbase * ssign)
                    Dim offLinn = offL0.calcOffset(Linner * ssign)
                    Dim offLout = offL0.calcOffset(Louter * ssign)
                    Dim pLout1 = offLout.getPointAtDistanceFraction(1 / 3)
                    Dim pLout2 = offLout.getPointAtDistanceFraction(2 / 3)

                    Dim pBase10_screen = getDeepScreenCoord(offL0.vertex(0), Xo, Yo, grSet)
                    Dim pBase11_screen = getDeepScreenCoord(offL0.vertex(1), Xo, Yo, grSet)
                    Dim pBase20_screen = getDeepScreenCoord(offLinn.vertex(0), Xo, Yo, grSet)
                    Dim pBase21_screen = getDeepScreenCoord(offLinn.vertex(1), Xo, Yo, grSet)
                    Dim pLout1_screen = getDeepScreenCoord(pLout1, Xo, Yo, grSet)
                    Dim pLout2_screen = getDeepScreenCoord(pLout2, Xo, Yo, grSet)


                    ' The outline runs along offL0 from end to start, then to the inner line's
                    ' start, through the tab's two points, to the inner line's end and back to
                    ' offL0's end. The last segment therefore closes the figure, and no
                    ' CloseFigure is called before the path is returned.
                    Dim shape10 As New Drawing2D.GraphicsPath
                    shape10.AddLine(New PointF(CSng(pBase11_screen.x), CSng(pBase11_screen.y)),
                                    New PointF(CSng(pBase10_screen.x), CSng(pBase10_screen.y)))

                    shape10.AddLine(New PointF(CSng(pBase20_screen.x), CSng(pBase20_screen.y)),
                                    New PointF(CSng(pLout1_screen.x), CSng(pLout1_screen.y)))
                    shape10.AddLine(New PointF(CSng(pLout2_screen.x), CSng(pLout2_screen.y)),
                                    New PointF(CSng(pBase21_screen.x), CSng(pBase21_screen.y)))

                    shape10.AddLine(New PointF(CSng(pBase21_screen.x), CSng(pBase21_screen.y)),
                                    New PointF(CSng(pBase11_screen.x), CSng(pBase11_screen.y)))

                    surf.FillPath(myBrush, shape10)
                    surf.DrawPath(Pens.Black, shape10)

                    Dim rectPin As New RectangleF(CSng(p01Screen.x - PinRadius), CSng(p01Screen.y - PinRadius), 2 * PinRadius, 2 * PinRadius)
                    surf.FillEllipse(Brushes.Gray, rectPin)
                    surf.DrawEllipse(Pens.Black, rectPin)
                    paths.Add(shape10)


                Case 2 ' Interno angolare a L
                    ' PinRadius is already in screen units, so no further scaling is applied here.
                    Dim PinRadiusScreen As Double = PinRadius

                    Dim pin_offset As Double = curJoint.PinOffset
                    Dim Lpin = hWale.MainJoint.Width

                    ' The weld base p01 at D, p02 at D + Lpin / 2 and p03 at D + Lpin lie on the
                    ' frame line. The two pins sit on either side of p02 along azimuth, pin_offset
                    ' apart in total.
                    Dim p01 = pBase.themA_deg(azimuth + 90, D) ' base finale di saldatura
                    Dim p02 = pBase.themA_deg(azimuth + 90, D + Lpin / 2)
                    Dim p03 = pBase.themA_deg(azimuth + 90, D + Lpin)

                    Dim pBack_h = p02.themA_deg(azimuth, pin_offset / 2)   ' back in direzione della flangia
                    Dim pBack_up = p02.themA_deg(azimuth, -pin_offset / 2)  ' back verso dx

                    Dim pBack_h_screen = getDeepScreenCoord(pBack_h, Xo, Yo, grSet)
                    Dim pBack_up_screen = getDeepScreenCoord(pBack_up, Xo, Yo, grSet)

                    ' Lout is the frame line shifted by Louter; Lout_Linner and LoutLbase step
                    ' back from it by Linner and Lbase. Example with Louter 300, Linner 100 and
                    ' Lbase 200: the inner edge is 200 from the frame at vertex 0 and 100 at
                    ' vertex 1. The plate is thus Linner wide at one end and Lbase wide at the
                    ' other.
                    Dim Lout_Lframe = New CalnotoCad.slineType(p01, p03, "0", "ByLayer")
                    Dim Lout = Lout_Lframe.calcOffset(Louter * ssign)  ' linea esterna 
                    Dim Lout_Linner = Lout.calcOffset(-Linner * ssign)  ' per calcolare lo spessore esterno della flangia esterna del talloone
                    Dim LoutLbase = Lout.calcOffset(-Lbase * ssign)

                    Dim pBack_down_down_fl_up As CalnotoCad.sVertexType = LoutLbase.vertex(0)
                    Dim pBack_down_down_fl_up_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBack_down_down_fl_up, Xo, Yo, grSet)
                    Dim pBack_down_down_fl_dw As CalnotoCad.sVertexType = LoutLbase.vertex(1)
                    Dim pBack_down_down_fl_dw_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBack_down_down_fl_dw, Xo, Yo, grSet)

                    Dim pBack_down_up_fl_up As CalnotoCad.sVertexType = Lout_Linner.vertex(0)
                    Dim pBack_down_up_fl_up_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBack_down_up_fl_up, Xo, Yo, grSet)
                    Dim pBack_down_up_fl_dw As CalnotoCad.sVertexType = Lout_Linner.vertex(1)
                    Dim pBack_down_up_fl_dw_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBack_down_up_fl_dw, Xo, Yo, grSet)

                    Dim pBack_down_up_fl_st As CalnotoCad.sVertexType = Lout.vertex(0)
                    Dim pBack_down_up_fl_st_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBack_down_up_fl_st, Xo, Yo, grSet)

                    Dim pBack_down_up_fl_dw_end As CalnotoCad.sVertexType = Lout.vertex(1)
                    Dim pBack_down_up_fl_dw_end_screen As CalnotoCad.sVertexType = getDeepScreenCoord(pBack_down_up_fl_dw_end, Xo, Yo, grSet)

                    ' The quadrilateral runs from Lout vertex 0 to vertex 1, then to LoutLbase
                    ' vertex 1, then to Lout_Linner vertex 0 and back to Lout vertex 0. DrawPath
                    ' runs before CloseFigure, but the last segment already returns to the start.
                    Dim shape1 As New Drawing2D.GraphicsPath

                    shape1.AddLine(New PointF(CSng(pBack_down_up_fl_st_screen.x), CSng(pBack_down_up_fl_st_screen.y)),
                                   New PointF(CSng(pBack_down_up_fl_dw_end_screen.x), CSng(pBack_down_up_fl_dw_end_screen.y)))
                    shape1.AddLine(New PointF(CSng(pBack_down_down_fl_dw_screen.x), CSng(pBack_down_down_fl_dw_screen.y)),
                                   New PointF(CSng(pBack_down_up_fl_up_screen.x), CSng(pBack_down_up_fl_up_screen.y)))

                    shape1.AddLine(New PointF(CSng(pBack_down_up_fl_up_screen.x), CSng(pBack_down_up_fl_up_screen.y)),
                                   New PointF(CSng(pBack_down_up_fl_st_screen.x), CSng(pBack_down_up_fl_st_screen.y)))
                    surf.FillPath(myBrush, shape1)
                    surf.DrawPath(Pens.Black, shape1)
                    shape1.CloseFigure()

                    paths.Add(shape1)

                    ' Both pins share the same screen radius and are painted after the plate so
                    ' they stay on top.
                    surf.FillEllipse(Brushes.Gray, New RectangleF(CSng(pBack_h_screen.x - PinRadiusScreen), CSng(pBack_h_screen.y - PinRadiusScreen),
                                                                  CSng(2 * PinRadiusScreen), CSng(2 * PinRadiusScreen)))
                    surf.DrawEllipse(Pens.Black, New RectangleF(CSng(pBack_h_screen.x - PinRadiusScreen), CSng(pBack_h_screen.y - PinRadiusScreen),
                                                                CSng(2 * PinRadiusScreen), CSng(2 * PinRadiusScreen)))
                    surf.FillEllipse(Brushes.Gray, New RectangleF(CSng(pBack_up_screen.x - PinRadiusScreen), CSng(pBack_up_screen.y - PinRadiusScreen),
                                                                  CSng(2 * PinRadiusScreen), CSng(2 * PinRadiusScreen)))
                    surf.DrawEllipse(Pens.Black, New RectangleF(CSng(pBack_up_screen.x - PinRadiusScreen), CSng(pBack_up_screen.y - PinRadiusScreen),
                                                                CSng(2 * PinRadiusScreen), CSng(2 * PinRadiusScreen)))

                Case 4 ' esterno normale
                    Dim pin_offset As Double = curJoint.PinOffset   ' distanza vaibile del pin dalla flangia

                    ' Points along azimuth from pBase, each times ssign: pBack_01 at -(Linner -
                    ' pin_offset), pBack_02 at pin_offset, pBase03 at Linner - pin_offset and
                    ' pBase04 at Louter + Linner - pin_offset. Example: Linner 100, pin_offset 30,
                    ' Louter 300 and ssign 1 give -70, 30, 70 and 370.
                    Dim pBack_01 = pBase.themA_deg(azimuth, -(Linner - pin_offset) * ssign)
                    Dim pBack_02 = pBase.themA_deg(azimuth, pin_offset * ssign)


                    Dim pBase03 = pBase.themA_deg(azimuth, (Linner - pin_offset) * ssign)
                    Dim pBase04 = pBase.themA_deg(azimuth, (Louter + (Linner - pin_offset)) * ssign)

                    ' Each point then moves along azimuth + 90 by a negative distance times ssign:
                    ' Lbase at pBack_01 and pBase03, D at pBack_02 and pBase04, and D + Louter for
                    ' the deep corner at pBase03.
                    Dim pBack_01_sw = pBack_01.themA_deg(azimuth + 90, -Lbase * ssign)
                    Dim pBack_02_sw = pBack_02.themA_deg(azimuth + 90, -D * ssign)
                    Dim pBase03_sw = pBase03.themA_deg(azimuth + 90, -(D + Louter) * ssign)
                    Dim pBase03_sw2 = pBase03.themA_deg(azimuth + 90, -Lbase * ssign)
                    Dim pBase04_sw = pBase04.themA_deg(azimuth + 90, -D * ssign)

                    Dim pBack_01_screen = getDeepScreenCoord(pBack_01, Xo, Yo, grSet)
                    Dim pBack_02_screen = getDeepScreenCoord(pBack_02, Xo, Yo, grSet)
                    Dim pBack_02_sw_screen = getDeepScreenCoord(pBack_02_sw, Xo, Yo, grSet)
                    Dim pBase04_screen = getDeepScreenCoord(pBase04_sw, Xo, Yo, grSet)
                    Dim pBase03_screen = getDeepScreenCoord(pBase03_sw, Xo, Yo, grSet)
                    Dim pBase03_screen2 = getDeepScreenCoord(pBase03_sw2, Xo, Yo, grSet)
                    Dim pBack_01_sw_screen = getDeepScreenCoord(pBack_01_sw, Xo, Yo, grSet)

                    ' The outline runs from pBack_01 down by Lbase, across to pBase03 at Lbase,
                    ' down to D + Louter, across to pBase04 at D, back to pBack_02 at D, up to
                    ' pBack_02 and back to pBack_01, ending where it started.
                    Dim shape1 As New Drawing2D.GraphicsPath
                    shape1.AddLine(New PointF(CSng(pBack_01_screen.x), CSng(pBack_01_screen.y)),
                                   New PointF(CSng(pBack_01_sw_screen.x), CSng(pBack_01_sw_screen.y)))
                    shape1.AddLine(New PointF(CSng(pBase03_screen2.x), CSng(pBase03_screen2.y)),
                                   New PointF(CSng(pBase03_screen.x), CSng(pBase03_screen.y)))
                    shape1.AddLine(New PointF(CSng(pBase04_screen.x), CSng(pBase04_screen.y)),
                                   New PointF(CSng(pBack_02_sw_screen.x), CSng(pBack_02_sw_screen.y)))
                    shape1.AddLine(New PointF(CSng(pBack_02_screen.x), CSng(pBack_02_screen.y)),
                                   New PointF(CSng(pBack_01_screen.x), CSng(pBack_01_screen.y)))
                    surf.FillPath(myBrush, shape1)
                    surf.DrawPath(Pens.Black, shape1)

                    shape1.CloseFigure()
                    paths.Add(shape1)

                    ' Unlike the plate points, the pin centre is placed at curJoint.Width along
                    ' azimuth + 90 with no ssign factor.
                    Dim pcenter = pBase.themA_deg(azimuth + 90, curJoint.Width)
                    Dim pc_screen = getDeepScreenCoord(pcenter, Xo, Yo, grSet)

                    surf.FillEllipse(Brushes.Gray, New RectangleF(CSng(pc_screen.x - PinRadius), CSng(pc_screen.y - PinRadius),
                                                                  CSng(2 * PinRadius), CSng(2 * PinRadius)))
                    surf.DrawEllipse(Pens.Black, New RectangleF(CSng(pc_screen.x - PinRadius), CSng(pc_screen.y - PinRadius),
                                                                CSng(2 * PinRadius), CSng(2 * PinRadius)))


                Case 3 'trasversale
                    Dim pin_offset As Double = curJoint.PinOffset   ' distanza vaibile del pin dalla flangia
                    Dim pcenter = pBase.themA_deg(azimuth + 90, curJoint.Width)

                    ' BaseLine runs from pBase for Lbase along azimuth + 90. offL0 shifts it by
                    ' -pin_offset * ssign and offLinn shifts a further Linner, so the plate is a
                    ' rectangle Lbase long and Linner wide.
                    Dim pBase0 As CalnotoCad.sVertexType = pBase.themA_deg(azimuth + 90, Lbase)
                    Dim BaseLine As New CalnotoCad.slineType(pBase, pBase0, "0", "ByLayer")
                    Dim offL0 = BaseLine.calcOffset(-pin_offset * ssign)
                    Dim offLinn = offL0.calcOffset(Linner * ssign)

                    Dim pBase0_screen As CalnotoCad.sVertexType = getDeepScreenCoord(offL0.vertex(0), Xo, Yo, grSet)
                    Dim pBase1_screen As CalnotoCad.sVertexType = getDeepScreenCoord(offL0.vertex(1), Xo, Yo, grSet)
                    Dim pBase2_screen As CalnotoCad.sVertexType = getDeepScreenCoord(offLinn.vertex(0), Xo, Yo, grSet)
                    Dim pBase21_screen As CalnotoCad.sVertexType = getDeepScreenCoord(offLinn.vertex(1), Xo, Yo, grSet)

                    ' The three lines and the connecting segment trace offL0 from start to end,
                    ' offLinn from end to start and back to offL0's start.
                    Dim shape1 As New Drawing2D.GraphicsPath
                    shape1.AddLine(New PointF(CSng(pBase0_screen.x), CSng(pBase0_screen.y)),
                                   New PointF(CSng(pBase1_screen.x), CSng(pBase1_screen.y)))
                    shape1.AddLine(New PointF(CSng(pBase21_screen.x), CSng(pBase21_screen.y)),
                                   New PointF(CSng(pBase2_screen.x), CSng(pBase2_screen.y)))

                    shape1.AddLine(New PointF(CSng(pBase2_screen.x), CSng(pBase2_screen.y)),
                                   New PointF(CSng(pBase0_screen.x), CSng(pBase0_screen.y)))

                    surf.FillPath(myBrush, shape1)
                    surf.DrawPath(Pens.Black, shape1)
                    shape1.CloseFigure()
                    paths.Add(shape1)

                    Dim pcenter_screen = getDeepScreenCoord(pcenter, Xo, Yo, grSet)

                    surf.FillEllipse(Brushes.Gray, New RectangleF(CSng(pcenter_screen.x - PinRadius), CSng(pcenter_screen.y - PinRadius),
                                                                  CSng(2 * PinRadius), CSng(2 * PinRadius)))
                    surf.DrawEllipse(Pens.Black, New RectangleF(CSng(pcenter_screen.x - PinRadius), CSng(pcenter_screen.y - PinRadius),
                                                                CSng(2 * PinRadius), CSng(2 * PinRadius)))
            End Select

            ' Every handled type falls through to here; an unmatched type returns the list still
            ' empty.
            Return paths
        End Function

        ''' <summary>
        ''' Planar length between the nodes that N1 and N2 index in p3.NODES, with Z forced to 0,
        ''' minus the pin offsets at both ends. Example: nodes at (0, 0) and (3000, 4000) with
        ''' offsets of 100 each give 5000 - 200 = 4800. The result is not clamped, so large offsets
        ''' make it negative.
        ''' </summary>
        Public Function HYDwaleSegmentLength(ByRef p3 As Project3D_Deep) As Double

            Dim N1 As NODE = p3.NODES(Me.N1)
            Dim N2 As NODE = p3.NODES(Me.N2)

            Dim p1 As New CalnotoCad.sVertexType(N1.X, N1.Y, 0)
            Dim p2 As New CalnotoCad.sVertexType(N2.X, N2.Y, 0)

            Return p1.distanceToVertex(p2) - LpinOffsetStart - LpinOffsetEnd


        End Function
        ''' <summary>
        ''' Returns, in ascending order, each index k for which IsActive(k) is True. If
        ''' ExtendToNstages is non-zero, the last entry is True and Nstages is past it, the indices
        ''' from last + 1 up to and including Nstages are appended. Example: IsActive {False, True,
        ''' True} with Nstages 5 gives 1, 2, 3, 4, 5; with the last entry False nothing is appended.
        ''' </summary>
        Public Function ReturnListOfActiveStages(Optional ExtendToNstages As Integer = 0, Optional Nstages As Integer = 0) As List(Of Integer)

            Dim len = IsActive.GetUpperBound(0)
            Dim myList As New List(Of Integer)
            For k = 0 To len
                If IsActive(k) Then myList.Add(k)
            Next

            If ExtendToNstages <> 0 Then
                Dim last = IsActive.GetUpperBound(0)

                If IsActive(last) = True And Nstages > last Then
                    Dim newLast = last + 1
                    For k = newLast To Nstages
                        myList.Add(k)
                    Next
                End If
            End If

            Return myList

        End Function
        ''' <summary>
        ''' Returns the start and end nodes as two items. The list is empty only when no bracing
        ''' line matches ConnectedBracingLineTag, and then the wall offset at the end is skipped
        ''' too.
        ''' </summary>
        Public Function GetStartEndNodes(ByRef NN As List(Of NODE),
                                         ByRef NV As List(Of NODE_VAR),
                                         ByRef WP As List(Of WallPerimeter),
                                         ByRef WLS As List(Of WaleSegment),
                                         ByVal ConsiderExtensions As Boolean) As List(Of NODE)


            Dim myRes As New List(Of NODE)
            ' check if it's a wale or a bracing line
            Dim StartNode As NODE
            Dim EndNode As NODE

            If Me.ConnectToBracingLine = False Then

                ' Ends come either from the wall segment WP(WP_Index).SEGS(WS_Index) or from N1
                ' and N2. Each of N1 and N2 indexes NV when its IsVar flag is set and NN
                ' otherwise.
                If UseWallSegment Then
                    StartNode = WP(WP_Index).SEGS(WS_Index).GetStartVertexDX(NN, NV).Clone(False)
                    EndNode = WP(WP_Index).SEGS(WS_Index).GetEndVertexDX(NN, NV).Clone(False)
                Else
                    StartNode = New NODE(False)
                    EndNode = New NODE(False)
                    ' For a variable node only X and Y are copied into a new NODE, so later writes
                    ' never reach the NV entry.
                    If Me.IsVar1 Then
                        StartNode.X = NV(Me.N1).X
                        StartNode.Y = NV(Me.N1).Y
                    Else
                        StartNode = NN(Me.N1).Clone(False)
                    End If

                    If Me.IsVar2 Then
                        EndNode.X = NV(Me.N2).X
                        EndNode.Y = NV(Me.N2).Y
                    Else
                        EndNode = NN(Me.N2).Clone(False)
                    End If
                End If


                ' Ends taken from walls or nodes are put at the segment's own Z; every later step
                ' changes only X and Y.
                StartNode.Z = Z
                EndNode.Z = Z

                ' The start is extended first, and the end extension is then computed from the
                ' already moved start, so swapping these blocks changes the result. The last
                ' Boolean passed to ExtensionToWaler marks the end being extended, and a Nothing
                ' result leaves the node unchanged.
                If ConsiderExtensions Then
                    If Me.ExtendWalerStartType > 0 Then
                        Dim newPP = ExtensionToWaler(StartNode, EndNode, Me.ExtendWalerStartType, Me.ExtendStartToWalerTag, WLS, WP, False, NN, NV)
                        If newPP IsNot Nothing Then
                            StartNode.X = newPP.X
                            StartNode.Y = newPP.Y
                        End If
                    End If

                    If Me.ExtendWalerEndType > 0 Then
                        Dim newPP = ExtensionToWaler(StartNode, EndNode, Me.ExtendWalerEndType, Me.ExtendEndToWalerTag, WLS, WP, True, NN, NV)
                        If newPP IsNot Nothing Then
                            EndNode.X = newPP.X
                            EndNode.Y = newPP.Y
                        End If
                    End If
                End If

                ' Where a connected waler is offset from the wall, that end moves to where the
                ' infinite line through this segment crosses the line through the waler's own
                ' nodes. If LinesInfiniteIntersectWithNodeDef finds no intersection, the end stays
                ' put. Only non-negative waler indices are used.
                If WLS IsNot Nothing Then
                    Dim iw1 = Me.StartWalerIndex
                    If iw1 >= 0 Then
                        If WLS(iw1).OffsetFromWallType > 0 Then
                            Dim NODS = WLS(iw1).GetStartEndNodesNoOffsetFromConnectedWalers(NN, NV, WP, WLS, True)
                            Dim ppInt As New NODE(False)
                            If LinesInfiniteIntersectWithNodeDef(NODS(0), NODS(1), StartNode, EndNode, ppInt) Then
                                StartNode.X = ppInt.X
                                StartNode.Y = ppInt.Y
                            End If
                        End If
                    End If

                    ' Snapping the end uses the start node as it stands after the start snap
                    ' above.
                    Dim iw2 = Me.EndWalerIndex
                    If iw2 >= 0 Then
                        If WLS(iw2).OffsetFromWallType > 0 Then
                            Dim NODS = WLS(iw2).GetStartEndNodesNoOffsetFromConnectedWalers(NN, NV, WP, WLS, True)
                            Dim ppInt As New NODE(False)
                            If LinesInfiniteIntersectWithNodeDef(NODS(0), NODS(1), StartNode, EndNode, ppInt) Then
                                EndNode.X = ppInt.X
                                EndNode.Y = ppInt.Y
                            End If
                        End If
                    End If
                End If


                myRes.Add(StartNode)
                myRes.Add(EndNode)
            Else
                ' For a bracing line, both ends come from FindRealNodeCoordinates at the X of
                ' X_START and of X_END.
                Dim BL = GetBracingLineByTag(Me.ConnectedBracingLineTag, WP)
                If BL IsNot Nothing Then
                    StartNode = BL.FindRealNodeCoordinates(Me.X_START.X, False)
                    EndNode = BL.FindRealNodeCoordinates(Me.X_END.X, False)
                    myRes.Add(StartNode)
                    myRes.Add(EndNode)
                End If

            End If

            ' modified 26.05.10 much better result with automatic offset!
            If Me.OffsetFromWallType > 0 And Me.OffsetFromWall > 0 And myRes.Count = 2 Then
                ' Both ends shift by OffsetFromWall towards the start-to-end angle minus PI / 2,
                ' by the same amount, so the line keeps its direction. Example: a segment along +X
                ' (angle 0) shifts towards angle -PI / 2. This also applies to ends taken from a
                ' bracing line.
                Dim angol = FindAnglefromX(myRes(0), myRes(1))
                Dim angOffset As Double = angol - Math.PI / 2
                OffSetNodeRAD(myRes(0), Me.OffsetFromWall, angOffset, 0)
                OffSetNodeRAD(myRes(1), Me.OffsetFromWall, angOffset, 0)

            End If

            Return myRes
        End Function


    End Class


End Module
