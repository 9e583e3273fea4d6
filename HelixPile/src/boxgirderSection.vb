Public Class boxgirderSection
    Inherits DeckSection
    Public w1 As Double ' deck layout width
    Public wo As Double ' width of the bottom narrow side
    Public H As Double ' total deck depth
    Public tfu As Double ' depth of deck top flange
    Public tfb As Double 'depth of bottom flange
    Public tw As Double 'diameter of the press down web
    Public hw As Double ' web hypothenuse (it is changed in th press)
    Public tiw As Double 'thickness of every inner webs (if more then 0)
    Public cellsnum As Integer   'number of cells 
    Public wb As Double ' saucer projections along local x
    Public tilt As Double ' tilt angle of webs
    Private Hh As Double   ' web depth
    Public matType As Integer  'deck material type
    Public matId As Integer  'deck material ID
    Public Sub New(name, w1, wo, H, tfu, tfb, tw, wb, tilt, cellsnum, hiw, matId, mattype)
        Me.type = "boxSection"  'type of the section
        Me.name = name
        Me.matId = 0
        Me.matType = 0
        Me.w1 = w1
        Me.wo = wo
        Me.H = H
        Me.tfu = tfu
        Me.tfb = tfb
        Me.tw = tw
        Me.wb = wb
        Me.tilt = tilt
        Me.cellsnum = cellsnum
        Me.tiw = hiw
        ' hw is the horizontal width of a sloped web whose normal thickness is tw, so it grows
        ' with the slope. With the defaults (w1=6, wb=1, wo=2, H=1.2, tfu=tfb=0.4) the run is 1
        ' and the rise is 0.4, so hw = 0.4*sqrt(1.16)/0.4 ≈ 1.077. H must exceed tfu + tfb, or the
        ' division gives infinite or NaN coordinates.
        Me.hw = tw * Math.Sqrt((w1 / 2 - wb - wo / 2) ^ 2 + (H - tfu - tfb) ^ 2) / (H - tfu - tfb)
        ' Hh is how far the sloped web shifts sideways over the bottom flange depth. With the
        ' defaults it is 0.4*1/0.4 = 1.
        Me.Hh = tfb * (w1 / 2 - wb - wo / 2) / (H - tfu - tfb)
        'add a material
        Me.matId = matId
        Me.matType = mattype

        ' This call must come after hw and Hh are set, because the outline and cells are built
        ' from them.
        genericSectionasSpine()
    End Sub
    ''' <summary>
    ''' This constructor builds no geometry. The interpolation methods fill the fields and then call
    ''' genericSectionasSpine themselves.
    ''' </summary>
    Public Sub New()
        Me.type = "boxSection"


    End Sub
    Public Sub New(name)
        Me.type = "boxSection"  'type of the section

        ' Magic parametrization
        Me.name = name
        Me.matId = 0
        Me.matType = 0
        Me.w1 = 6  ' deck layout width
        Me.wo = 2 ' width of the bottom narrow side
        Me.H = 1.2 ' total deck depth
        Me.tfu = 0.4 ' depth of deck top flange
        Me.tfb = 0.4 'depth of bottom flange
        Me.tw = 0.4 'diameter of the press down web
        Me.wb = 1 ' saucer projections along local x
        Me.tilt = 0 ' tilt angle of webs

        Me.cellsnum = 2
        Me.tiw = 0.1
        Me.hw = tw * Math.Sqrt((w1 / 2 - wb - wo / 2) ^ 2 + (H - tfu - tfb) ^ 2) / (H - tfu - tfb)
        Me.Hh = tfb * (w1 / 2 - wb - wo / 2) / (H - tfu - tfb)

        genericSectionasSpine()

    End Sub

    ''' <summary>
    ''' Copying goes through the full constructor, so hw, Hh and all geometry are rebuilt rather
    ''' than shared.
    ''' </summary>
    Public Overrides Function CopyMe()
        Return New boxgirderSection(Me.name, Me.w1, Me.wo, Me.H, Me.tfu, Me.tfb, Me.tw, Me.wb, Me.tilt, Me.cellsnum, Me.tiw, Me.matId, Me.matType)
    End Function
    ''' <summary>
    ''' Call this after changing any field directly, since hw, Hh and the render arrays are not
    ''' refreshed otherwise.
    ''' </summary>
    Public Overrides Sub reloadproperties()
        Me.hw = tw * Math.Sqrt((w1 / 2 - wb - wo / 2) ^ 2 + (H - tfu - tfb) ^ 2) / (H - tfu - tfb)
        Me.Hh = tfb * (w1 / 2 - wb - wo / 2) / (H - tfu - tfb)

        genericSectionasSpine()
    End Sub
    Sub genericSectionasSpine()
        clear()
        Dim ds As New deckGirder
        ds.polygonals.Add(New PolygonalSection)

        '  set the material
        If Me.matType = 0 Then
            ds.polygonals(0).Material.E = concrete(matID).E * GeneralInfo.ConvE
            ds.polygonals(0).Material.rho = concrete(matID).g * GeneralInfo.ConvE
            ds.polygonals(0).Material.G = ds.polygonals(0).Material.E / 2 / (1 + concrete(matID).v)
        Else
            ds.polygonals(0).Material.E = steel(matID).E * GeneralInfo.ConvE
            ds.polygonals(0).Material.rho = steel(matID).g * GeneralInfo.ConvE
            ds.polygonals(0).Material.G = ds.polygonals(0).Material.E / 2 / (1 + steel(matID).v)
        End If

        ' The outer outline is built with 1 and every cell with -1. Its first point is repeated at
        ' the end to close it.
        Dim pol As New polygon(1)

        pol.addPoint(New point2d(-w1 / 2, 0))
        pol.addPoint(New point2d(w1 / 2, 0))
        pol.addPoint(New point2d(w1 / 2, -tfu))
        pol.addPoint(New point2d(w1 / 2 - wb, -tfu))
        pol.addPoint(New point2d(wo / 2, -H))
        pol.addPoint(New point2d(-wo / 2, -H))
        pol.addPoint(New point2d(-w1 / 2 + wb, -tfu))
        pol.addPoint(New point2d(-w1 / 2, -tfu))
        pol.addPoint(New point2d(-w1 / 2, 0))

        ds.polygonals(0).addPolygon(pol)


        ' A cellsnum of 0 or below adds no cell, leaving a solid section.
        If Me.cellsnum = 1 Then

            Dim pol0 As New polygon(-1)

            pol0.addPoint(New point2d(-w1 / 2 + wb + hw, -tfu))
            pol0.addPoint(New point2d(w1 / 2 - wb - hw, -tfu))
            pol0.addPoint(New point2d(wo / 2 - hw + Hh, -H + tfb))
            pol0.addPoint(New point2d(-wo / 2 + hw - Hh, -H + tfb))
            pol0.addPoint(New point2d(-w1 / 2 + wb + hw, -tfu))

            ds.polygonals(0).addPolygon(pol0)

        ElseIf Me.cellsnum >= 2 Then

            ' diw is the clear top width of each cell once both outer webs and the inner webs are
            ' removed. With the defaults and tiw=0.1 it is (6-2-2.154-0.1)/2 ≈ 0.873.
            Dim diw As Double = (w1 - wb * 2 - 2 * hw - (cellsnum - 1) * tiw) / cellsnum

            Dim pol1 As New polygon(-1)

            pol1.addPoint(New point2d(-w1 / 2 + wb + hw, -tfu))
            pol1.addPoint(New point2d(-w1 / 2 + wb + hw + diw, -tfu))
            pol1.addPoint(New point2d(-w1 / 2 + wb + hw + diw, -H + tfb))
            pol1.addPoint(New point2d(-wo / 2 + hw - Hh, -H + tfb))
            pol1.addPoint(New point2d(-w1 / 2 + wb + hw, -tfu))

            ds.polygonals(0).addPolygon(pol1)

            ' Middle cells are rectangles. Only the end cells take a sloped side from the outer
            ' web. With 2 cells this loop does not run.
            For i = 1 To cellsnum - 2

                Dim poli As New polygon(-1)

                poli.addPoint(New point2d(-w1 / 2 + wb + hw + i * (tiw + diw), -tfu))
                poli.addPoint(New point2d(-w1 / 2 + wb + hw + i * (tiw + diw) + diw, -tfu))
                poli.addPoint(New point2d(-w1 / 2 + wb + hw + i * (tiw + diw) + diw, -H + tfb))
                poli.addPoint(New point2d(-w1 / 2 + wb + hw + i * (tiw + diw), -H + tfb))
                poli.addPoint(New point2d(-w1 / 2 + wb + hw + i * (tiw + diw), -tfu))

                ds.polygonals(0).addPolygon(poli)

            Next

            Dim pol2 As New polygon(-1)

            pol2.addPoint(New point2d(w1 / 2 - wb - hw - diw, -tfu))
            pol2.addPoint(New point2d(w1 / 2 - wb - hw, -tfu))
            pol2.addPoint(New point2d(wo / 2 - hw + Hh, -H + tfb))
            pol2.addPoint(New point2d(w1 / 2 - wb - hw - diw, -H + tfb))
            pol2.addPoint(New point2d(w1 / 2 - wb - hw - diw, -tfu))

            ds.polygonals(0).addPolygon(pol2)

        End If


        girders.Add(ds)


        ' The render arrays always use the 8 outline points plus the 4 corners of the single-cell
        ' void, whatever cellsnum is.
        SectionVertices()
        SectionIndices()
        SectionColors()
        SideIndices()
        WireIndices()
        WireColors()
        WireSideIndices()


        ' This runs last, after every array above is filled.
        girders(0).calculateNums3Dgraphics()

    End Sub
    Public Overrides Sub WriteToXML(ByRef x As Xml.XmlWriter, ByVal id As Integer)
        x.WriteStartElement("DeckSection")
        x.WriteAttributeString("ID", id)
        x.WriteElementString("name", Me.name)   'name of the section
        x.WriteElementString("type", Me.type)   'type of the section
        x.WriteElementString("w1", w1)
        x.WriteElementString("wo", wo)
        x.WriteElementString("H", H)
        x.WriteElementString("tfu", tfu)
        x.WriteElementString("tfb", tfb)
        x.WriteElementString("tw", tw)
        x.WriteElementString("tiw", tiw)
        x.WriteElementString("cellsnum", cellsnum)
        x.WriteElementString("tilt", tilt)
        x.WriteElementString("matType", matType)
        x.WriteElementString("matId", matId)
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Only the listed fields are set here. Tags missing from the file keep their current values,
    ''' and unknown tags are ignored. hw, Hh and the geometry stay stale until reloadproperties
    ''' runs.
    ''' </summary>
    Public Overrides Sub ReadFromXML(ByRef xl As Xml.XmlNode)
        'cycle on fields
        For Each x1 As Xml.XmlNode In xl.ChildNodes
            Select Case x1.LocalName
                Case "name"
                    name = x1.InnerText
                Case "type"
                    type = x1.InnerText
                Case "w1"
                    w1 = x1.InnerText
                Case "wo"
                    wo = x1.InnerText
                Case "H"
                    H = x1.InnerText
                Case "tfu"
                    tfu = x1.InnerText
                Case "tfb"
                    tfb = x1.InnerText
                Case "tw"
                    tw = x1.InnerText
                Case "tiw"
                    tiw = x1.InnerText
                Case "cellsnum"
                    cellsnum = x1.InnerText
                Case "tilt"
                    tilt = x1.InnerText
                Case "matType"
                    matType = x1.InnerText
                Case "matId"
                    matId = x1.InnerText
            End Select
        Next
    End Sub
    Public Overrides Function getScale(ByRef illustrationobject As PictureBox)
        ' This is 90% of the smaller fit ratio, so the whole section fits with a margin. For a
        ' 600x300 box with w1=6 and H=1.2 it gives 0.9*min(100,250) = 90.
        Return CSng(0.9 * Math.Min((illustrationobject.Width) / (Me.w1), illustrationobject.Height / Me.H))
    End Function
    Public Overrides Sub PlotDimensions(ByRef illustration As PictureBox, ByVal scale As Double)

        'following are dimensions

        Dim d1 As Double = 20 / scale

        sectiongraphics.drawVertDim(-w1 / 2, -H / 2, -w1 / 2, H / 2, "H=" & H & GeneralInfo.UnitL, -d1, scale)
        sectiongraphics.drawHorDim(-w1 / 2, H / 2, w1 / 2, H / 2, "Wtop=" & w1 & GeneralInfo.UnitL, d1, scale)
        sectiongraphics.drawHorDim(-wo / 2, -H / 2, wo / 2, -H / 2, "Wbot=" & wo & GeneralInfo.UnitL, -d1, scale)

    End Sub
    Public Overrides Function getH() ' returns girder depth
        Return Me.H
    End Function
    ''' <summary>
    ''' Each vertex is three floats with the first one 0, so the section lies in the local y-z
    ''' plane. Points 0-7 are the outline and 8-11 are the void, 36 floats in all.
    ''' </summary>
    Sub SectionVertices() 'close
        'define vertices of the section
        girders(0).verticesBasic = {0.0F, CSng(-w1 / 2), 0.0F, 0.0F, CSng(w1 / 2), 0.0F, 0.0F, CSng(w1 / 2), CSng(-tfu), 0.0F, CSng(w1 / 2 - wb), CSng(-tfu), 0.0F, CSng(wo / 2), CSng(-H), 0.0F, CSng(-wo / 2), CSng(-H), 0.0F, CSng(-w1 / 2 + wb), CSng(-tfu), 0.0F, CSng(-w1 / 2), CSng(-tfu), 0.0F, CSng(-w1 / 2 + wb + hw), CSng(-tfu), 0.0F, CSng(w1 / 2 - wb - hw), CSng(-tfu), 0.0F, CSng(wo / 2 - hw + Hh), CSng(-H + tfb), 0.0F, CSng(-wo / 2 + hw - Hh), CSng(-H + tfb)}
    End Sub

    Sub SectionIndices() 'close
        'define the 3D beam
        girders(0).indices = {0, 7, 2, 1, 6, 5, 11, 8, 9, 10, 4, 3, 11, 5, 4, 10}
    End Sub

    Sub SectionColors() 'close
        ' define all super concrete colors (reinforced)
        ReDim girders(0).colors(35)
        For i = 1 To 12
            girders(0).colors(3 * i - 3) = 0.9 - (i) / 12 * 0.6
            girders(0).colors(3 * i - 2) = 0.9 - (i) / 12 * 0.6
            girders(0).colors(3 * i - 1) = 0.9 - (i) / 12 * 0.6
        Next
    End Sub

    Sub SideIndices() 'close
        ' to build the deck sides the idea is to use this peculiar sequence and place a linear automatic method to select them
        ' start by point 0 
        Dim offset As Integer = 0
        ' tran equals the 12 vertices per section, so index minus 12 is the same point on the
        ' neighbouring section. Each group of four is one side quad. The outline closes with 7 to
        ' 0 and the void with 11 to 8.
        Dim tran As Integer = 12
        girders(0).sideindices = {offset, offset + 1, offset + 1 - tran, offset - tran, offset + 1, offset + 2, offset + 2 - tran, offset + 1 - tran, offset + 2, offset + 3, offset + 3 - tran, offset + 2 - tran, offset + 3, offset + 4, offset + 4 - tran, offset + 3 - tran, offset + 4, offset + 5, offset + 5 - tran, offset + 4 - tran, offset + 5, offset + 6, offset + 6 - tran, offset + 5 - tran, offset + 6, offset + 7, offset + 7 - tran, offset + 6 - tran, offset + 7, offset + 0, offset + 0 - tran, offset + 7 - tran, offset + 8, offset + 9, offset + 9 - tran, offset + 8 - tran, offset + 9, offset + 10, offset + 10 - tran, offset + 9 - tran, offset + 10, offset + 11, offset + 11 - tran, offset + 10 - tran, offset + 11, offset + 8, offset + 8 - tran, offset + 11 - tran}

    End Sub

    Sub WireIndices() 'close
        'define the 3D beam indices
        Dim offset As Integer = 0
        ' These are line pairs around the outline and around the void, each loop closing back to
        ' its first point.
        girders(0).Wireindices = {offset + 0, offset + 1, offset + 1, offset + 2, offset + 2, offset + 3, offset + 3, offset + 4, offset + 4, offset + 5, offset + 5, offset + 6, offset + 6, offset + 7, offset + 7, offset + 0, offset + 8, offset + 9, offset + 9, offset + 10, offset + 10, offset + 11, offset + 11, offset + 8}

    End Sub

    Sub WireColors() 'close
        ' define all super concrete colors (reinforced)
        ReDim girders(0).wirecolors(35)

    End Sub

    Sub WireSideIndices() 'close

        'also wires should be represented!!!
        ' to build the deck sides the idea is to use this peculiar sequence and place a linear automatic method to select them
        ' start by point 0 
        Dim offset As Integer = 0
        Dim tran As Integer = 12
        ' Each vertex is paired with its counterpart 12 indices back, giving lines along the deck.
        girders(0).wireSideIndices = {offset, offset - tran, offset + 1, offset + 1 - tran, offset + 2, offset + 2 - tran, offset + 3, offset + 3 - tran, offset + 4, offset + 4 - tran, offset + 5, offset + 5 - tran, offset + 6, offset + 6 - tran, offset + 7, offset + 7 - tran, offset + 8, offset + 8 - tran, offset + 9, offset + 9 - tran, offset + 10, offset + 10 - tran, offset + 11, offset + 11 - tran}

    End Sub

    ''' <summary>
    ''' per 0 returns this section's sizes and per 1 returns sec2's. For example, w1 of 6 to 8 at
    ''' per 0.25 gives 6.5. cellsnum, tilt and the material always come from this section.
    ''' </summary>
    Public Overrides Function getIntermediateSectionLinear(ByVal sec2 As Object, ByVal per As Double)
        Dim sec As New boxgirderSection
        sec.name = "intermediate"
        sec.w1 = Me.w1 + (sec2.w1 - Me.w1) * per ' deck layout width
        sec.wo = Me.wo + (sec2.wo - Me.wo) * per ' width of the bottom narrow side
        sec.H = Me.H + (sec2.H - Me.H) * per ' total deck depth
        sec.tfu = Me.tfu + (sec2.tfu - Me.tfu) * per ' depth of deck top flange
        sec.tfb = Me.tfb + (sec2.tfb - Me.tfb) * per 'depth of bottom flange
        sec.tw = Me.tw + (sec2.tw - Me.tw) * per 'diameter of the press down web


        sec.wb = Me.wb + (sec2.wb - Me.wb) * per ' saucer projections along local x
        sec.tiw = Me.tiw + (sec2.tiw - Me.tiw) * per
        sec.matId = Me.matId
        sec.matType = Me.matType
        sec.tilt = Me.tilt

        sec.cellsnum = Me.cellsnum
        sec.hw = sec.tw * Math.Sqrt((sec.w1 / 2 - sec.wb - sec.wo / 2) ^ 2 + (sec.H - sec.tfu - sec.tfb) ^ 2) / (sec.H - sec.tfu - sec.tfb)
        sec.Hh = sec.tfb * (sec.w1 / 2 - sec.wb - sec.wo / 2) / (sec.H - sec.tfu - sec.tfb)

        sec.genericSectionasSpine()
        Return sec
    End Function

    ''' <summary>
    ''' The spline indices 0-7 must match the order in GetSplineValue.
    ''' </summary>
    Public Overrides Function getIntermediateSection(ByRef Li As Double, ByRef splineList As ParabolaSectionData)
        Dim sec As New boxgirderSection
        sec.name = "intermediate"

        sec.w1 = splineList.splines(0).SplineValue(Li) ' deck layout width
        sec.wo = splineList.splines(1).SplineValue(Li) ' width of the bottom narrow side
        sec.H = splineList.splines(2).SplineValue(Li) ' total deck depth
        sec.tfu = splineList.splines(3).SplineValue(Li) ' depth of deck top flange
        sec.tfb = splineList.splines(4).SplineValue(Li) 'depth of bottom flange
        sec.tw = splineList.splines(5).SplineValue(Li) 'diameter of the press down web

        sec.wb = splineList.splines(6).SplineValue(Li) ' saucer projections along local x
        sec.tiw = splineList.splines(7).SplineValue(Li)
        sec.matId = matId
        sec.matType = matType
        sec.tilt = tilt

        sec.cellsnum = Me.cellsnum
        sec.hw = sec.tw * Math.Sqrt((sec.w1 / 2 - sec.wb - sec.wo / 2) ^ 2 + (sec.H - sec.tfu - sec.tfb) ^ 2) / (sec.H - sec.tfu - sec.tfb)
        sec.Hh = sec.tfb * (sec.w1 / 2 - sec.wb - sec.wo / 2) / (sec.H - sec.tfu - sec.tfb)

        sec.genericSectionasSpine()
        Return sec
    End Function

    'method to extract polynomial parameters
    Public Overrides Function GetSplineValue(ByVal i) As Object
        'this function will extract the i-th sppline convenient values
        Select Case i
            'its order will follow the input spline function,
            Case 0
                '   w1
                Return Me.w1
            Case 1
                'and this version aims at having the returning object convenietly 
                'inserted
                '   width of the bottom narrow side
                Return Me.wo
            Case 2
                '   H
                Return Me.H

            Case 3
                '  depth of deck top flange
                Return Me.tfu
            Case 4
                '  depth of bottom flange
                Return Me.tfb
            Case 5
                '  tw
                Return Me.tw
            Case 6
                '  wb
                Return Me.wb
            Case 7
                'thickness of the inner webs
                Return Me.tiw
        End Select
    End Function
    ''' <summary>
    ''' This count must equal the number of cases in GetSplineValue. An i outside 0-7 returns
    ''' Nothing.
    ''' </summary>
    Public Overrides Function SplineParNum()
        Return 8
    End Function
End Class
