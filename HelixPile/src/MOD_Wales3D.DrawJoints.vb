' Works out where the joints between a wale segment's hydraulic components fall along its length,
' and draws each joint in plan on a GDI+ surface. getJoints walks HYDcomponents, adding up lengths
' from a pin offset, and records the component type on each side of every joint. drawJoints uses
' those parallel lists to choose joint dimensions and colours from HydraulicWalers(WL_Index). It
' builds each half-joint shape in world coordinates along the wale line, then maps every point
' through getDeepScreenCoord. Every filled outline is also returned as a GraphicsPath, and
' IsAtJoint tests a position against the joint list within a tolerance.
Imports HelixPile.MODprojectInfo
Imports HelixPile.FOLDprojects
Imports HelixPile.MOD_HydraulicWales
Imports HelixPile.MOD_NodeClass
Imports HelixPile.MOD_3D_Project
Imports HelixPile.EXCav3D



Partial Module MOD_Wales3D


    Partial Public Class WaleSegment

        ''' <summary>
        ''' Returns joint positions measured from the segment start, each offset by pinOffset. For
        ''' example, pinOffset 0.5 with component lengths 3, 4 and 2, including outer joints, gives
        ''' 0.5, 3.5, 7.5 and 9.5. When both lists are given, they are filled so that entry i
        ''' describes the component types just before and just after joint i.
        ''' </summary>
        Public Function getJoints(pinOffset As Double, flagIncludeOuterJoints As Boolean, ByRef refListTypeBefore As List(Of Integer), ByRef refListTypeAfter As List(Of Integer)) As List(Of Double)
            Dim AdddTypeInfoList As Boolean

            ' The type lists are filled only when both are supplied; if either is Nothing, neither
            ' is cleared or filled. Clearing keeps their indices aligned with LJ.
            If IsNothing(refListTypeBefore) Or IsNothing(refListTypeAfter) Then
                AdddTypeInfoList = False
            Else
                AdddTypeInfoList = True
                refListTypeBefore.Clear()
                refListTypeAfter.Clear()
            End If

            Dim LJ As New List(Of Double)
            Dim xTemp As Double = pinOffset

            ' With zero or one component there is no joint, so an empty list is returned, even
            ' when outer joints are requested.
            If HYDcomponents.Count > 1 Then

                If flagIncludeOuterJoints Then
                    LJ.Add(xTemp)

                    If AdddTypeInfoList Then
                        ' -1 marks that no component lies before the first outer joint; drawJoints
                        ' uses that marker to skip that side.
                        refListTypeBefore.Add(-1)
                        refListTypeAfter.Add(HYDcomponents(0).getTypeAtStartEnd(0))
                    End If

                End If

                xTemp += HYDcomponents(0).Length

            Else

                Return LJ

            End If

            ' Interior joint i sits where component i-1 ends, so it gets the end type of component
            ' i-1 and the start type of component i.
            For i As Integer = 1 To HYDcomponents.Count - 1
                LJ.Add(xTemp)
                xTemp += HYDcomponents(i).Length

                If AdddTypeInfoList Then
                    refListTypeBefore.Add(HYDcomponents(i - 1).getTypeAtStartEnd(1))
                    refListTypeAfter.Add(HYDcomponents(i).getTypeAtStartEnd(0))
                End If

            Next

            ' The closing outer joint lies at pinOffset plus the total length, with -1 marking no
            ' component after it. The example above yields before-types [-1, end0, end1, end2] and
            ' after-types [start0, start1, start2, -1].
            If flagIncludeOuterJoints Then
                LJ.Add(xTemp)

                If AdddTypeInfoList Then
                    refListTypeBefore.Add(HYDcomponents(HYDcomponents.Count - 1).getTypeAtStartEnd(1))
                    refListTypeAfter.Add(-1)
                End If

            End If

            Return LJ

        End Function

        ''' <summary>
        ''' The band around each joint is inclusive. With LJ = {3.5} and Ltol = 0.01, x = 3.505
        ''' matches. When the list is empty or nothing matches, the function ends without a Return
        ''' and so yields the Boolean default, False.
        ''' </summary>
        Public Function IsAtJoint(ByVal LJ As List(Of Double), ByRef xTemp As Double, ByRef Ltol As Double) As Boolean

            If LJ.Count > 0 Then
                For j = 0 To LJ.Count - 1
                    If xTemp >= LJ(j) - Ltol And xTemp <= LJ(j) + Ltol Then
                        Return True
                    End If
                Next
            End If

        End Function

        ''' <summary>
        ''' Maps world x,y into screen pixels with origin Xo,Yo. With Xmin 0, ScaleX 10 and Xo 50, x
        ''' = 2 gives 70. The y axis is flipped: with Ymax 5, ScaleY 10 and Yo 20, y = 3 gives 20 -
        ''' (-2)*10 = 40, so lower world y is drawn further down.
        ''' </summary>
        Public Function getDeepScreenCoord(ByVal x As Double, ByVal y As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef grSet As MODgraphs.GraphSetting) As CalnotoCad.sVertexType

            Dim ret As New CalnotoCad.sVertexType

            ret.x = (Xo) + (x - grSet.Xmin) * (grSet.ScaleX)
            ret.y = (Yo) - (y - grSet.Ymax) * (grSet.ScaleY)

            Return ret

        End Function

        ''' <summary>
        ''' Vertex overload; the vertex's z is ignored.
        ''' </summary>
        Public Function getDeepScreenCoord(ByRef pnt As CalnotoCad.sVertexType, ByVal Xo As Double, ByVal Yo As Double, ByRef grSet As MODgraphs.GraphSetting) As CalnotoCad.sVertexType

            Return getDeepScreenCoord(pnt.x, pnt.y, Xo, Yo, grSet)

        End Function

        ''' <summary>
        ''' Node overload; only the node's X and Y are used.
        ''' </summary>
        Public Function getDeepScreenCoord(ByRef nod As NODE, ByVal Xo As Double, ByVal Yo As Double, ByRef grSet As MODgraphs.GraphSetting) As CalnotoCad.sVertexType

            Return getDeepScreenCoord(nod.X, nod.Y, Xo, Yo, grSet)

        End Function

        ''' <summary>
        ''' Looks up the start and end nodes in P3.NODES by N1 and N2, and passes the project's wale
        ''' list and general info to the full overload.
        ''' </summary>
        Public Function drawJoints(ByVal surf As System.Drawing.Graphics, ByRef wale As HydraulicWale, _
                                   ByVal Xo As Double, ByVal Yo As Double, _
                                   ByRef grSet As MODgraphs.GraphSetting,
                                   ByRef P3 As Project3D_Deep) As List(Of System.Drawing.Drawing2D.GraphicsPath)

            Return drawJoints(surf, wale, Xo, Yo, grSet, P3.NODES(N1), P3.NODES(N2), P3.HydraulicWalers, P3.GeneralInfo)

        End Function

        Public Function drawJoints(ByVal surf As System.Drawing.Graphics, ByRef wale As HydraulicWale,
                   ByVal Xo As Double, ByVal Yo As Double,
                   ByRef grSet As MODgraphs.GraphSetting,
                   ByRef nodeStart As NODE, ByRef nodeEnd As NODE, ByRef HydraulicWalers As List(Of HydraulicWale), ByRef MyI As ProjectInformation) As List(Of System.Drawing.Drawing2D.GraphicsPath)

            ' Collects one path per drawn joint half. The paths are not disposed here, so the
            ' caller owns them.
            Dim JTpath As New List(Of System.Drawing.Drawing2D.GraphicsPath)

            Dim ListTypeBefore As New List(Of Integer)
            Dim ListTypeAfter As New List(Of Integer)
            ' Outer joints are included, so two or more components give Count+1 joints and the
            ' first and last joints are always distinct. A single component gives an empty list,
            ' nothing is drawn and an empty result is returned.
            Dim lj As List(Of Double) = getJoints(LpinOffsetStart, True, ListTypeBefore, ListTypeAfter)


            ' ScaleX alone sizes shapes computed directly in pixels (pin radius PD, circle Bja).
            ' All other geometry is scaled inside getDeepScreenCoord.
            Dim scal As Double = grSet.ScaleX
            Dim Pstart As New CalnotoCad.sVertexType(nodeStart.X, nodeStart.Y, nodeStart.Z)
            Dim PEnd As New CalnotoCad.sVertexType(nodeEnd.X, nodeEnd.Y, nodeEnd.Z)

            ' wAngle is the wale direction. themA_deg(wAngle, d) steps along the wale and
            ' themA_deg(wAngle + 90, d) steps across it.
            Dim wAngle As Double = Pstart.ThemBproper(PEnd).getAngleDeg

            ' All joint dimensions and member sections below come from this entry of
            ' HydraulicWalers.
            Dim WL As HydraulicWale = HydraulicWalers(WL_Index)

            For i = 0 To lj.Count - 1
                Dim xj As Double = lj(i)

                Dim JD As JointDimensions
                ' The first joint uses StartJoint. The last uses EndJoint only when the wale
                ' offers an end type and this segment is not set to use the main type. Every other
                ' joint uses MainJoint.
                If i = 0 Then
                    JD = WL.StartJoint
                Else
                    If i = lj.Count - 1 Then
                        If WL.EndJointTypeOptionAvailable = True And Me.EndJointUseMainType = False Then
                            JD = WL.EndJoint
                        Else
                            JD = WL.MainJoint
                        End If
                    Else
                        JD = WL.MainJoint
                    End If

                End If


                Dim Lin As Double = JD.Linner 'Proiezione in pianta Lin = Lyin/Math.Sin(Al)
                Dim Lf As Double = JD.LbaseFlange 'Lyf/Math.Sin(Al)= LbaseFlange
                Dim Lo As Double = JD.Louter

                ' Pin radius in screen units. It is used as the half width of the pin circle, so the
                ' circle is 2 * PD = Dpin across.
                Dim PD As Double = scal * JD.Dpin / 2 * MyI.ConvDX 'OK

                ' j = -1 draws the half of the joint on the component before it, and j = +1 the
                ' half on the component after it. j also signs every along-wale offset, so the two
                ' halves mirror each other.
                For j = -1 To 1 Step 2

                    Dim tmpMember As SteelBeam
                    Dim tmpBrush As Brush
                    Dim tmpJoint As Integer

                    If j = -1 Then
                        ' The -1 markers from getJoints skip the missing side at the first and
                        ' last joints.
                        If ListTypeBefore(i) = -1 Then Continue For
                        tmpJoint = ListTypeBefore(i)
                    Else
                        If ListTypeAfter(i) = -1 Then Continue For
                        tmpJoint = ListTypeAfter(i)
                    End If

                    ' The component type picks the fill colour and the section whose depth and
                    ' flange thickness size the shape. Any type other than 1, 2 or 3 falls back to
                    ' the main section.
                    Select Case tmpJoint
                        Case 1
                            tmpBrush = Brushes.Red
                            tmpMember = WL.HYDout
                        Case 2
                            tmpBrush = Brushes.Yellow
                            tmpMember = WL.HYDinn
                        Case 3
                            tmpBrush = Brushes.Orange
                            tmpMember = WL.TRANS
                        Case Else
                            tmpBrush = Brushes.Yellow
                            tmpMember = WL.MainSection
                    End Select

                    ' BHC and t are in world units after ConvDX; they are scaled only when points
                    ' go through getDeepScreenCoord.
                    Dim BHC As Double = tmpMember.D * MyI.ConvDX 'OK
                    Dim t As Double = tmpMember.tf * MyI.ConvDX

                    ' Pr is the joint's point on the wale line, xj along it from Pstart.
                    Dim Pr As CalnotoCad.sVertexType = Pstart.themA_deg(wAngle, xj) 'questo serve per la traccia della trave 'OK

                    '--------------------------------------------------------------------------------------------------
                    Select Case JD.Type
                        ' Rectangular joint: a circle of radius Bj round the joint point, a filled
                        ' plate outline, and a thinner stroke-only skeleton.
                        Case 0 'typ = 0 'RECTANGULAR
                            'plot joint region
                            '---------------------------------------

                            Dim Bj As Double = WL.MainJoint.Width
                            ' Bja is the circle radius in pixels, applied directly around pJoint.
                            Dim Bja As Double = scal * Bj


                            Dim xja, xjb As Double
                            If j = -1 Then
                                If i = 0 Then 'prima giunzione
                                    xjb = 0
                                Else
                                    xjb = lj(i - 1)
                                End If
                                xja = xj
                            Else
                                xja = xj
                                If i = lj.Count - 1 Then
                                    xjb = 0
                                Else
                                    xjb = lj(i + 1)
                                End If

                            End If

                            ' cllj1 and cllj2 are the along-wale reaches of the plate's inner and
                            ' outer edges; by default they are the base flange and outer lengths.
                            Dim cllj1 As Double
                            Dim cllj2 As Double

                            cllj1 = Lf
                            cllj2 = Lo

                            ' On a transition member the reaches are cut to fit Ltrans. With Lin
                            ' 0.2, Lf 0.5, Lo 0.8 and Ltrans 0.4, both become 0.2. With Ltrans 0.6
                            ' only cllj2 drops to 0.5. With Ltrans below 0.2 this side is not
                            ' drawn at all, pin included.
                            If tmpJoint = 3 Then
                                If WL.Ltrans < Lin Then

                                    Continue For
                                ElseIf WL.Ltrans < Lf Then
                                    cllj2 = Lin
                                    cllj1 = Lin

                                ElseIf WL.Ltrans < Lo Then

                                    cllj2 = Lf
                                Else

                                End If
                            End If

                            Dim BH As Double = BHC
                            Dim cG As CalnotoCad.sVertexType

                            ' cG is the point across the wale at the member depth BH; the plate's
                            ' edges are measured along the wale from it.
                            cG = Pr.themA_deg(wAngle + 90, BH)

                            'traccia nel dinamico
                            Dim pJoint, pA1, pA2, pB1, pB2, pB3, pJointC, pJointE, pC1, pC2, pX3 As CalnotoCad.sVertexType
                            Dim pT1 As CalnotoCad.sVertexType

                            Dim pD1 As CalnotoCad.sVertexType
                            Dim pD2 As CalnotoCad.sVertexType

                            pT1 = Pr.themA_deg(wAngle + 90, BH)
                            pJoint = getDeepScreenCoord(pT1, Xo, Yo, grSet)
                            ' pD1 and pD2 lie Bj either side of the depth line across the wale;
                            ' they become the plate's two corners at the joint.
                            pD1 = Pr.themA_deg(wAngle + 90, BH - Bj)
                            pD2 = Pr.themA_deg(wAngle + 90, BH + Bj)

                            ' canonical A
                            pA1 = getDeepScreenCoord(pD1, Xo, Yo, grSet)
                            pA2 = getDeepScreenCoord(pD2, Xo, Yo, grSet)

                            ' canonical B
                            pT1 = pD1.themA_deg(wAngle - 90, t)
                            pB1 = getDeepScreenCoord(pT1, Xo, Yo, grSet)

                            Dim pD3 As CalnotoCad.sVertexType
                            ' pD3 is pD1 moved Lin along the wale toward side j.
                            pD3 = pD1.themA_deg(wAngle, j * Lin)
                            pB2 = getDeepScreenCoord(pD3, Xo, Yo, grSet)
                            pT1 = pD3.themA_deg(wAngle - 90, t)
                            pB3 = getDeepScreenCoord(pT1, Xo, Yo, grSet)

                            ' canonical C
                            Dim LpuntaC As CalnotoCad.sVertexType = cG.themA_deg(wAngle, j * cllj1)

                            ' LpuntaC and LpuntaE lie on the depth line at cllj1 and cllj2 toward
                            ' side j. pC1 and pC2 are the same points moved in by t.
                            Dim LpuntaE As CalnotoCad.sVertexType = cG.themA_deg(wAngle, j * cllj2)

                            pJointC = getDeepScreenCoord(LpuntaC, Xo, Yo, grSet)
                            pJointE = getDeepScreenCoord(LpuntaE, Xo, Yo, grSet)

                            pT1 = LpuntaC.themA_deg(wAngle - 90, t)
                            pC1 = getDeepScreenCoord(pT1, Xo, Yo, grSet)

                            pT1 = LpuntaE.themA_deg(wAngle - 90, t)
                            pC2 = getDeepScreenCoord(pT1, Xo, Yo, grSet)

                            ' scheletro
                            pT1 = pD2.themA_deg(wAngle, j * cllj2)
                            pX3 = getDeepScreenCoord(pT1, Xo, Yo, grSet)


                            ' r is centred on pT1's screen point, which at this stage is the depth
                            ' point cG, not the wale line.
                            Dim r As New RectangleF(pJoint.x - Bja, pJoint.y - Bja, Bja * 2, Bja * 2)

                            ' Consecutive AddLine calls join into one figure, so the outline runs
                            ' pA1, pB1, pB3, pC1, pC2, pX3, pA2 even where segment ends do not
                            ' meet.
                            Dim HybridG1 = New Drawing2D.GraphicsPath
                            HybridG1.AddLine(New PointF(pA1.x, pA1.y), New PointF(pB1.x, pB1.y))
                            HybridG1.AddLine(New PointF(pB1.x, pB1.y), New PointF(pB3.x, pB3.y))
                            HybridG1.AddLine(New PointF(pC1.x, pC1.y), New PointF(pC2.x, pC2.y))
                            HybridG1.AddLine(New PointF(pX3.x, pX3.y), New PointF(pA2.x, pA2.y))

                            ' The second path is only stroked, as the connected line pA1, pB2,
                            ' pJointC, pJointE, and is disposed at once.
                            Dim HybridG2 = New Drawing2D.GraphicsPath
                            HybridG2.AddLine(New PointF(pA1.x, pA1.y), New PointF(pB2.x, pB2.y))
                            HybridG2.AddLine(New PointF(pJointC.x, pJointC.y), New PointF(pJointE.x, pJointE.y))

                            surf.FillEllipse(tmpBrush, r)
                            surf.DrawEllipse(Pens.Black, r)

                            surf.FillPath(tmpBrush, HybridG1)
                            surf.DrawPath(Pens.Black, HybridG1) 'la sagoma amarilo
                            surf.DrawPath(Pens.Black, HybridG2) 'la sagoma gialla
                            HybridG2.Dispose()

                            ' The figure is closed only after stroking, so the drawn outline stays
                            ' open between pA2 and pA1, while the returned path is closed.
                            HybridG1.CloseFigure() 'la sagoma amarilo

                            JTpath.Add(HybridG1)

                            'pJoint
                            If j = 1 Or ListTypeAfter(i) = -1 Then
                                ' This condition draws the pin once per joint: on the after half,
                                ' or on the before half of the last joint, which has no after
                                ' half. Drawn last, it sits on top of the plate.
                                surf.FillEllipse(Brushes.Gray, New RectangleF(pJoint.x - PD, pJoint.y - PD, PD * 2, PD * 2))
                                surf.DrawEllipse(Pens.Black, New RectangleF(pJoint.x - PD, pJoint.y - PD, PD * 2, PD * 2))
                            End If
                            '-------------------------------------------------




                        Case 1 'typ = 1 'TRAPEZIO base maggiore impostabile

                            ' Trapezoid joint: G1 is the pin centre at half the member depth, and
                            ' G2 ends a line across the wale at the full depth.
                            Dim G1 = Pr.themA_deg(wAngle + 90, BHC / 2)
                            Dim G2 = Pr.themA_deg(wAngle + 90, BHC)

                            Dim NodeCalnoto As CalnotoCad.sVertexType = getDeepScreenCoord(G1, Xo, Yo, grSet)

                            Dim dieci As New CalnotoCad.slineType(Pr, G2, "0", "ByLayer")
                            ' dieci3 is the line from Pr to G2 shifted by the base-flange length.
                            ' dieci2 and dieci4 are shifted on from dieci3 by Lin and Lo, all
                            ' signed by j.
                            Dim dieci3 As CalnotoCad.slineType = dieci.calcOffset(-Lf * j)
                            Dim dieci2 As CalnotoCad.slineType = dieci3.calcOffset(Lin * j)
                            Dim dieci4 As CalnotoCad.slineType = dieci3.calcOffset(Lo * j)

                            ' d and e mark the middle third of dieci4, which forms the narrower
                            ' parallel side of the trapezoid.
                            Dim d As CalnotoCad.sVertexType = dieci4.getPointAtDistanceFraction(1 / 3)
                            Dim e As CalnotoCad.sVertexType = dieci4.getPointAtDistanceFraction(1 / 3 * 2)

                            Dim d0 As CalnotoCad.sVertexType = getDeepScreenCoord(dieci3.vertex(0), Xo, Yo, grSet)
                            Dim d1 As CalnotoCad.sVertexType = getDeepScreenCoord(dieci3.vertex(1), Xo, Yo, grSet)


                            Dim A0 As CalnotoCad.sVertexType = getDeepScreenCoord(dieci2.vertex(0), Xo, Yo, grSet)
                            Dim A1 As CalnotoCad.sVertexType = getDeepScreenCoord(dieci2.vertex(1), Xo, Yo, grSet)
                            Dim p1 As CalnotoCad.sVertexType = getDeepScreenCoord(d, Xo, Yo, grSet)

                            Dim p2 As CalnotoCad.sVertexType = getDeepScreenCoord(e, Xo, Yo, grSet)
                            Dim jointPath As New Drawing2D.GraphicsPath
                            ' The outline runs d1, d0, A0, p1, p2, A1 and back to d1, so the last
                            ' segment closes the shape without a CloseFigure call.
                            jointPath.AddLine(New PointF(d1.x, d1.y), New PointF(d0.x, d0.y))

                            jointPath.AddLine(New PointF(A0.x, A0.y), New PointF(p1.x, p1.y))

                            jointPath.AddLine(New PointF(p2.x, p2.y), New PointF(A1.x, A1.y))

                            jointPath.AddLine(New PointF(A1.x, A1.y), New PointF(d1.x, d1.y))

                            surf.FillPath(tmpBrush, jointPath)

                            surf.DrawPath(Pens.Black, jointPath)

                            ' Here the pin is drawn for each half that is drawn, so an inner joint
                            ' gets it twice at the same place.
                            surf.FillEllipse(Brushes.Gray, New RectangleF(NodeCalnoto.x - PD, NodeCalnoto.y - PD, _
                                                                          PD * 2, PD * 2))
                            surf.DrawEllipse(Pens.Black, New RectangleF(NodeCalnoto.x - PD, NodeCalnoto.y - PD, _
                                                                          PD * 2, PD * 2))

                            JTpath.Add(jointPath)


                        ' Two-pin joint: a band Bj wide starting at the member depth, with two
                        ' pins ds apart along the wale on the band's centre line.
                        Case 2 'typ = 2 

                            Dim ds As Double
                            ds = JD.PinOffset
                            Dim Bj = WL.MainJoint.Width
                            Dim G1 = Pr.themA_deg(wAngle + 90, BHC)
                            Dim G2 = Pr.themA_deg(wAngle + 90, BHC + Bj / 2)
                            Dim G3 = Pr.themA_deg(wAngle + 90, BHC + Bj)

                            ' CP and Cf lie ds/2 on either side of the band centre G2 along the
                            ' wale; with ds 0.3 they are 0.15 each way.
                            Dim cb As CalnotoCad.sVertexType = G2.themA_deg(wAngle, ds / 2)
                            Dim c As CalnotoCad.sVertexType = G2.themA_deg(wAngle, -ds / 2)
                            Dim CP As CalnotoCad.sVertexType = getDeepScreenCoord(cb, Xo, Yo, grSet)
                            Dim Cf As CalnotoCad.sVertexType = getDeepScreenCoord(c, Xo, Yo, grSet)

                            Dim Dieci1 As New CalnotoCad.slineType(G1, G3, "0", "ByLayer")
                            ' Dieci2 is the across-wale line shifted out by Lo; Dieci3 and Dieci4
                            ' are pulled back from it by Lin and Lf.
                            Dim Dieci2 As CalnotoCad.slineType = Dieci1.calcOffset(Lo * j)
                            Dim Dieci3 As CalnotoCad.slineType = Dieci2.calcOffset(-Lin * j)
                            Dim Dieci4 As CalnotoCad.slineType = Dieci2.calcOffset(-Lf * j)

                            Dim a0 As CalnotoCad.sVertexType = getDeepScreenCoord(Dieci4.vertex(0), Xo, Yo, grSet)
                            Dim a1 As CalnotoCad.sVertexType = getDeepScreenCoord(Dieci4.vertex(1), Xo, Yo, grSet)


                            Dim b0 As CalnotoCad.sVertexType = getDeepScreenCoord(Dieci3.vertex(0), Xo, Yo, grSet)
                            Dim b1 As CalnotoCad.sVertexType = getDeepScreenCoord(Dieci3.vertex(1), Xo, Yo, grSet)

                            Dim c0 As CalnotoCad.sVertexType = getDeepScreenCoord(Dieci2.vertex(0), Xo, Yo, grSet)
                            Dim c1 As CalnotoCad.sVertexType = getDeepScreenCoord(Dieci2.vertex(1), Xo, Yo, grSet)

                            Dim JTG As New Drawing2D.GraphicsPath
                            ' The outline runs c0, c1, a1, b0 and back to c0.
                            JTG.AddLine(New PointF(c0.x, c0.y), New PointF(c1.x, c1.y))
                            JTG.AddLine(New PointF(a1.x, a1.y), New PointF(b0.x, b0.y))
                            JTG.AddLine(New PointF(b0.x, b0.y), New PointF(c0.x, c0.y))

                            surf.FillPath(tmpBrush, JTG)
                            surf.DrawPath(Pens.Black, JTG)
                            JTG.CloseFigure()

                            JTpath.Add(JTG)

                            ' Same once-per-joint rule as the rectangular case, applied to both
                            ' pins.
                            If j = 1 Or ListTypeAfter(i) = -1 Then
                                surf.FillEllipse(Brushes.Gray, New RectangleF(CP.x - PD, CP.y - PD, PD * 2, PD * 2))
                                surf.DrawEllipse(Pens.Black, New RectangleF(CP.x - PD, CP.y - PD, PD * 2, PD * 2))

                                surf.FillEllipse(Brushes.Gray, New RectangleF(Cf.x - PD, Cf.y - PD, PD * 2, PD * 2))
                                surf.DrawEllipse(Pens.Black, New RectangleF(Cf.x - PD, Cf.y - PD, PD * 2, PD * 2))

                            End If

                        ' Offset-pin joint: points along the wale are placed from Pin and from
                        ' Pout, the part of Lin beyond the pin.
                        Case 4 'typ = 4 

                            Dim Pin As Double = JD.PinOffset
                            ' With Lin 0.6 and Pin 0.2, Pout is 0.4, so G11, G12, G21 and G22 sit
                            ' at -0.4, 0.2, 0.4 and Lo+0.4 along the wale, times j.
                            Dim Pout As Double = Lin - Pin

                            Dim G11 = Pr.themA_deg(wAngle, -Pout * j)
                            Dim G12 = Pr.themA_deg(wAngle, +Pin * j)
                            Dim G21 = Pr.themA_deg(wAngle, +Pout * j)
                            Dim G22 = Pr.themA_deg(wAngle, (Lo + Pout) * j)

                            ' Both the turn angle and the distance change sign with j. Lf, BHC and
                            ' BHC+Lo are used here as distances across the wale, not along it.
                            Dim G11a = G11.themA_deg(wAngle - 90 * j, -Lf * j)
                            Dim G12a = G12.themA_deg(wAngle - 90 * j, -BHC * j)
                            Dim G21a = G21.themA_deg(wAngle - 90 * j, -(BHC + Lo) * j)
                            Dim G21b = G21.themA_deg(wAngle - 90 * j, -Lf * j)
                            Dim G22a = G22.themA_deg(wAngle - 90 * j, -BHC * j)

                            Dim a11 As CalnotoCad.sVertexType = getDeepScreenCoord(G11, Xo, Yo, grSet)
                            Dim a12 As CalnotoCad.sVertexType = getDeepScreenCoord(G12, Xo, Yo, grSet)
                            Dim a11a As CalnotoCad.sVertexType = getDeepScreenCoord(G12a, Xo, Yo, grSet)
                            Dim a22a As CalnotoCad.sVertexType = getDeepScreenCoord(G22a, Xo, Yo, grSet)

                            Dim a21a As CalnotoCad.sVertexType = getDeepScreenCoord(G21a, Xo, Yo, grSet)
                            Dim a21b As CalnotoCad.sVertexType = getDeepScreenCoord(G21b, Xo, Yo, grSet)
                            Dim a11ba As CalnotoCad.sVertexType = getDeepScreenCoord(G11a, Xo, Yo, grSet)


                            Dim JTG As New Drawing2D.GraphicsPath
                            ' The outline runs a11, G11a, G21b, G21a, G22a, G12a, G12 and back to
                            ' a11.
                            JTG.AddLine(New PointF(a11.x, a11.y), New PointF(a11ba.x, a11ba.y))
                            JTG.AddLine(New PointF(a21b.x, a21b.y), New PointF(a21a.x, a21a.y))
                            JTG.AddLine(New PointF(a22a.x, a22a.y), New PointF(a11a.x, a11a.y))
                            JTG.AddLine(New PointF(a12.x, a12.y), New PointF(a11.x, a11.y))

                            surf.FillPath(tmpBrush, JTG)
                            surf.DrawPath(Pens.Black, JTG)
                            JTG.CloseFigure()

                            JTpath.Add(JTG)
                            ' The single pin sits JD.Width across the wale from the joint point,
                            ' and is drawn for each half that is drawn.
                            Dim G11b = Pr.themA_deg(wAngle + 90, JD.Width)
                            Dim pG11b As CalnotoCad.sVertexType = getDeepScreenCoord(G11b, Xo, Yo, grSet)
                            surf.FillEllipse(Brushes.Gray, New RectangleF(pG11b.x - PD, pG11b.y - PD, PD * 2, PD * 2))
                            surf.DrawEllipse(Pens.Black, New RectangleF(pG11b.x - PD, pG11b.y - PD, PD * 2, PD * 2))

                        ' Plate joint: a line from Pr to Lf across the wale, shifted by the pin
                        ' offset and then by Lin toward side j, forms the plate's two long edges.
                        Case 3 'typ = 3 

                            Dim ds As Double
                            ds = JD.PinOffset

                            Dim G1 = Pr.themA_deg(wAngle + 90, JD.Width)
                            Dim G2 = Pr.themA_deg(wAngle + 90, Lf)

                            Dim Dieci1 As New CalnotoCad.slineType(Pr, G2, "0", "ByLayer")
                            Dim Dieci2 As CalnotoCad.slineType = Dieci1.calcOffset(-ds * j)
                            Dim Dieci3 As CalnotoCad.slineType = Dieci2.calcOffset(Lin * j)

                            Dim A0 As CalnotoCad.sVertexType = getDeepScreenCoord(Dieci2.vertex(0), Xo, Yo, grSet)
                            Dim A1 As CalnotoCad.sVertexType = getDeepScreenCoord(Dieci2.vertex(1), Xo, Yo, grSet)

                            Dim B0 As CalnotoCad.sVertexType = getDeepScreenCoord(Dieci3.vertex(0), Xo, Yo, grSet)
                            Dim B1 As CalnotoCad.sVertexType = getDeepScreenCoord(Dieci3.vertex(1), Xo, Yo, grSet)

                            Dim JTG As New Drawing2D.GraphicsPath
                            ' The outline runs A0, A1, B1, B0 and back to A0.
                            JTG.AddLine(New PointF(A0.x, A0.y), New PointF(A1.x, A1.y))
                            JTG.AddLine(New PointF(B1.x, B1.y), New PointF(B0.x, B0.y))
                            JTG.AddLine(New PointF(B0.x, B0.y), New PointF(A0.x, A0.y))
                            surf.FillPath(tmpBrush, JTG)
                            surf.DrawPath(Pens.Black, JTG)
                            JTG.CloseFigure()

                            JTpath.Add(JTG)
                            ' The pin is at G1, JD.Width across the wale, and is drawn for each
                            ' half that is drawn.
                            Dim G11b = G1
                            Dim pG11b As CalnotoCad.sVertexType = getDeepScreenCoord(G11b, Xo, Yo, grSet)
                            surf.FillEllipse(Brushes.Gray, New RectangleF(pG11b.x - PD, pG11b.y - PD, PD * 2, PD * 2))
                            surf.DrawEllipse(Pens.Black, New RectangleF(pG11b.x - PD, pG11b.y - PD, PD * 2, PD * 2))

                    End Select
                Next

            Next

            ' Paths are in joint order, before-half ahead of after-half. A side whose JD.Type
            ' matches none of the cases draws nothing and adds no path.
            Return JTpath
        End Function


    End Class

End Module
