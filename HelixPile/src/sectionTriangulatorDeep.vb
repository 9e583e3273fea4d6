' Copies a deep-excavation design section into a deepSectionGenerator and gives deep copies of
' generator and terrain objects. extractData walks every stage index to build left, middle and
' optional right ground polylines with matching horizontal water lines. It then copies the project
' bounds, the wall or walls, three result points per wall elevation and the supports of one kept
' type into the generator's collections. Right-wall data is read from Staging(1) only when the
' section uses a right wall. The two Convert functions return copies made by an XML serialize and
' deserialize round trip in memory.
Imports MOD_WallResults

Module sectionTriangulatorDeep

    ''' <summary>
    ''' trigen's lists are only appended to here, never cleared, so calling this twice on the same
    ''' generator duplicates every polyline, point and support.
    ''' </summary>
    Friend Sub extractData(ByRef trigen As CalnotoCad.deepSectionGenerator, DSindex As Integer,
                                            ByRef P3 As MOD_3D_Project.Project3D_Deep)

        'extract all geometry data
        Dim DS As MOD_DesignSection.DesignSection = P3.DesignSections(DSindex)

        'Extracting surfaces
        Dim nPts As Integer = DS.GetNumberOfStages

        ' Indices run from 0 through the stage count inclusive, so a section reporting 3 stages
        ' gives 4 passes. waterSurfaces gets two lines per pass, or three with a right wall, in
        ' left, middle, right order.
        For st = 0 To nPts


            Dim leftsuface As New CalnotoCad.sPolylineType("LEFT_SURFACE", "ByLayer")
            For Each Sdeep In DS.Staging(0).S(st).SurfaceL
                leftsuface.addVertex(New CalnotoCad.sVertexType(Sdeep.X, Sdeep.Y, 0))
            Next
            trigen.surfacesLeft.Add(leftsuface)

            Dim middlesuface As New CalnotoCad.sPolylineType("MIDDLE_SURFACE", "ByLayer")
            ' The middle ground is taken from SurfaceR of Staging(0), not from Staging(1).
            For Each Sdeep In DS.Staging(0).S(st).SurfaceR
                middlesuface.addVertex(New CalnotoCad.sVertexType(Sdeep.X, Sdeep.Y, 0))
            Next
            trigen.surfacesMid.Add(middlesuface)

            Dim rightsuface As New CalnotoCad.sPolylineType("RIGHT_SURFACE", "ByLayer")
            If DS.UseRightWall Then
                For Each Sdeep In DS.Staging(1).S(st).SurfaceR
                    rightsuface.addVertex(New CalnotoCad.sVertexType(Sdeep.X, Sdeep.Y, 0))
                Next
                trigen.surfacesRight.Add(rightsuface)
            End If

            ' Water lines span from the first to the last surface vertex at one level, so each
            ' surface needs at least one vertex.
            Dim xleft0 As Double = leftsuface.vertex(0).x
            Dim xleft1 As Double = leftsuface.vertex(leftsuface.maxVertex).x

            Dim water0 As New CalnotoCad.sPolylineType("LEFT_WATER", "ByLayer")
            Dim y0 As Double = DS.Water(0, st).Z
            water0.addVertex(xleft0, y0, 0)
            water0.addVertex(xleft1, y0, 0)
            trigen.waterSurfaces.Add(water0)

            Dim y1 As Double
            ' The middle water uses the second water level when walls exist. The left and right
            ' water lines both use the first level, y0.
            If DS.GetNumberOfWalls > 0 Then y1 = DS.Water(1, st).Z Else y1 = y0

            Dim xmid0 As Double = middlesuface.vertex(0).x
            Dim xmid1 As Double = middlesuface.vertex(middlesuface.maxVertex).x

            Dim water1 As New CalnotoCad.sPolylineType("MIDDLE_WATER", "ByLayer")
            water1.addVertex(xmid0, y1, 0)
            water1.addVertex(xmid1, y1, 0)
            trigen.waterSurfaces.Add(water1)

            If DS.UseRightWall Then
                Dim xRight0 As Double = rightsuface.vertex(0).x
                Dim xRight1 As Double = rightsuface.vertex(rightsuface.maxVertex).x

                Dim water2 As New CalnotoCad.sPolylineType("RIGHT_WATER", "ByLayer")
                water2.addVertex(xRight0, y0, 0)
                water2.addVertex(xRight1, y0, 0)
                trigen.waterSurfaces.Add(water2)
            End If


        Next

        trigen.piTop = DS.ProjectInfo.Top
        trigen.piBottom = DS.ProjectInfo.Bottom
        trigen.piLeft = DS.ProjectInfo.Left
        trigen.piRight = DS.ProjectInfo.Right

        'Extracting sheetpiles
        Dim wres As WallResults = DS.Staging(0).Wres
        Dim wall As WallInstance = DS.Staging(0).MyWall

        ' The width comes from calling W() on the wall instance; the same width also places the
        ' result points below.
        Dim wallLeft As New CalnotoCad.deepSectionGenerator.generatorWall With {.L = wall.L, .w = wall.W(), .x = wall.X,
            .top = wall.Top}

        trigen.Wall0 = wallLeft 'end wall

        If DS.UseRightWall Then
            trigen.useRightWall = True
            Dim wall1 As WallInstance = DS.Staging(1).MyWall
            Dim wAllRight As New CalnotoCad.deepSectionGenerator.generatorWall With {.L = wall1.L, .w = wall1.W(), .x = wall1.X,
                .top = wall1.Top}

            trigen.Wall1 = wAllRight


        End If

        ' The counter is shared by both walls. If the left wall has 5 elevations its points are
        ' LL0..LL4, LM0..LM4 and LR0..LR4, and the right wall's start at RL5.
        Dim n As Integer = 0

        If wres.RES.EL IsNot Nothing Then

            For i = 0 To wres.RES.EL.Length - 1

                ' Each result elevation gives a row of three points: left face at X, centre at X +
                ' W/2 and right face at X + W. For example X 2 and W 0.6 give 2, 2.3 and 2.6.
                Dim pointLeft As New CalnotoCad.sTopoPointType(New CalnotoCad.sVertexType(wall.X, wres.RES.EL(i), 0))
                Dim pointMid As New CalnotoCad.sTopoPointType(New CalnotoCad.sVertexType(wall.X + wall.W() / 2, wres.RES.EL(i), 0))
                Dim pointRight As New CalnotoCad.sTopoPointType(New CalnotoCad.sVertexType(wall.X + wall.W(), wres.RES.EL(i), 0))


                pointLeft.name = "LL" + n.ToString
                pointMid.name = "LM" + n.ToString
                pointRight.name = "LR" + n.ToString

                trigen.pointArray.Add(pointLeft)
                trigen.pointArray.Add(pointMid)
                trigen.pointArray.Add(pointRight)
                n = n + 1

            Next
        End If

        'Extracting right elementary points
        If DS.UseRightWall Then
            Dim wres1 As WallResults = DS.Staging(1).Wres
            Dim wall1 As WallInstance = DS.Staging(1).MyWall

            If wres1.RES.EL IsNot Nothing Then

                For i = 0 To wres1.RES.EL.Length - 1

                    Dim pointLeft As New CalnotoCad.sTopoPointType(New CalnotoCad.sVertexType(wall1.X, wres1.RES.EL(i), 0))
                    Dim pointMid As New CalnotoCad.sTopoPointType(New CalnotoCad.sVertexType(wall1.X + wall1.W() / 2, wres1.RES.EL(i), 0))
                    Dim pointRight As New CalnotoCad.sTopoPointType(New CalnotoCad.sVertexType(wall1.X + wall1.W(), wres1.RES.EL(i), 0))

                    pointLeft.name = "RL" + n.ToString
                    pointMid.name = "RM" + n.ToString
                    pointRight.name = "RR" + n.ToString

                    trigen.pointArray.Add(pointLeft)
                    trigen.pointArray.Add(pointMid)
                    trigen.pointArray.Add(pointRight)
                    n = n + 1

                Next
            End If
        End If


        ' Only typeRagTop supports are passed on, and the support's Z becomes the generator's y.
        For Each supp As MOD_Supports.Support In DS.Supports

            If supp.Type = MOD_Supports.TypesOfSupport.typeRagTop Then

                Dim D As CalnotoCad.deepSectionGenerator.generatorSupport = New CalnotoCad.deepSectionGenerator.generatorSupport()
                d.type = supp.Type
                d.x = supp.X
                d.y = supp.Z
                d.angle = supp.Angle
                d.Lfix = supp.Lfix
                d.Lfree = supp.Lfree
                trigen.supports.Add(d)

            End If
        Next

    End Sub


    ''' <summary>
    ''' Returns a new instance by serializing to a memory stream and reading it back, so only
    ''' members XmlSerializer handles are carried over. The argument itself is left unchanged
    ''' despite ByRef.
    ''' </summary>
    Public Function ConvertTrigenClasses(ByRef trigen As CalnotoCad.deepSectionGenerator) As CalnotoCad.deepSectionGenerator

        Dim serializer = New System.Xml.Serialization.XmlSerializer(GetType(CalnotoCad.deepSectionGenerator))

        Dim stream = New System.IO.MemoryStream()
        Dim writer = New System.IO.StreamWriter(stream)
        serializer.Serialize(writer, trigen)
        ' The stream is rewound so the reader starts at the beginning of the XML just written.
        stream.Position = 0

        Dim serializer1 = New System.Xml.Serialization.XmlSerializer(GetType(CalnotoCad.deepSectionGenerator))
        Dim reader = New System.IO.StreamReader(stream)
        Return CType(serializer1.Deserialize(reader), CalnotoCad.deepSectionGenerator)

    End Function

    ''' <summary>
    ''' Same round trip as ConvertTrigenClasses, applied to an sDtmLite.
    ''' </summary>
    Public Function ConvertDtmLiteClasses(ByRef dtmtri As CalnotoCad.sDtmLite) As CalnotoCad.sDtmLite

        Dim serializer = New System.Xml.Serialization.XmlSerializer(GetType(CalnotoCad.sDtmLite))
        Dim stream = New System.IO.MemoryStream()
        Dim writer = New System.IO.StreamWriter(stream)
        serializer.Serialize(writer, dtmtri)
        stream.Position = 0
        Dim serializer1 = New System.Xml.Serialization.XmlSerializer(GetType(CalnotoCad.sDtmLite))
        Dim reader = New System.IO.StreamReader(stream)
        Return CType(serializer1.Deserialize(reader), CalnotoCad.sDtmLite)

    End Function


End Module
