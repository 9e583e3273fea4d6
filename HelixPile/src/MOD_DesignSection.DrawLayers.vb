Imports System.Drawing.Drawing2D

Partial Module MOD_DesignSection


    ''' <summary>
    ''' Fills the soil column below the stage surface for boring MyBindex, one surface segment at a
    ''' time, cut off at BotEL. Layers are indexed 1 to Nlayers: EL(l) is the top of layer l and
    ''' EL(l + 1) is its bottom. Soils(0) colours the ground between the surface and the top of
    ''' layer 1. With ShowTransparentB, every fill uses TranLevel as alpha, which must be 0 to 255
    ''' or Color.FromArgb throws.
    ''' </summary>
    Public Sub DrawLayers(ByRef g As Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef MyST As Stage, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, myXo As Integer, MyYo As Integer, ByRef MyBindex As Integer, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef DoNotDrawRightSideB As Boolean, ByRef BotEL As Double, ByRef P3 As Project3D_Deep)
        '****************************************************************************************
        '*DRAW THE LAYERS (For the time being it is to be used for single boring sections ONLY  *
        '****************************************************************************************
        '
        Dim IDX As Integer = MyBindex
        Dim BottomEL As Double = BotEL
        ' One path is reused for every polygon. Each fill must be followed by Reset, or the next
        ' FillPath would paint the earlier figures again in the new colour.
        Dim MyPath As New GraphicsPath
        '
        '
        Dim ScaleX As Double = MyG.ScaleX 'finding the scale factor in the X direction 
        Dim ScaleY As Double = MyG.ScaleY 'finding the scale factor in the Y direction 
        Dim SignX As Integer ' defines the direction of the x axis
        Dim SignY As Integer ' defines the direction of the y axis
        Dim XstartingValue As Double
        Dim YstartingValue As Double
        Dim BrushN As New SolidBrush(Color.Black)
        Dim RedPen As New Pen(Color.Red)
        RedPen.Width = 3
        '
        If MyG.ReverseX = False Then SignX = 1 : XstartingValue = MyG.Xmin
        ' On a reversed axis the count starts from the maximum with sign -1, so the maximum lands
        ' at the origin. Example: Xmin 0, Xmax 50, ScaleX 10, myXo 40 and X = 20 give 40 + 20 * 10
        ' = 240 normally and 40 + (20 - 50) * -1 * 10 = 340 reversed.
        If MyG.ReverseX = True Then SignX = -1 : XstartingValue = MyG.Xmax
        If MyG.ReverseY = False Then SignY = 1 : YstartingValue = MyG.Ymin
        If MyG.ReverseY = True Then SignY = -1 : YstartingValue = MyG.Ymax
        'find the polygon linking the layers to the surface. 
        Dim UBound As Integer = MyST.SurfaceL.GetUpperBound(0)
        '
        Dim NP3 As Integer = P3.Borings(IDX).Nlayers
        '
        Dim SurfaceX(UBound) As Dpoint
        For i As Integer = 0 To UBound
            SurfaceX(i) = MyST.SurfaceL(i)
        Next
        Dim SX01 As Integer
        Dim SY01 As Integer
        Dim SX02 As Integer
        Dim SY02 As Integer
        Dim SY04 As Integer
        '
        Dim SXZB As Integer
        Dim SXZT As Integer
        ' SXZ01 and SXZ02 are the screen X where the top and bottom of a layer meet the surface.
        ' SXZT and SXZB are the screen Y of the layer top and bottom.
        Dim SXZ01 As Integer
        Dim SXZ02 As Integer
        Dim SZ001 As Double
        Dim SZ002 As Double
        '
        SY04 = MyYo + (BottomEL - YstartingValue) * SignY * ScaleY
        '
        If NP3 = 1 Then
            '
            For i As Integer = 0 To UBound - 1
                ' For the time being we will NOT Draw x-sections for n>1 layers with flat surface
                NP3 = P3.Borings(IDX).Nlayers
                If NP3 = 1 Then
                    '
                    SX01 = myXo + (SurfaceX(i).X - XstartingValue) * SignX * ScaleX
                    ' Each Double result is rounded to the nearest Integer on assignment, with
                    ' halves going to the even value. A result outside the Integer range throws
                    ' OverflowException.
                    SY01 = MyYo + (SurfaceX(i).Y - YstartingValue) * SignY * ScaleY
                    '
                    SX02 = myXo + (SurfaceX(i + 1).X - XstartingValue) * SignX * ScaleX
                    SY02 = MyYo + (SurfaceX(i + 1).Y - YstartingValue) * SignY * ScaleY
                    '
                    MyPath.AddLine(SX01, SY01, SX02, SY02)
                    ' The sides drop to SY04, the screen Y of BotEL. A single layer is therefore
                    ' drawn from the surface down to BotEL whatever its own elevations, in the
                    ' colour of layer 1.
                    MyPath.AddLine(SX02, SY02, SX02, SY04)
                    MyPath.AddLine(SX02, SY04, SX01, SY04)
                    MyPath.AddLine(SX01, SY04, SX01, SY01)
                    '
                    '
                    BrushN.Color = P3.Soils(P3.Borings(IDX).MyLayers(NP3).LayerIndx).Color
                    '
                    ' ADD TRANSPARENT COLOR if requested
                    If ShowTransparentB = True Then BrushN.Color = System.Drawing.Color.FromArgb(TranLevel, BrushN.Color.R, BrushN.Color.G, BrushN.Color.B)
                    '
                    g.FillPath(BrushN, MyPath)
                    '
                    MyPath.Reset()
                    '
                End If
            Next
        End If
        '
        '
        MyPath.Reset()
        '
        ' DRAW x-sections for FLAT surface with n>1 layers
        If NP3 > 1 Then
            '
            UBound = SurfaceX.GetUpperBound(0) ' ANALGOUS TO SECTION (Has previously been drawn )
            ' Only segments with X1 < X2 are filled; vertical or right-to-left segments are
            ' skipped. Each layer is tested against every case below, and more than one case can
            ' fill for the same layer, since layer 1 also gets the area above it.
            For i As Integer = 0 To UBound - 1
                SXZB = 0
                SXZT = 0
                Dim X1 As Double = SurfaceX(i).X
                Dim X2 As Double = SurfaceX(i + 1).X
                Dim Z1 As Double = SurfaceX(i).Y
                Dim Z2 As Double = SurfaceX(i + 1).Y
                'Calculate the surface coordinates
                SX01 = myXo + (X1 - XstartingValue) * SignX * ScaleX
                SY01 = MyYo + (Z1 - YstartingValue) * SignY * ScaleY
                SX02 = myXo + (X2 - XstartingValue) * SignX * ScaleX
                SY02 = MyYo + (Z2 - YstartingValue) * SignY * ScaleY
                '
                If X1 < X2 Then
                    ' Scan through the BORING LAYERS
                    For l As Integer = 1 To NP3 Step 1
                        ' GET THE TOP AND BOTTOM LAYER ELEVATION
                        SZ001 = P3.Borings(IDX).EL(l) ' Top El of layer
                        ' Clamping means a layer lying wholly below BottomEL gets no height.
                        ' Example: with BottomEL = -20, EL values of -25 and -30 both become -20.
                        SZ001 = Math.Max(SZ001, BottomEL) ' Impose elevation limit
                        If l + 1 <= NP3 Then
                            SZ002 = P3.Borings(IDX).EL(l + 1) ' top of next layer (same as bottom of layer (l)
                            SZ002 = Math.Max(SZ002, BottomEL) 'Impose elevation limit
                        Else
                            ' The last layer always ends at BottomEL.
                            SZ002 = BottomEL ' Limit the last layer to the elevation limi
                        End If
                        ' GET THE non surface screen coordinates of layer boundaries
                        SXZT = MyYo + (SZ001 - YstartingValue) * SignY * ScaleY ' top of layer side
                        SXZB = MyYo + (SZ002 - YstartingValue) * SignY * ScaleY ' bottom of layer   side 
                        ' Check if top layer boundaries lies above bottom of surface
                        If SZ001 <= Z1 And SZ001 <= Z2 Then
                            ' (CODE NORMAL CASE 00 000) Normal case
                            ' Layer is within the surface domain
                            ' Close the layer
                            MyPath.AddLine(SX01, SXZT, SX02, SXZT)
                            MyPath.AddLine(SX02, SXZT, SX02, SXZB)
                            MyPath.AddLine(SX02, SXZB, SX01, SXZB)
                            MyPath.AddLine(SX01, SXZB, SX01, SXZT)
                            '
                            'SOIL COLOR
                            BrushN.Color = P3.Soils(P3.Borings(IDX).MyLayers(l).LayerIndx).Color
                            '
                            ' ADD TRANSPARENT COLOR if requested
                            If ShowTransparentB = True Then BrushN.Color = System.Drawing.Color.FromArgb(TranLevel, BrushN.Color.R, BrushN.Color.G, BrushN.Color.B)
                            '
                            'DRAW THE LAYER
                            g.FillPath(BrushN, MyPath)

                            '
                            ' Now continue or exit model buildup
                            MyPath.Reset()
                        End If
                        '
                        ' Draw surface layers evaluates with respect to the length of 
                        ' the surface section. At this stage we examine layers over the length of 
                        ' one surface section
                        '
                        ' NEXT BLOCK IS FOR CASE Z2 > Z1
                        If Z2 > Z1 Then
                            ' Check if follow on surface layer lies in the middle of the soil column
                            If SZ001 <= Z2 And SZ001 > Z1 And SZ002 < Z1 Then
                                '
                                ' (CODE LONG CASE 01 110)
                                ' Case long
                                ' Boundaries intersect at the first section (the next section may not followsuit) 
                                ' Determine the surface intersection point
                                Dim X001 As Double = Find_VALinBetweenX(SZ001, Z1, X1, Z2, X2)
                                ' The figure runs up the surface from the left end to the point
                                ' where the layer top meets it, then flat to the right edge. The
                                ' path is left open, and FillPath closes it from the last point
                                ' back to the first.
                                SXZ01 = myXo + (X001 - XstartingValue) * SignX * ScaleX
                                '
                                'DRAW THE LAYER
                                ' Top point
                                MyPath.AddLine(SX01, SY01, SXZ01, SXZT)
                                ' Top right
                                MyPath.AddLine(SXZ01, SXZT, SX02, SXZT) ' Top right to bottom right
                                MyPath.AddLine(SX02, SXZT, SX02, SXZB) ' bottom right
                                ' Bottom
                                MyPath.AddLine(SX02, SXZB, SX01, SXZB)
                                ' Bottom left to top most left
                                MyPath.AddLine(SX01, SXZB, SX01, SXZT)
                                '
                                'GET THE SOIL COLOR
                                BrushN.Color = P3.Soils(P3.Borings(IDX).MyLayers(l).LayerIndx).Color
                                '
                                ' ADD TRANSPARENT COLOR if requested
                                If ShowTransparentB = True Then BrushN.Color = System.Drawing.Color.FromArgb(TranLevel, BrushN.Color.R, BrushN.Color.G, BrushN.Color.B)
                                '
                                'DRAW THE LAYER
                                g.FillPath(BrushN, MyPath)

                                MyPath.Reset()
                            End If
                            '
                            ' (CODE previously long CASE 00 100)
                            ' Case flanked
                            'SURFACE ENTRANCES BETWEEN TWO LAYER INTERFACES no intersect
                            If SZ001 < Z2 And SZ001 > Z1 And SZ002 >= Z1 And SZ002 <= Z2 Then
                                ' In the flanked case, both layer boundaries meet this rising
                                ' segment. Only the part right of the lower crossing is soil; the
                                ' piece to the left lies above the surface.
                                Dim X001 As Double = Find_VALinBetweenX(SZ001, Z1, X1, Z2, X2)
                                SXZ01 = myXo + (X001 - XstartingValue) * SignX * ScaleX
                                Dim X002 As Double = Find_VALinBetweenX(SZ002, Z1, X1, Z2, X2)
                                SXZ02 = myXo + (X002 - XstartingValue) * SignX * ScaleX
                                '
                                'DRAW THE LAYER
                                ' Point for the top layer
                                MyPath.AddLine(SXZ02, SXZB, SXZ01, SXZT)
                                ' Top layer       
                                MyPath.AddLine(SXZ01, SXZT, SX02, SXZT)
                                ' Upper right part of the    layer 
                                MyPath.AddLine(SX02, SXZT, SX02, SXZB)
                                ' bottom layer
                                MyPath.AddLine(SX02, SXZB, SXZ02, SXZB)
                                '
                                'GET SOIL COLOR
                                BrushN.Color = P3.Soils(P3.Borings(IDX).MyLayers(l).LayerIndx).Color
                                '
                                ' ADD TRANSPARENT COLOR if requested
                                If ShowTransparentB = True Then BrushN.Color = System.Drawing.Color.FromArgb(TranLevel, BrushN.Color.R, BrushN.Color.G, BrushN.Color.B)

                                '
                                'DRAW THE LAYER
                                g.FillPath(BrushN, MyPath)

                                MyPath.Reset()
                            End If

                            ' Check if the layer top lies on Z2 or further up while the layer bottom crosses the surface
                            If SZ001 >= Z2 And SZ002 >= Z1 And SZ002 < Z2 Then
                                ' (CODE END CASE 00 101)
                                ' Case end
                                ' Determine the surface intersection point
                                Dim X002 As Double = Find_VALinBetweenX(SZ002, Z1, X1, Z2, X2)
                                ' The top is at or above Z2 and the bottom meets the surface. The
                                ' layer is a triangle from the bottom crossing up to the right
                                ' surface point and down the right edge.
                                SXZ02 = myXo + (X002 - XstartingValue) * SignX * ScaleX
                                '
                                'DRAW THE LAYER
                                ' Surface point up to the top right
                                MyPath.AddLine(SXZ02, SXZB, SX02, SY02)
                                ' Right side
                                MyPath.AddLine(SX02, SY02, SX02, SXZB)
                                ' Bottom back to the surface point
                                MyPath.AddLine(SX02, SXZB, SXZ02, SXZB)
                                'SOIL COLOR
                                BrushN.Color = P3.Soils(P3.Borings(IDX).MyLayers(l).LayerIndx).Color
                                '
                                ' ADD TRANSPARENT COLOR if requested
                                If ShowTransparentB = True Then BrushN.Color = System.Drawing.Color.FromArgb(TranLevel, BrushN.Color.R, BrushN.Color.G, BrushN.Color.B)
                                '
                                'DRAW THE LAYER
                                g.FillPath(BrushN, MyPath)

                                MyPath.Reset()
                            End If
                            '
                            ' Area above the first layer
                            If l = 1 AndAlso (SZ001 >= Z1 And SZ001 < Z2) Then
                                ' Determine the surface intersection point
                                Dim X001 As Double = Find_VALinBetweenX(SZ001, Z1, X1, Z2, X2)
                                ' The top of layer 1 meets the rising segment, so the triangle
                                ' above it, up to the right surface point, gets Soils(0).
                                SXZ01 = myXo + (X001 - XstartingValue) * SignX * ScaleX
                                '
                                ' Surface point up to the top right
                                MyPath.AddLine(SXZ01, SXZT, SX02, SY02)
                                ' Right side down to the top of the layer
                                MyPath.AddLine(SX02, SY02, SX02, SXZT)
                                ' Back along the top of the layer
                                MyPath.AddLine(SX02, SXZT, SXZ01, SXZT)
                                'SOIL COLOR
                                BrushN.Color = P3.Soils(0).Color
                                '
                                ' ADD TRANSPARENT COLOR if requested
                                If ShowTransparentB = True Then BrushN.Color = System.Drawing.Color.FromArgb(TranLevel, BrushN.Color.R, BrushN.Color.G, BrushN.Color.B)
                                '
                                'DRAW THE LAYER
                                g.FillPath(BrushN, MyPath)

                                MyPath.Reset()
                            End If
                            '
                        End If
                        '
                        ' Layer that spans the whole surface section
                        If SZ001 > Z1 And SZ001 > Z2 And SZ002 <= Z2 And SZ002 <= Z1 Then
                            ' Along the surface
                            MyPath.AddLine(SX01, SY01, SX02, SY02)
                            ' Right side
                            MyPath.AddLine(SX02, SY02, SX02, SXZB)
                            ' Bottom
                            MyPath.AddLine(SX02, SXZB, SX01, SXZB)
                            ' Left side
                            MyPath.AddLine(SX01, SXZB, SX01, SY01)
                            'SOIL COLOR
                            BrushN.Color = P3.Soils(P3.Borings(IDX).MyLayers(l).LayerIndx).Color
                            '
                            ' ADD TRANSPARENT COLOR if requested
                            If ShowTransparentB = True Then BrushN.Color = System.Drawing.Color.FromArgb(TranLevel, BrushN.Color.R, BrushN.Color.G, BrushN.Color.B)
                            '
                            'DRAW THE LAYER
                            g.FillPath(BrushN, MyPath)

                            MyPath.Reset()
                        End If
                        '
                        ' SECOND GRADIENT HALF
                        ' NEXT BLOCK IS FOR CASE Z2 < Z1
                        If Z2 < Z1 Then
                            ' On a falling segment (Z2 < Z1) the rising cases are mirrored. The
                            ' crossings now lie toward the high left end, so the soil pieces sit
                            ' on the left.
                            If SZ001 <= Z1 And SZ001 > Z2 And SZ002 < Z2 Then
                                '
                                ' (CODE LONG CASE 11 110)
                                ' Case long
                                ' Determine the surface intersection point: Boundaries intersect at the first section (the next section will possibly NOT follow suit) 
                                Dim X001 As Double = Find_VALinBetweenX(SZ001, Z1, X1, Z2, X2)
                                SXZ01 = myXo + (X001 - XstartingValue) * SignX * ScaleX
                                'DRAW THE LAYER
                                ' Top part of the layer
                                MyPath.AddLine(SX01, SXZT, SXZ01, SXZT)
                                ' Coming down
                                MyPath.AddLine(SXZ01, SXZT, SX02, SY02)
                                ' Down to the bottom of the    L-side
                                MyPath.AddLine(SX02, SY02, SX02, SXZB)
                                MyPath.AddLine(SX02, SXZB, SX01, SXZB)
                                MyPath.AddLine(SX01, SXZB, SX01, SXZT)
                                '
                                'SOILCOLOR
                                BrushN.Color = P3.Soils(P3.Borings(IDX).MyLayers(l).LayerIndx).Color
                                '
                                ' ADD TRANSPARENT COLOR if requested
                                If ShowTransparentB = True Then BrushN.Color = System.Drawing.Color.FromArgb(TranLevel, BrushN.Color.R, BrushN.Color.G, BrushN.Color.B)
                                '
                                'DRAW THE LAYER
                                g.FillPath(BrushN, MyPath)

                                MyPath.Reset()

                            End If
                            '
                            '
                            If SZ001 < Z1 And SZ001 > Z2 And SZ002 >= Z2 And SZ002 <= Z1 Then
                                '
                                ' (CODE ENTRANCE CASE 11 100 )
                                ' Case entrance
                                ' Boundaries intersect twice at the first section (the next section may not follow suit) 
                                Dim X001 As Double = Find_VALinBetweenX(SZ001, Z1, X1, Z2, X2)
                                ' Both boundaries meet the falling surface, so the soil is the
                                ' piece left of the two crossings.
                                SXZ01 = myXo + (X001 - XstartingValue) * SignX * ScaleX
                                '
                                Dim X002 As Double = Find_VALinBetweenX(SZ002, Z1, X1, Z2, X2)
                                SXZ02 = myXo + (X002 - XstartingValue) * SignX * ScaleX
                                '
                                'DRAW THE LAYER
                                ' Top line
                                MyPath.AddLine(SX01, SXZT, SXZ01, SXZT)
                                ' Along the surface
                                MyPath.AddLine(SXZ01, SXZT, SXZ02, SXZB)
                                ' Bottom line 
                                MyPath.AddLine(SXZ02, SXZB, SX01, SXZB)
                                ' Side line
                                MyPath.AddLine(SX01, SXZB, SX01, SXZT)
                                '
                                'GET SOIL COLOR
                                BrushN.Color = P3.Soils(P3.Borings(IDX).MyLayers(l).LayerIndx).Color
                                '
                                ' ADD TRANSPARENT COLOR if requested
                                If ShowTransparentB = True Then BrushN.Color = System.Drawing.Color.FromArgb(TranLevel, BrushN.Color.R, BrushN.Color.G, BrushN.Color.B)
                                '
                                'DRAW THE LAYER
                                g.FillPath(BrushN, MyPath)

                                MyPath.Reset()
                                '
                            End If
                            '
                            If SZ001 >= Z1 And SZ002 >= Z2 And SZ002 < Z1 Then
                                '
                                ' (CODE END CASE 10 101)
                                ' Case end
                                ' Determine the surface intersection point
                                Dim X002 As Double = Find_VALinBetweenX(SZ002, Z1, X1, Z2, X2)
                                ' The bottom meets the falling surface while the top is at or
                                ' above Z1. The layer is a triangle from the left surface point
                                ' down to the bottom crossing.
                                SXZ02 = myXo + (X002 - XstartingValue) * SignX * ScaleX
                                '
                                'DRAW THE LAYER
                                ' Along the surface to the bottom of the layer
                                MyPath.AddLine(SX01, SY01, SXZ02, SXZB)
                                ' bottom right and left
                                MyPath.AddLine(SXZ02, SXZB, SX01, SXZB)
                                ' left attachment to the surface                                
                                MyPath.AddLine(SX01, SXZB, SX01, SY01)
                                'SOIL COLOR
                                BrushN.Color = P3.Soils(P3.Borings(IDX).MyLayers(l).LayerIndx).Color
                                '
                                ' ADD TRANSPARENT COLOR if requested
                                If ShowTransparentB = True Then BrushN.Color = System.Drawing.Color.FromArgb(TranLevel, BrushN.Color.R, BrushN.Color.G, BrushN.Color.B)
                                '
                                'DRAW THE LAYER
                                g.FillPath(BrushN, MyPath)

                                MyPath.Reset()

                            End If
                            '
                            ' Area above the first layer
                            If l = 1 AndAlso (SZ001 >= Z2 And SZ001 < Z1) Then
                                ' (CODE END CASE 11 101 )
                                ' Case end
                                Dim X001 As Double = Find_VALinBetweenX(SZ001, Z1, X1, Z2, X2)
                                ' This triangle of Soils(0) lies between the left surface point
                                ' and the point where the top of layer 1 meets the falling
                                ' surface.
                                SXZ01 = myXo + (X001 - XstartingValue) * SignX * ScaleX
                                '
                                'DRAW THE LAYER
                                ' Top point - surface
                                MyPath.AddLine(SX01, SY01, SXZ01, SXZT)
                                ' Along the top of the layer
                                MyPath.AddLine(SXZ01, SXZT, SX01, SXZT)
                                ' left attachment to the surface
                                MyPath.AddLine(SX01, SXZT, SX01, SY01)
                                '
                                ' SOIL COLOR
                                BrushN.Color = P3.Soils(0).Color
                                '
                                ' ADD TRANSPARENT COLOR if requested
                                If ShowTransparentB = True Then BrushN.Color = System.Drawing.Color.FromArgb(TranLevel, BrushN.Color.R, BrushN.Color.G, BrushN.Color.B)
                                '
                                'DRAW THE LAYER
                                g.FillPath(BrushN, MyPath)

                                MyPath.Reset()
                                '
                            End If
                        End If
                        '
                        ' DRAW THE AREA ABOVE THE FIRST LAYER
                        If SZ001 < Z1 And SZ001 < Z2 And l = 1 Then
                            ' (CODE END CASE  )
                            ' Case end
                            ' Boundaries do not intersect (the next section will NOT follow suit)
                            ' Along the top
                            '
                            '
                            MyPath.AddLine(SX01, SY01, SX02, SY02)
                            '    Drop to the top of the layer
                            MyPath.AddLine(SX02, SY02, SX02, SXZT)
                            ' Close along the top of the layer
                            MyPath.AddLine(SX02, SXZT, SX01, SXZT)
                            '
                            MyPath.AddLine(SX01, SXZT, SX01, SY01)
                            '
                            '
                            'SOIL COLOR
                            BrushN.Color = P3.Soils(0).Color
                            '
                            ' ADD TRANSPARENT COLOR if requested
                            If ShowTransparentB = True Then BrushN.Color = System.Drawing.Color.FromArgb(TranLevel, BrushN.Color.R, BrushN.Color.G, BrushN.Color.B)
                            '
                            'DRAW THE LAYER
                            g.FillPath(BrushN, MyPath)

                            MyPath.Reset()

                        End If

                    Next
                End If
            Next
        End If
        MyPath.Dispose()
        BrushN.Dispose()
        RedPen.Dispose()

    End Sub
    '
    '************************************************************************************************
    '*                DrawlayersurfaceEnd                                                            *
    '************************************************************************************************
    '
    '************************************************************************************************
    '*                DrawlayersurfaceBegin                                                         *
    '************************************************************************************************
    '
    Public Sub DrawLayerSurface(ByRef target As Object, ByRef MyS As Surface, ByRef MyG As GraphSetting, MyI As ProjectInformation, MyXo As Integer, MyYo As Integer, ByRef DS As DesignSection, ByRef MyFont As Font)
        '
        Dim MyStage As Integer = DS.StageCur
        '
        ' Draw surface
        Dim UBound As Integer = MyS.Px.GetUpperBound(0)
        Dim XW(UBound) As Double
        Dim ZW(UBound) As Double
        For i As Integer = 0 To UBound
            XW(i) = CDbl(MyS.Px(i))
            ZW(i) = CDbl(MyS.Pz(i))
        Next
        '
        Dim g As Graphics = target
        ' UBound is passed as the last index, not the point count. The series style is always
        ' SurfaceSettings(0).
        DrawDataSeries(g, MyXo, MyYo, DS.SurfaceSettings(0), DS.GlobalXY, XW, ZW, UBound, MyFont)
        ' target is ByRef and receives g, the Graphics it was cast from.
        target = g
        '
    End Sub
    '
    '************************************************************************************************
    '*                DrawlayersurfaceEnd                                          
    '
    '
    '*************************************************************************************************************
    '*                Drawing the layers                                                                         *
    '*************************************************************************************************************
    '
    Public Sub DrawExcavationSurface(ByRef g As Graphics, ByRef target As Object, MyST As Stage, ByVal MyS As Surface, ByRef MyG As GraphSetting, MyI As ProjectInformation, ByVal MyXo As Integer, ByVal MyYo As Integer, MyBackFillColor As Color)
        'Constructing Excavation levels Surfaces
        '1. Get the top elevations. If there is a boring or surface point make sure that it is included in the final surface.
        'Make sure that all points are found. boring points and surface points may not be able to located within the final surface but in the intermediate between these points 
        'Since the stage surface may not exist complete the top exevation elevation surface may condtruct from points.
        'The possible points are elevation points. surface points and boring points
        'At this point all points provided by the user are in the surface
        '2. Next the boring points and surface points must be located and if the fall in between two surface points.
        Dim UBST As Integer = MyST.SurfaceL.GetUpperBound(0) 'Get the stage surface points
        ' Shades the zone between the stage surface (SurfaceL) and the excavation surface (MyS):
        ' backfill colour where the stage lies above it, white where it lies below. MyS.Px must
        ' hold at least one point, as Px(0) is read below.
        Dim UBS As Integer = MyS.Px.GetUpperBound(0) 'Get the user defined points
        Dim U As Integer
        Dim M As Double ' The slope from known points
        Dim VAL1, VAL2 As Double ' needed for resorting
        Dim MyMessageString As String = Nothing ' Used to ten if all the surface pionts have been located.
        '
        ' Sort the stage surface points from the most left to the most right point.
        Dim XW(UBST) As Double
        Dim ZW(UBST) As Double
        Dim ZWE(UBST) As Double
        'Reading the stage surface
        For i As Integer = 0 To UBST
            XW(i) = MyST.SurfaceL(i).X
            ZW(i) = MyST.SurfaceL(i).Y
        Next
        Dim vnst As Integer = UBST
        U = vnst
        For i = 0 To vnst
            MyMessageString = MyMessageString & XW(i) & " , " & ZW(i) & " , " & ZWE(i) & vbNewLine
        Next
        MyMessageString = ""
        ' This exchange sort puts the points into ascending X, moving each Z with its X. The
        ' insertion and the segment filling below rely on this order.
        For i = 0 To vnst - 1
            For j = i + 1 To vnst
                If XW(j) < XW(i) Then 'Sort based on increasing value over the x axis
                    VAL1 = XW(i)
                    VAL2 = ZW(i)
                    XW(i) = XW(j)
                    ZW(i) = ZW(j)
                    XW(j) = VAL1
                    ZW(j) = VAL2
                End If
            Next
        Next
        ' Locate all boring points between vertices of the user defined surface.
        Dim VALi As Integer
        ' Each user point whose X lies strictly between two neighbouring stage points is inserted,
        ' with a stage elevation interpolated from those neighbours. A point at exactly a stage X,
        ' or outside the first and last stage X, is not added. Exit For stops after one insertion,
        ' so each user point is added at most once. U is the last valid index of XW, ZW and ZWE,
        ' and it grows with each insertion.
        For VALi = 0 To UBS
            VAL1 = CDbl(MyS.Px(VALi)) 'VAL1 coordinate of boring VALi.
            For j = 0 To U - 1
                If VAL1 > XW(j) And VAL1 < XW(j + 1) Then 'Locate the boring point VALi between two surface points
                    ' ReDim Preserve keeps the existing values. ZWE only grows here and is filled
                    ' in later.
                    U = U + 1
                    ReDim Preserve XW(U)
                    ReDim Preserve ZW(U)
                    ReDim Preserve ZWE(U)
                    ' Every point from j + 1 moves up one place so slot j + 1 is free. The old
                    ' XW(j + 1) now sits at j + 2, so the slope below uses the two original
                    ' neighbours of the new point. Example: neighbours (0, 5) and (10, 15) with
                    ' VAL1 = 4 give M = (15 - 5) / (10 - 0) = 1 and ZW(j + 1) = 5 + 1 * 4 = 9.
                    For k = U To j + 1 Step -1
                        XW(k) = XW(k - 1)
                        ZW(k) = ZW(k - 1)
                    Next
                    XW(j + 1) = VAL1
                    ' Reset the slope  value
                    Try
                        ' The denominator is always positive here, because VAL1 lies strictly
                        ' between XW(j) and XW(j + 2).
                        M = (ZW(j + 2) - ZW(j)) / (XW(j + 2) - XW(j))
                    Catch
                        M = 0.0
                    End Try
                    ZW(j + 1) = ZW(j) + M * (VAL1 - XW(j))
                    Exit For
                End If
            Next
        Next
        'Reporting the final surface.
        For i = 0 To U
            MyMessageString = MyMessageString & XW(i) & " , " & ZW(i) & " , " & ZWE(i) & vbNewLine
        Next
        MyMessageString = ""
        'AFTER MAKING SURE THAT ALL DETAILS hAS BEEN INCLUDED THE surface can be defined.
        For i = 0 To U
            ' This gives the excavation elevation at every stage X. Left of Px(0) it is held at
            ' the first user elevation, right of Px(UBS) at the last one, and in between it is
            ' linearly interpolated. This needs MyS.Px in ascending order. Example: Px = 0, 20 and
            ' Pz = -2, -6 give ZWE = -4 at X = 10.
            If XW(i) <= MyS.Px(0) Then
                ZWE(i) = CDbl(MyS.Pz(0))
            Else
                If XW(i) >= MyS.Px(UBS) Then
                    ZWE(i) = CDbl(MyS.Pz(UBS))
                Else
                    'Locate the point above a boring point
                    For j = 0 To UBS - 1
                        If XW(i) >= MyS.Px(j) And XW(i) < MyS.Px(j + 1) Then
                            Try
                                ' Equal Px(j) and Px(j + 1) never reach this line, because the
                                ' interval test above cannot hold for them.
                                M = (MyS.Pz(j + 1) - MyS.Pz(j)) / (MyS.Px(j + 1) - MyS.Px(j)) 'THE SLOPE
                            Catch
                                M = 0
                            End Try
                            ZWE(i) = MyS.Pz(j) + M * (XW(i) - MyS.Px(j)) ' Caculating Elevaiton.
                        End If
                    Next
                End If
            End If
        Next
        'Reporting the final surface.
        For i = 0 To U
            MyMessageString = MyMessageString & XW(i) & " , " & ZW(i) & " , " & ZWE(i) & vbNewLine
        Next
        MyMessageString = MyMessageString
        Dim MyPath As New GraphicsPath
        '
        Dim ScaleX As Double = MyG.ScaleX ' finding the scale factor in the X direction 
        Dim ScaleY As Double = MyG.ScaleY ' finding the scale factor in the Y direction 

        Dim BrushN As New SolidBrush(Color.Black)
        Dim RedPen As New Pen(Color.Red)
        RedPen.Width = 3
        '
        If MyG.UseAutoScale = True Then
            ' Autoscale fits the whole axis range into the target, less the origin offset and a 40
            ' px (X) or 50 px (Y) margin. Example: Width 800, MyXo 60 and a range of 100 give (800
            ' - 60 - 40) / 100 = 7 px per unit. Xmax must differ from Xmin, and Ymax from Ymin.
            ' target is late bound and must expose Width and Height.
            ScaleX = (((target.Width - MyXo) - 40) / (Math.Abs(MyG.Xmax - MyG.Xmin)))
            ScaleY = (((target.Height - MyYo) - 50) / (Math.Abs(MyG.Ymax - MyG.Ymin)))
        End If
        '
        Dim SignX As Integer
        Dim SignY As Integer
        Dim XstartingValue As Double
        Dim YstartingValue As Double
        If MyG.ReverseX = False Then SignX = 1 : XstartingValue = MyG.Xmin
        If MyG.ReverseX = True Then SignX = -1 : XstartingValue = MyG.Xmax
        If MyG.ReverseY = False Then SignY = 1 : YstartingValue = MyG.Ymin
        If MyG.ReverseY = True Then SignY = -1 : YstartingValue = MyG.Ymax
        '
        MyPath.AddLine(0, 0, 1, 1)
        '

        For i = 0 To U - 1
            Dim SX01 As Integer = MyXo + (XW(i) - XstartingValue) * SignX * ScaleX
            Dim SY01 As Integer = MyYo + (ZW(i) - YstartingValue) * SignY * ScaleY
            Dim SX02 As Integer = MyXo + (XW(i + 1) - XstartingValue) * SignX * ScaleX
            Dim SY02 As Integer = MyYo + (ZW(i + 1) - YstartingValue) * SignY * ScaleY
            '
            Dim SX03 As Integer = SX02
            ' SY03 and SY04 are the excavation surface at the right and left ends. Each quad runs
            ' stage left, stage right, excavation right, excavation left.
            Dim SY03 As Integer = MyYo + (ZWE(i + 1) - YstartingValue) * SignY * ScaleY
            '
            Dim SX04 As Integer = SX01
            Dim SY04 As Integer = MyYo + (ZWE(i) - YstartingValue) * SignY * ScaleY
            '
            MyPath.Reset()
            '
            If ZW(i) >= ZWE(i) And ZW(i + 1) >= ZWE(i + 1) Then
                BrushN.Color = MyBackFillColor
                MyPath.AddLine(SX01, SY01, SX02, SY02)
                MyPath.AddLine(SX02, SY02, SX03, SY03)
                MyPath.AddLine(SX03, SY03, SX04, SY04)
                MyPath.AddLine(SX04, SY04, SX01, SY01)
                g.FillPath(BrushN, MyPath)
            ElseIf ZW(i) <= ZWE(i) And ZW(i + 1) <= ZWE(i + 1) Then
                BrushN.Color = Color.White
                MyPath.AddLine(SX01, SY01, SX02, SY02)
                MyPath.AddLine(SX02, SY02, SX03, SY03)
                MyPath.AddLine(SX03, SY03, SX04, SY04)
                MyPath.AddLine(SX04, SY04, SX01, SY01)
                g.FillPath(BrushN, MyPath)
            Else
                '
                'The slope from three lines
                Dim M01, M02 As Double
                Try
                    ' In VB, "/" on Integer operands returns a Double, so the slope keeps its
                    ' fraction.
                    M01 = (SY02 - SY01) / (SX02 - SX01)
                Catch
                    M01 = 0.0
                End Try
                Try
                    M02 = (SY03 - SY04) / (SX03 - SX04)
                Catch
                    M02 = 0
                End Try
                '
                'Calculation of the points is in row with the other.=========================
                '
                Dim SXCR As Integer
                Dim SYCR As Integer
                Try
                    ' This is the crossing of the stage line y = SY01 + M01*(x - SX01) with the
                    ' excavation line y = SY04 + M02*(x - SX04), solved in screen pixels. Example:
                    ' SX01=0, SY01=0, M01=1 and SX04=0, SY04=10, M02=-1 give SXCR = (0 - 10 - 0 +
                    ' 0) / (-1 - 1) = 5 and SYCR = 5. If the slopes are equal, the quotient is not
                    ' finite, so the Integer conversion throws and the Catch uses the midpoint of
                    ' the stage segment.
                    SXCR = (SY01 - SY04 - SX01 * M01 + SX04 * M02) / (M02 - M01)
                    SYCR = SY01 + M01 * (SXCR - SX01)
                Catch
                    SXCR = (SX01 + SX02) / 2
                    SYCR = (SY01 + SY02) / 2
                End Try
                '
                'Making sure that one point does not exceed the other one.=============================
                If ZW(i) >= ZWE(i) And ZW(i + 1) < ZWE(i + 1) Then
                    BrushN.Color = MyBackFillColor

                    MyPath.AddLine(SX01, SY01, SXCR, SYCR)
                    MyPath.AddLine(SXCR, SYCR, SX04, SY04)
                    MyPath.AddLine(SX04, SY04, SX01, SY01)
                    g.FillPath(BrushN, MyPath)
                    MyPath.Reset()
                    MyPath.AddLine(SXCR, SYCR, SX02, SY02)
                    MyPath.AddLine(SX02, SY02, SX03, SY03)
                    MyPath.AddLine(SX03, SY03, SXCR, SYCR)
                    BrushN.Color = Color.White
                    g.FillPath(BrushN, MyPath)
                ElseIf ZW(i) < ZWE(i) And ZW(i + 1) >= ZWE(i + 1) Then
                    BrushN.Color = Color.White

                    MyPath.AddLine(SX01, SY01, SXCR, SYCR)
                    MyPath.AddLine(SXCR, SYCR, SX04, SY04)
                    MyPath.AddLine(SX04, SY04, SX01, SY01)
                    g.FillPath(BrushN, MyPath)
                    'Drawing the far boundary using the right filler
                    BrushN.Color = MyBackFillColor
                    MyPath.Reset()
                    MyPath.AddLine(SXCR, SYCR, SX02, SY02)
                    MyPath.AddLine(SX02, SY02, SX03, SY03)
                    MyPath.AddLine(SX03, SY03, SXCR, SYCR)
                    g.FillPath(BrushN, MyPath)


                End If
            End If
            '

        Next
        MyPath.Dispose()
        BrushN.Dispose()
        RedPen.Dispose()
    End Sub

End Module
