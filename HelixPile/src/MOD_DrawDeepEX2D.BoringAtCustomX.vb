Option Strict Off
Partial Module MOD_DrawDeepEX2D
    Partial Public Class DrawDeepEX2D
        Public Shared Sub DrawBoringSectionAtCustomX(ByRef g As Drawing.Graphics, ByRef MyB As MOD_BoringClass.Boring, MyG As MODgraphs.GraphSetting, Xo As Double, Yo As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font, ByRef MyFontC As Font, ByRef MyBoringTableWidth As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim MyPen As Pen = New Pen(Color.Black)
            MyPen.Width = 1
            Dim MyBrush As SolidBrush
            Dim MyBrushTitle As SolidBrush
            MyBrush = New SolidBrush(Color.Black)
            MyBrushTitle = New SolidBrush(Color.Black)


            Dim Xp, Yp, Hp, Wp, Lp As Integer
            Dim MyLabel As String
            Dim MyDepthLabel As String
            Dim MyDxInsertName As Integer
            Dim Sc As Double
            Sc = MyG.ScaleY
            Dim NLayers As Integer
            NLayers = MyB.Nlayers
            Dim MyWidth As Integer ' The X dimension of the table
            MyWidth = 10
            Dim UnitsL As Object
            UnitsL = P3.GeneralInfo.UnitSystem

            Dim MyDxD As Integer  ' the distance between the name of the soil and the depth line 
            Dim MyDxName As Integer ' the distance above the middle of the layer for the name of the soil
            MyDxName = MyFont.Size + 4
            MyDxD = MyFontC.Size + 4
            Dim FirstDepth As Integer()
            ReDim FirstDepth(NLayers)
            Dim CurrentY, ActualDepth As Integer
            ' draw the rectangle corresponding to the first
            CurrentY = CInt(Yo - (MyG.Ymax - MyB.MyLayers(1).EL) * Sc)
            Xp = CInt(Xo)
            MyWidth = Math.Max(MyWidth, g.MeasureString(MyB.Name, MyFont).Width)  ' find the width required by the soil name or the soil layer height
            MyWidth = MyWidth + 20

            MyWidth = MyBoringTableWidth

            ' Now verify the information about the depth of the boring.
            Dim BoringDepth As Double ' Is the extreme lower limit of the boring section
            Dim RockDepth As Double ' is the extreme lower limit of the rock layer
            Dim SoilDepth As Double ' is the extreme lower limit of the soil layer

            ' establish the rock depth
            RockDepth = MyG.Ymin
            ' Elevation span from the top of the first layer to the top of the last. For example,
            ' tops at 100 and 85 give 15.
            BoringDepth = MyB.MyLayers(1).EL - MyB.MyLayers(NLayers).EL ' Depth according to layers in the boring section
            Dim CreateExtraDepthV As Boolean = False ' turn to true when there is an extra depth label
            If Not MyB.TotalDepth Is Nothing Then
                If MyB.TotalDepth > BoringDepth Then
                    ' the boring section is not within the boring minimum depth
                    CreateExtraDepthV = True
                    ' Turns the total depth into an elevation. For example, a top at 100 with a
                    ' total depth of 30 puts the cut at 70.
                    RockDepth = MyB.MyLayers(1).EL - MyB.TotalDepth
                End If
            End If
            ' Pixel Y of the cut line. It is the graph bottom unless the boring's total depth
            ' reaches deeper than its layers.
            ActualDepth = CInt(Yo + Math.Abs(MyG.Ymax - (RockDepth)) * Sc)

            For lay = 1 To NLayers
                ' Screen Y grows downward. Ymax maps to Yo, so with Ymax 100, EL 90 and Sc 2 the
                ' layer top sits at Yo + 20.
                CurrentY = CInt(Yo + (MyG.Ymax - MyB.MyLayers(lay).EL) * Sc)
                Yp = CurrentY
                MyBrush.Color = P3.Soils(MyB.MyLayers(lay).LayerIndx).Color
                If ShowTransparentB Then
                    ' Keeps the soil's RGB and replaces only the alpha with TranLevel.
                    MyBrush.Color = Color.FromArgb(TranLevel, MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)
                End If


                If lay < NLayers Then
                    ' Clamped at zero so layers listed out of elevation order give no negative
                    ' height.
                    Hp = CInt(Math.Max(0, (MyB.MyLayers(lay).EL - MyB.MyLayers(lay + 1).EL) * Sc))
                    If MyB.MyLayers(lay).EL > MyG.Ymin And MyB.MyLayers(lay + 1).EL < RockDepth Then
                        ' When the next layer starts below the cut, this layer stops at the cut
                        ' line.
                        Hp = CInt(Math.Max(0, (MyB.MyLayers(lay).EL - RockDepth) * Sc))
                    End If
                Else
                    ' The last layer has no lower neighbour, so it always runs down to the cut
                    ' line.
                    Hp = Math.Max(0, ActualDepth - CurrentY)

                End If

                ' Layers whose top lies below the cut are skipped entirely.
                If Not (MyB.MyLayers(lay).EL < RockDepth) Then
                    g.FillRectangle(MyBrush, Xp, Yp, MyWidth, Hp)
                    g.DrawRectangle(MyPen, Xp, Yp, MyWidth, Hp)

                    ' The top layer gets no elevation label. The boring name is drawn above it
                    ' instead.
                    If lay > 1 Then
                        MyDepthLabel = Math.Round(MyB.MyLayers(lay).EL, 2) & " " & P3.GeneralInfo.UnitL
                        ' Raised by the font size so the text sits above the boundary line.
                        g.DrawString(MyDepthLabel, MyFontC, MyBrushTitle, CInt(Xp + MyWidth + 2), Yp - MyFontC.Size)
                    End If

                    MyLabel = P3.Soils(MyB.MyLayers(lay).LayerIndx).Name
                    MyDxInsertName = CInt(Yp + (Hp - FirstDepth(lay)) * 0.5 - 0.5 * g.MeasureString(MyLabel, MyFont).Height)
                    ' Keeps the soil name from rising above the layer's top edge.
                    MyDxInsertName = Math.Max(MyDxInsertName, Yp)
                    ' Draw the Soil Name or the boring name
                    g.DrawString(MyLabel, MyFont, MyBrushTitle, Xp + MyWidth / 2 - 0.5 * g.MeasureString(MyLabel, MyFont).Width, MyDxInsertName)
                    MyDxInsertName = MyDxInsertName + MyDxName
                End If
            Next

            ' draw a label for the last depth if applicable
            If CreateExtraDepthV Then
                MyDepthLabel = Math.Round(RockDepth, 2) & " " & P3.GeneralInfo.UnitL
                Yp = CInt(Yo + (MyG.Ymax - RockDepth) * Sc)
                g.DrawString(MyDepthLabel, MyFontC, MyBrushTitle, CInt(Xp + MyWidth + 2), Yp - MyFontC.Size)
            End If
            ' Draw the name of the plot on the top
            If OptionDrawPaperStyle = False Then
                MyLabel = MyB.Name
                Yp = CInt(Yo + (MyG.Ymax - MyB.MyLayers(1).EL) * Sc)
                MyWidth = Math.Max(MyWidth, g.MeasureString(MyB.Name, MyFont).Width)  ' find the width required by the soil name or the soil layer height
                Lp = CInt(g.MeasureString(MyB.Name, MyFont).Height * 1.1)
                g.DrawString(MyLabel, MyFont, MyBrushTitle, Xo + (MyBoringTableWidth - MyWidth) / 2, CInt(Yp - Lp))
            End If
            MyPen.Dispose()
            MyBrush.Dispose()
            MyBrushTitle.Dispose()
        End Sub

        Public Shared Sub DrawPlanBoringsLatLong(ByRef B As List(Of MOD_BoringClass.Boring), ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef ShowTransp As Boolean, ByRef TransLevel As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef gmp As GMap.NET.WindowsForms.GMapControl, ByRef Xo As Integer, ByRef Yo As Integer)
            Dim Pt As GMap.NET.GPoint
            For Indx = 1 To B.Count - 1
                ' A zero latitude or longitude counts as no position. Such a boring goes to the
                ' fixed point Xo, Yo.
                If Not B(Indx).Latitude = 0 And Not B(Indx).Longitude = 0 Then
                    ' Converts the coordinates to pixel positions on the map control.
                    Pt = gmp.FromLatLngToLocal(New GMap.NET.PointLatLng(B(Indx).Latitude, B(Indx).Longitude))
                    B(Indx).DrawPlan(g, MyG, Pt.X, Pt.Y, MyI, True)
                Else
                    B(Indx).DrawPlan(g, MyG, Xo, Yo, MyI, False)
                End If
            Next
        End Sub

    End Class


End Module
