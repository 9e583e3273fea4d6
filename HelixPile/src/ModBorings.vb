' Maintains and draws the borings of a project. When the soil list is reordered or trimmed, it
' remaps the soil indexes stored in boring layers, design-section layer lines, soil zones and
' stone-column zones. It turns borings sorted by X into polyline surfaces clipped to the project's
' left and right limits: a ground line, layer tops with a flat segment spliced in across a wall,
' and a bottom line. It also paints one boring as a coloured column with soil labels. Most loops
' start at 1, so index 0 of the boring and layer lists is not treated as data.
Imports MOD_BoringClass
Imports MOD_DesignSection
Imports MOD_SoilZone
Imports MOD_WallResults
Imports MODgraphs
Imports MODprojectInfo
Imports MODsoils


Partial Module ModBorings

    Public Nborings As Integer
    Public Clusters As Cluster()

    ''' <summary>
    ''' Remaps each boring's layer soil indexes after the soil list changes. OriginalSoilNumbers(J)
    ''' holds the former number of what is now soil J. Layers whose former number is absent are
    ''' deleted, the rest get their new position J, and Ko is recomputed. P3.Soils must already hold
    ''' the new list, because Ko is read from it by the new index.
    ''' </summary>
    Public Sub UpdateBoringsforNewSoils(ByVal OriginalSoilNumbers As List(Of Integer), ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim S As String = ""
        Dim Ib As Integer
        Dim Ilayer As Integer
        Dim Jlayer As Integer
        Dim N As Integer
        Dim NL As Integer
        Dim NewOrig As New List(Of Integer)
        Dim OriginalEL As Double

        ' Zero is added to the allowed set so layers whose LayerIndx is 0 survive the purge below.
        NewOrig.AddRange(OriginalSoilNumbers)
        NewOrig.Add(0)

        ' Boring 0 is skipped; only entries 1 to Count-1 are processed.
        For Ib = 1 To P3.Borings.Count - 1
            ' With Count = 1 the boring holds only slot 0, so one layer of soil 1 with OCR 1 is
            ' created at the boring's Z. This gives the boring a top elevation to keep.
            If P3.Borings(Ib).MyLayers.Count = 1 Then
                Dim LL As New SoilLayer
                LL.EL = P3.Borings(Ib).Z
                LL.LayerIndx = 1
                LL.OCR = 1.0
                P3.Borings(Ib).MyLayers.Add(LL)
            End If
            ' The top elevation is saved because the purge may delete layer 1, which would
            ' otherwise let a deeper layer's top become the ground line.
            OriginalEL = P3.Borings(Ib).MyLayers(1).EL
            Dim Lfound As Boolean = False
            ' Removing from MyLayers inside For Each would invalidate the enumerator, so each
            ' removal jumps out with GoTo and the scan restarts. Lfound becomes True only after a
            ' full pass removes nothing.
            Do While Not Lfound

                For Each L In P3.Borings(Ib).MyLayers
                    If Not NewOrig.Contains(L.LayerIndx) Then
                        P3.Borings(Ib).MyLayers.Remove(L)
                        GoTo Nextlayer
                    End If
                Next
                Lfound = True
Nextlayer:
            Loop
            If P3.Borings(Ib).Nlayers >= 1 Then

                NL = P3.Borings(Ib).Nlayers
                ' Each layer is matched by a linear search over the new positions 1 to Nsoils, and
                ' the first J whose original number equals the layer's index wins. For example,
                ' with OriginalSoilNumbers = {0, 3, 1}, a type-3 layer becomes 1 and a type-1
                ' layer becomes 2. A layer with no match keeps its old index. OriginalSoilNumbers
                ' needs at least Nsoils + 1 entries.
                For Ilayer = 1 To NL
                    N = P3.Borings(Ib).MyLayers(Ilayer).LayerIndx
                    For Jlayer = 1 To MODsoils.Nsoils
                        If N = OriginalSoilNumbers(Jlayer) Then
                            'this should match a soil being replaced one soil at a time
                            'for multiple soils, will have to find a way to match multiple ones.
                            P3.Borings(Ib).MyLayers(Ilayer).LayerIndx = Jlayer
                            S += "Boring " & Ib & " Layer " & Ilayer & ", Type= " & N & "  matched to Orig. Soil Number " & OriginalSoilNumbers(Jlayer) & ControlChars.NewLine
                            Exit For
                        End If
                    Next
                Next
            Else
                ' When every real layer was purged, a fresh layer in slot 1 is set to soil 1 with
                ' OCR 1, so the boring still has one layer.
                If P3.Borings(Ib).MyLayers.Count = 1 Then
                    P3.Borings(Ib).MyLayers.Add(New MOD_BoringClass.SoilLayer)
                    Ilayer = 1
                End If
                'boring with one layer
                P3.Borings(Ib).MyLayers(Ilayer).LayerIndx = 1
                P3.Borings(Ib).MyLayers(Ilayer).OCR = 1
                P3.Borings(Ib).MyLayers(Ilayer).Ko = P3.Soils(1).KoNC * (P3.Borings(Ib).MyLayers(1).OCR ^ P3.Soils(1).nOCR)
                S += "Boring " & Ib & " Layer " & Ilayer & ", Type= " & N & "  replaced with soil type 1, 1 Layer only in boring." & ControlChars.NewLine
            End If
            'Go back to originalEL
            P3.Borings(Ib).MyLayers(1).EL = OriginalEL

            ' Ko = KoNC × OCR^nOCR, taken from the layer's new soil. For example, KoNC 0.5, OCR 4
            ' and nOCR 0.5 give 0.5 × 2 = 1.0.
            For Ilayer = 1 To P3.Borings(Ib).Nlayers
                P3.Borings(Ib).MyLayers(Ilayer).Ko = P3.Soils(P3.Borings(Ib).MyLayers(Ilayer).LayerIndx).KoNC * (P3.Borings(Ib).MyLayers(Ilayer).OCR ^ P3.Soils(P3.Borings(Ib).MyLayers(Ilayer).LayerIndx).nOCR)
            Next

        Next

    End Sub

    ''' <summary>
    ''' The result is whatever Boring.Equals returns, so whether this compares identity or contents
    ''' depends on Boring.
    ''' </summary>
    Public Function CompareBorings(ByRef MyB1 As Boring, ByRef MyB2 As Boring) As Boolean

        CompareBorings = MyB1.Equals(MyB2)

    End Function

    ''' <summary>
    ''' Builds the ground-surface polyline in MyS from the borings' top elevations, using a copy of
    ''' the borings sorted by X. Points are generated only in auto mode; otherwise only IsAuto is
    ''' set and Px and Pz are left as they were.
    ''' </summary>
    Public Sub DetermineSurface(ByRef MyS As Surface, ByVal IsAuto As Boolean, ByVal MyG As GraphSetting, ByRef MyI As ProjectInformation, ByVal MyB As List(Of Boring))
        '-----------------------------------------------------------------
        'DESCRIPTION    :This function determines whatever to go in Auto mode or the Surface has to be drawn in Manual mode
        'PARAMETERS      :MyS defines the surface
        '------------------------------------------------------------------------
        Dim Ni As Integer = MyB.Count - 1

        Dim Ib As Integer
        Dim J As Integer

        Dim nn As Integer

        ' B is sized Ni + 1 so it can be indexed 1 to Ni like MyB; slot 0 stays Nothing.
        Dim B(Ni) As Boring
        Dim BTemp As New Boring(False, False)

        For Ib = 1 To Ni
            B(Ib) = New Boring(False, False)
            MyB(Ib).CopyTo(B(Ib))
        Next

        ' Exchange sort by X: each pass moves the smallest remaining X into slot Ib, swapping
        ' contents through BTemp with CopyTo. For example, X = 30, 10, 20 becomes 10, 30, 20 and
        ' then 10, 20, 30.
        If Ni > 1 Then
            For Ib = 1 To Ni - 1
                For J = Ib + 1 To Ni
                    If B(Ib).X > B(J).X Then
                        B(Ib).CopyTo(BTemp)
                        B(J).CopyTo(B(Ib))
                        BTemp.CopyTo(B(J))
                    End If
                Next
            Next
        End If

        'if IsAuto is true then only Zmax and Zmin into Surface!
        MyS.IsAuto = IsAuto

        ' Any exception inside, such as B(1) not existing when the list holds no real borings, is
        ' caught and discarded. MyS then keeps whatever points were already written.
        Try

            Dim [Is] As Integer = 0

            If MyS.IsAuto Then
                nn = 1 + Ni + 2
                ReDim MyS.Px([Is])
                ReDim MyS.Pz([Is])
                [Is] = 0

                ' The first point sits on the project's left limit at the leftmost boring's top
                ' elevation, extending that ground level to the edge.
                MyS.Px([Is]) = MyI.Left
                MyS.Pz([Is]) = B(1).EL(1)

                For Ib = 1 To Ni
                    ' Only borings strictly inside Left..Right add a point. Each one grows both
                    ' arrays by one with ReDim Preserve, so Px and Pz keep the same length.
                    If B(Ib).X > MyI.Left And B(Ib).X < MyI.Right Then
                        [Is] += 1
                        ReDim Preserve MyS.Px([Is])
                        ReDim Preserve MyS.Pz([Is])
                        MyS.Px([Is]) = B(Ib).X
                        MyS.Pz([Is]) = B(Ib).EL(1)
                    End If
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the same ground line as the other overload, but reads the top elevation from
    ''' MyLayers(1).EL. Ordering is done by Boring's list helpers instead of a local sort, and the
    ''' wall argument is not used.
    ''' </summary>
    Public Sub DetermineSurface(ByRef MyS As Surface, ByVal IsAuto As Boolean, ByRef MyW As WallInstance, ByVal MyG As GraphSetting, ByRef MyI As ProjectInformation, ByVal MyB As List(Of Boring))
        '-----------------------------------------------------------------
        'DESCRIPTION    :This function determines whatever to go in Auto mode or the Surface has to be drawn in Manual mode
        'PARAMETERS      :MyS defines the surface
        '------------------------------------------------------------------------
        Dim Ni As Integer = MyB.Count - 1

        Dim Ib As Integer
        Dim J As Integer
        Dim nn As Integer

        Dim MyBs As New List(Of Boring)
        ' MyBs is built from MyB with CopyTo and then sorted by X, so the points below come out
        ' left to right.
        MyB(0).CopyTo(MyB, MyBs)
        MyB(0).SortBoringListBasedOnX(MyBs)

        'if IsAuto is true then only Zmax and Zmin into Surface!
        MyS.IsAuto = IsAuto

        Try

            Dim [Is] As Integer = 0

            If MyS.IsAuto Then
                nn = 1 + Ni + 2
                ReDim MyS.Px([Is])
                ReDim MyS.Pz([Is])
                [Is] = 0

                MyS.Px([Is]) = MyI.Left
                MyS.Pz([Is]) = MyBs(1).MyLayers(1).EL

                For Ib = 1 To Ni
                    If MyBs(Ib).X > MyI.Left And MyBs(Ib).X < MyI.Right Then
                        [Is] += 1
                        ReDim Preserve MyS.Px([Is])
                        ReDim Preserve MyS.Pz([Is])
                        MyS.Px([Is]) = MyBs(Ib).X
                        MyS.Pz([Is]) = MyBs(Ib).MyLayers(1).EL
                        J = Ib
                    End If
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the polyline for the top of layer Nlayer across the section, closes it at the right
    ''' limit and splices in the wall. Each boring in range must have at least Nlayer layers. Unlike
    ''' DetermineSurface, exceptions here are rethrown to the caller.
    ''' </summary>
    Public Sub DetermineLayerLines(ByRef MyS As Surface, ByVal IsAuto As Boolean, Nlayer As Integer, ByRef MyW As WallInstance, ByVal MyG As GraphSetting, ByRef MyI As ProjectInformation, ByVal MyB As List(Of Boring))
        '-----------------------------------------------------------------
        'DESCRIPTION    :This function determines whatever to go in Auto mode or the Surface has to be drawn in Manual mode
        'PARAMETERS      :MyS defines the surface
        '------------------------------------------------------------------------
        Dim Ni As Integer = MyB.Count - 1

        Dim Ib As Integer
        Dim nn As Integer
        Dim j As Integer

        Dim MyBs As New List(Of Boring)
        MyB(0).CopyTo(MyB, MyBs)
        MyB(0).SortBoringListBasedOnX(MyBs)

        'if IsAuto is true then only Zmax and Zmin into Surface!
        MyS.IsAuto = IsAuto

        Try

            Dim [Is] As Integer = 0

            If MyS.IsAuto Then
                nn = 1 + Ni + 2
                ReDim MyS.Px([Is])
                ReDim MyS.Pz([Is])
                [Is] = 0

                MyS.Px([Is]) = MyI.Left
                MyS.Pz([Is]) = MyBs(1).MyLayers(Nlayer).EL

                For Ib = 1 To Ni
                    If MyBs(Ib).X > MyI.Left And MyBs(Ib).X < MyI.Right Then
                        [Is] += 1
                        ReDim Preserve MyS.Px([Is])
                        ReDim Preserve MyS.Pz([Is])
                        MyS.Px([Is]) = MyBs(Ib).X
                        MyS.Pz([Is]) = MyBs(Ib).MyLayers(Nlayer).EL
                        j = Ib
                    End If
                Next


                ' The closing point at MyI.Right repeats the elevation of the last in-range boring
                ' (j), so the line runs level from that boring to the right edge.
                [Is] += 1
                ReDim Preserve MyS.Px([Is])
                ReDim Preserve MyS.Pz([Is])

                MyS.Px([Is]) = MyI.Right
                MyS.Pz([Is]) = MyBs(j).MyLayers(Nlayer).EL

                ' nn is the new upper bound once the two wall points are inserted.
                nn = [Is] + 2
                Dim ii As Integer
                ' Searches for the segment [Px(ii), Px(ii+1)) that contains the wall's X, and only
                ' the first such segment is used. A wall at or to the right of the last point adds
                ' no points.
                For ii = 0 To [Is] - 1
                    'we need to add the wall line points
                    'add wall point if found between ii and Ii+1
                    If MyW.X >= MyS.Px(ii) And MyW.X < MyS.Px(ii + 1) Then
                        'we certainly add two points
                        ReDim Preserve MyS.Px(nn)
                        ReDim Preserve MyS.Pz(nn)
                        ' The shift runs from the end downward so each point is copied before its
                        ' slot is overwritten. Points from ii+1 onward move up two slots, which
                        ' frees ii+1 and ii+2 for the wall's two edges.
                        For Il As Integer = nn To ii + 3 Step -1
                            MyS.Px(Il) = MyS.Px(Il - 2)
                            MyS.Pz(Il) = MyS.Pz(Il - 2)
                        Next


                        'we need to define the better linear spacing in terms of X as it changes, as w.w changes!
                        MyS.Px(ii + 1) = MyW.X
                        ' The second inserted X is the wall's far edge, X + W.
                        MyS.Px(ii + 2) = MyW.X + MyW.W

                        'This will not necessarily give the same answers, as we are not taking as the better guess, 3 Pz points
                        'but rather one Pz point and one slope
                        'slope (easy to do, we are using the far two points we know)
                        Dim slope As Double = (MyS.Pz(ii + 3) - MyS.Pz(ii)) / (MyS.Px(ii + 3) - MyS.Px(ii))
                        'then find the better Pz for the first wall X
                        MyS.Pz(ii + 1) = MyS.Pz(ii) + slope * (MyS.Px(ii + 1) - MyS.Px(ii))
                        'find the better Pz for the second wall X
                        MyS.Pz(ii + 2) = MyS.Pz(ii + 1)

                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds one line per layer of boring 1 into MyS(1..Nl), plus an extra bottom line in
    ''' MyS(Nl+1). Nl comes from boring 1's layer count, and every line is built in auto mode
    ''' whatever IsAuto says.
    ''' </summary>
    Public Sub DetermineLayersToBeRemoved(ByRef MyS() As Surface, ByVal IsAuto As Boolean, ByRef MyW As WallInstance, ByVal MyG As GraphSetting, ByRef MyI As ProjectInformation, ByVal MyB As List(Of Boring))
        Dim Il As Integer
        Dim Nl As Integer = MyB(1).MyLayers.Count - 1
        ReDim Preserve MyS(Nl + 1)
        ReDim Preserve MyS(Nl + 1)

        For Il = 1 To Nl
            DetermineLayerLines(MyS(Il), True, Il, MyW, MyG, MyI, MyB)
        Next

        ' The extra line reuses layer Nl's X points, wall points included, and then all its
        ' elevations are forced to MyI.Bottom. This gives a bottom boundary with the same
        ' breakpoints as the layer lines.
        DetermineLayerLines(MyS(Nl + 1), True, Nl, MyW, MyG, MyI, MyB)

        For Il = 0 To MyS(Nl + 1).Px.GetUpperBound(0)
            MyS(Nl + 1).Pz(Il) = MyI.Bottom
        Next


    End Sub

    ''' <summary>
    ''' Returns the last layer whose top elevation is at or above EL, which is the layer containing
    ''' EL when tops decrease with depth; an EL above the ground still gives 1. For example, with
    ''' tops 100, 90 and 80, EL 85 gives 2 and EL 75 gives 3.
    ''' </summary>
    Public Function LayerIndexAtEL(ByRef B As Boring, ByRef EL As Double) As Integer

        LayerIndexAtEL = 1

        For Lb As Integer = 1 To B.Nlayers
            If EL <= B.MyLayers(Lb).EL Then LayerIndexAtEL = Lb
        Next

    End Function


    ''' <summary>
    ''' Remaps design-section layer lines and zones after the soil list changes, reading
    ''' OriginalSoilNumbers the same way as UpdateBoringsforNewSoils. Unlike a boring layer, an
    ''' unmatched layer line is not removed but falls back to soil 1. OriginalSoilNumbers needs at
    ''' least Soils.Count entries.
    ''' </summary>
    Public Sub UpdateLayerLinesforNewSoils(ByVal OriginalSoilNumbers As List(Of Integer), ByRef DS() As DesignSection, ByRef Soils As List(Of Soil))

        Dim S As String = ""
        Dim Ids As Integer
        Dim Ilayer As Integer
        Dim Jlayer As Integer
        Dim N As Integer

        For Ids = 0 To DS.GetUpperBound(0)
            ' A section with no layer lines jumps to nextline, so its soil zones and stone columns
            ' are still remapped.
            If DS(Ids).LayerLines.Count = 0 Then GoTo nextline
            For Ilayer = 0 To DS(Ids).LayerLines.Count - 1
                N = DS(Ids).LayerLines(Ilayer).Index
                ' For example, with OriginalSoilNumbers = {0, 4, 2}, a line with Index 4 becomes 1
                ' and Index 2 stays 2. Index 3 matches nothing and is set to 1.
                For Jlayer = 1 To Soils.Count - 1
                    If N = OriginalSoilNumbers(Jlayer) Then
                        'this should match a soil being replaced one soil at a time
                        'for multiple soils, will have to find a way to match multiple ones.
                        DS(Ids).LayerLines(Ilayer).Index = Jlayer
                        S += "DS " & Ids & " Layer line " & Ilayer & ", Type= " & N & "  matched to Orig. Soil Number " & OriginalSoilNumbers(Jlayer) & ControlChars.NewLine
                        GoTo Nextlayer
                    End If
                Next
                DS(Ids).LayerLines(Ilayer).Index = 1
                S += "DS" & Ids & " Layer line " & Ilayer & ", Type= " & N & "  replaced with soil type 1, 1 Layer only." & ControlChars.NewLine
Nextlayer:
            Next
nextline:
            ' Soil zones and stone-column zones do their own matching through MatchSoilIndexes
            ' with the same list.
            For Each SZone In DS(Ids).SoilZones
                SZone.MatchSoilIndexes(OriginalSoilNumbers)
            Next

            For Each SC In DS(Ids).StoneColumns
                SC.MyZone.MatchSoilIndexes(OriginalSoilNumbers)
            Next

        Next

    End Sub

    ''' <summary>
    ''' Draws one boring as a 10-pixel-wide column at Xo, with one filled rectangle per layer in its
    ''' soil colour. The boring name goes above the column and soil labels are centred in each band.
    ''' Nothing but disposal happens unless MyG.ReverseY is set. MyN selects the stage whose drained
    ''' or undrained setting labels the soils.
    ''' </summary>
    Public Sub DrawBoringSection(ByRef g As Graphics, MyB As Boring, MyG As GraphSetting, Xo As Double, Yo As Double, MyN As Integer, ByRef DS As DesignSection, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Drawing.Font, ByRef MyFontC As Drawing.Font, ByRef Soils As List(Of Soil))
        '----------------------------------------------------------------------
        'PARAMETERS     :
        '*Xo and Yo are top left corner of the drawing area
        'IMPORTANT: the coordinates of the graphics when entering should consider translationXo, Yo already!!!  and also ZoomFactor, ScaleX (and Y) 
        'but this drawing will be scaled
        '-----------------------------------------------------------------------

        Dim myPen As New Pen(Color.Black)
        myPen.Width = 1
        Dim X As Integer
        Dim Y As Integer
        Dim W As Integer
        Dim H As Integer
        Dim myHatchBrush As New SolidBrush(Color.Black)
        Dim myHatchBrushDot As New SolidBrush(Color.Black)

        Dim S As String
        Dim Stype As String

        Dim ScaleY As Double = MyG.ScaleY

        Dim Nl As Integer = MyB.Nlayers
        Dim J As Integer

        Dim DE As Integer
        Dim cki As Integer

        W = 10


        If MyG.ReverseY Then

            Y = CInt(Yo - ((MyG.Ymax - MyB.EL(1)) * ScaleY))
            ' H is the pixel row of Ymin, the bottom of the graph area.
            H = CInt(Math.Abs(MyG.Ymax - MyG.Ymin) * ScaleY + Yo)

            X = CInt(Xo)


            S = MyB.Name
            ' cki is the pixel row of the ground top. The name is drawn 15 pixels above it,
            ' centred at about 2.8 pixels per character.
            cki = CInt(Yo + (MyG.Ymax - MyB.EL(1)) * ScaleY)

            g.DrawString(S, MyFont, myHatchBrushDot, CSng(X + W / 2 - S.Length * 2.8), cki - 15)
            For J = 1 To Nl

                ' Elevation maps to pixels as Yo + (Ymax − EL) × ScaleY, so higher ground plots
                ' higher. For example, with Ymax 100, Yo 20 and ScaleY 2, a top at 90 gives Y 40,
                ' and a next top at 80 gives DE = 20 pixels.
                Y = CInt(Yo + (MyG.Ymax - MyB.EL(J)) * ScaleY)

                myHatchBrush.Color = Soils(MyB.MyLayers(J).LayerIndx).Color
                If ShowTransparentB Then
                    ' Color.FromArgb rebuilds the soil colour with alpha TranLevel, which must lie
                    ' in 0..255 or FromArgb throws.
                    myHatchBrush.Color = Color.FromArgb(TranLevel, CInt(myHatchBrush.Color.R), CInt(myHatchBrush.Color.G), CInt(myHatchBrush.Color.B))
                End If
                If J < Nl Then
                    ' Band height is the gap to the next layer's top, clamped at zero. A layer
                    ' straddling Ymin is cut off at Ymin so it does not draw past the graph
                    ' bottom.
                    DE = CInt(Math.Max(0, (MyB.EL(J) - MyB.EL(J + 1)) * ScaleY))
                    If MyB.EL(J) > MyG.Ymin And MyB.EL(J + 1) < MyG.Ymin Then DE = CInt(Math.Max(0, (MyB.EL(J) - MyG.Ymin) * ScaleY))

                Else
                    ' The last layer has no lower top, so it fills down to the graph bottom H.
                    DE = Math.Max(0, H - Y)
                End If
                ' Layers whose top lies below Ymin are not drawn at all.
                If MyB.EL(J) >= MyG.Ymin Then
                    g.FillRectangle(myHatchBrush, X, Y, W, DE)
                    g.DrawRectangle(myPen, X, Y, W, DE)

                    'PRINT SOIL NAME
                    Stype = ""
                    ' Only SoilType 1 soils get a drainage tag. Drained stages give (DR.) and
                    ' local undrained gives (UND.). Global undrained gives (UND.) only for soils
                    ' flagged IsUndrained.
                    If Soils(MyB.MyLayers(J).LayerIndx).SoilType = 1 Then
                        Dim undr As Integer = DS.Stages(MyN).UndrainedAnalysis
                        Select Case undr
                            Case CDS_UndrainedAnalysis.CDS_Drained
                                Stype = " (DR.)"
                            Case CDS_UndrainedAnalysis.CDS_LocaUndrained
                                Stype = " (UND.)"
                            Case CDS_UndrainedAnalysis.CDS_GlobalUndrained
                                Stype = " (DR.)"
                                If Soils(MyB.MyLayers(J).LayerIndx).IsUndrained Then Stype = " (UND.)"
                        End Select

                    End If
                    S = Soils(MyB.MyLayers(J).LayerIndx).Name & Stype

                    g.DrawString(S, MyFont, myHatchBrushDot, CSng(X + W / 2 - S.Length * 3), CSng(Y + DE / 2 - 4))
                    If ModMain.Show_Soil_CF Then
                        Dim c As Double = Math.Round(Soils(MyB.MyLayers(J).LayerIndx).c, 0)
                        Dim FR As Double = Math.Round(Soils(MyB.MyLayers(J).LayerIndx).FR, 2)

                        ' For SoilType 1, the strength shown follows the stage's analysis. Drained
                        ' shows c' with the friction angle, and undrained shows Su with an angle
                        ' of 0. Other soils show c and FR as stored.
                        Stype = "c= "
                        If Soils(MyB.MyLayers(J).LayerIndx).SoilType = 1 Then
                            Select Case DS.Stages(MyN).UndrainedAnalysis
                                Case CDS_UndrainedAnalysis.CDS_Drained
                                    Stype = "c'= "
                                    c = Soils(MyB.MyLayers(J).LayerIndx).c
                                    FR = Soils(MyB.MyLayers(J).LayerIndx).FR
                                Case CDS_UndrainedAnalysis.CDS_LocaUndrained
                                    Stype = "Su="
                                    c = Soils(MyB.MyLayers(J).LayerIndx).Su
                                    FR = 0#
                                Case CDS_UndrainedAnalysis.CDS_GlobalUndrained
                                    If Soils(MyB.MyLayers(J).LayerIndx).IsUndrained Then
                                        Stype = "Su"
                                        c = Soils(MyB.MyLayers(J).LayerIndx).Su
                                        FR = 0#
                                    Else
                                        Stype = "c'= "
                                    End If

                            End Select
                        End If

                        S = GREEK_GAMMA & "t= " & CStr(Math.Round(Soils(MyB.MyLayers(J).LayerIndx).gt, 3)) & " " & DS.ProjectInfo.UnitDS & ", " & Stype & CStr(Math.Round(c, 0)) & " " & DS.ProjectInfo.UnitC
                        ' The angle unit is "grad" when LangNumber is 1 and "deg" otherwise.
                        If LangNumber <> 1 Then
                            S = S & ", " & GREEK_PHI & "= " & CStr(FR) & " deg"
                        Else
                            S = S & ", " & GREEK_PHI & "= " & CStr(FR) & " grad"
                        End If

                        g.DrawString(S, MyFontC, myHatchBrushDot, CSng(X + W / 2 - S.Length * 2.5), CSng(Y + 10 + DE / 2 - 4))

                        ' A third line with stiffness parameters is added only when stage 0 uses
                        ' springs, and Model values outside 0..3 leave it blank. It sits
                        ' MyFontC.Size + 4 pixels below the strength line.
                        If ModMain.Show_Soil_CF And DS.Stages(0).UseSprings Then
                            S = " "
                            Select Case Soils(MyB.MyLayers(J).LayerIndx).Model
                                Case 0
                                    S = "E= " & CStr(Math.Round(Soils(MyB.MyLayers(J).LayerIndx).E, 0)) & " " & DS.ProjectInfo.UnitS & ", rEur= " & CStr(Math.Round(Soils(MyB.MyLayers(J).LayerIndx).rEur, 2))
                                Case 1
                                    S = "E= " & CStr(Math.Round(Soils(MyB.MyLayers(J).LayerIndx).E, 0)) & " " & DS.ProjectInfo.UnitS & ", rEur=" & CStr(Math.Round(Soils(MyB.MyLayers(J).LayerIndx).rEur, 2)) & " e= " & CStr(Math.Round(Soils(MyB.MyLayers(J).LayerIndx).m, 3))
                                Case 2
                                    S = "kvc= " & CStr(Math.Round(Soils(MyB.MyLayers(J).LayerIndx).f, 0)) & " " & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & "3, rEur= " & CStr(Math.Round(Soils(MyB.MyLayers(J).LayerIndx).rEur, 2))
                                Case 3
                                    S = "Eu= " & CStr(Math.Round(Soils(MyB.MyLayers(J).LayerIndx).Eu, 0)) & " " & DS.ProjectInfo.UnitS
                            End Select
                            g.DrawString(S, MyFontC, myHatchBrushDot, CSng(X + W / 2 - S.Length * 2.5), CSng(Y + 10 + DE / 2 - 4 + MyFontC.Size + 4))
                        End If
                    End If
                End If
            Next J
        End If

        ' Only the pen and brushes created here are disposed; g and the fonts belong to the
        ' caller.
        myPen.Dispose()
        myHatchBrush.Dispose()
        myHatchBrushDot.Dispose()

    End Sub

End Module
