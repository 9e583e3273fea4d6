' Translates between DXF drawings, read and written through the netDxf library, and the project's
' own entity types. Import loads a file, copies every layer, takes the seven supported entity
' kinds from one layout, turns each DXF block into a block definition, and turns each insert on
' that layout into a block reference. Export goes the other way: layers and a dash line type come
' first, then each entity kind, then dimension styles and dimensions, block definitions, inserts,
' and finally topo points as attribute-carrying blocks. The three dimension-style fields are the
' only state the export steps share, so exportToDoc must create them before any dimension is
' converted.
Imports netDxf
Imports netDxf.Tables
Imports netDxf.Entities
Imports netDxf.Blocks

Namespace CalnotoCad
''' <summary>
''' Holds no drawing data of its own: each import call fills the collection or project it is given,
''' and each export call fills the DxfDocument it is given.
''' </summary>
Friend Class netDXF_IO
    Dim s_LineBreak As String = Environment.NewLine
    Private noLocale As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
    ''' <summary>
    ''' These styles are created only by exportToDoc, and only when the project has at least one
    ''' linear or angular dimension; entityToNetDxfEntity reads them when it builds dimensions.
    ''' </summary>
    Dim dimStyle As DimensionStyle
    Dim dimStyleNoExt As DimensionStyle
    Dim dimStyleAng As DimensionStyle
    '=========================REAGING========================================
    Public Sub New()
    End Sub
    ''' <summary>
    ''' The colour becomes Val of the layer colour's text, made non-negative with Math.Abs, so text
    ''' with no leading number gives 0. Lineweight and line type are stored as the raw value and the
    ''' name.
    ''' </summary>
    Public Function readLayer(ByVal inlayer As netDxf.Tables.Layer) As sLayerClass
        Dim newLayer As New sLayerClass With {
            .acadColor = Math.Abs(Val(inlayer.Color.ToString)),
            .name = inlayer.Name,
            .isLayerLocked = inlayer.IsLocked,
            .isLayerON = inlayer.IsVisible,
            .isLayerFrozen = inlayer.IsFrozen,
            .lineWeight = inlayer.Lineweight.Value, '1 = 0.01mm
            .linetype = inlayer.LineType.Name
        }
        Return newLayer
    End Function
    ''' <summary>
    ''' Copies the properties every entity shares into an object that has already been created.
    ''' Colour goes through inColor, so "ByLayer" becomes 256, and layer and line type are kept only
    ''' by name.
    ''' </summary>
    Function readBase(ByRef inEntity As sEntityGeneric, ByRef inDxfEntity As EntityObject) As Boolean
        inEntity.color = inColor(inDxfEntity.Color.ToString)
        inEntity.layer = inDxfEntity.Layer.Name
        inEntity.lineWeight = inDxfEntity.Lineweight.Value
        inEntity.lineType = inDxfEntity.LineType.Name
        inEntity.lineTypeScale = inDxfEntity.LineTypeScale
    End Function

    ''' <summary>
    ''' The centre, radius and angles are copied exactly as netDxf holds them; entityToNetDxfEntity
    ''' applies its own angle arithmetic when an arc is written back.
    ''' </summary>
    Public Function readArc(ByVal inEntity As Arc) As sArcType
        Dim newEnt As New sArcType
        readBase(newEnt, inEntity)
        newEnt.center.x = inEntity.Center.X
        newEnt.center.y = inEntity.Center.Y
        newEnt.center.z = inEntity.Center.Z
        newEnt.radius = inEntity.Radius
        newEnt.startAngle = inEntity.StartAngle
        newEnt.endAngle = inEntity.EndAngle
        Return newEnt
    End Function
    ''' <summary>
    ''' Only two vertices are written, slots 0 and 1, so the new slineType must already expose both
    ''' of them.
    ''' </summary>
    Public Function readLine(ByVal inline As Line) As slineType
        Dim newline As New slineType
        readBase(newline, inline)
        newline.vertex(0).x = inline.StartPoint.X
        newline.vertex(0).y = inline.StartPoint.Y
        newline.vertex(0).z = inline.StartPoint.Z

        newline.vertex(1).x = inline.EndPoint.X
        newline.vertex(1).y = inline.EndPoint.Y
        newline.vertex(1).z = inline.EndPoint.Z
        Return newline
    End Function
    ''' <summary>
    ''' A lightweight polyline is planar, so each vertex gets z = 0 and the plane's height is kept
    ''' in elevation instead. Bulges are copied vertex by vertex, in order.
    ''' </summary>
    Public Function readLwPolyline(ByVal inPoly As LwPolyline) As sPolylineType
        Dim newPoly As New sPolylineType
        readBase(newPoly, inPoly)
        For Each vert As LwPolylineVertex In inPoly.Vertexes
            Dim newVert As New sPolylineVertexType(vert.Location.X, vert.Location.Y, 0)
            newVert.bulge = vert.Bulge
            newPoly.addVertex(newVert)
        Next
        newPoly.closed = inPoly.IsClosed
        newPoly.elevation = inPoly.Elevation
        Return newPoly
    End Function
    ''' <summary>
    ''' Unlike the lightweight reader, this one keeps each vertex's z, copies no bulge and sets no
    ''' elevation.
    ''' </summary>
    Public Function readPolyline(ByVal inPoly As Polyline) As sPolylineType
        Dim newPoly As New sPolylineType
        readBase(newPoly, inPoly)
        For Each verte As PolylineVertex In inPoly.Vertexes
            Dim newVert As New sPolylineVertexType(verte.Location.X, verte.Location.Y, verte.Location.Z)
            newPoly.addVertex(newVert)
        Next
        newPoly.closed = inPoly.IsClosed
        Return newPoly
    End Function
    Public Function readCircle(ByVal inCircle As Circle) As sCircleType
        Dim newCircle As New sCircleType
        readBase(newCircle, inCircle)
        newCircle.center.x = inCircle.Center.X
        newCircle.center.y = inCircle.Center.Y
        newCircle.center.z = inCircle.Center.Z
        newCircle.radius = inCircle.Radius

        Return newCircle
    End Function
    Public Function readText(ByVal inText As Text) As sTextType
        Dim newText As New sTextType
        readBase(newText, inText)

        newText.insertP.x = inText.Position.X
        newText.insertP.y = inText.Position.Y
        newText.insertP.z = inText.Position.Z
        newText.ht = CSng(inText.Height)
        newText.rotation = CSng(inText.Rotation)
        newText.text = inText.Value
        ' Alignment is copied only when it differs from BaselineLeft; for BaselineLeft the
        ' sTextType keeps whatever alignment it has from construction.
        If inText.Alignment <> TextAlignment.BaselineLeft Then
            newText.alignment = inText.Alignment
        End If
        Return newText
    End Function
    Public Function readPoint(ByVal inPoint As Point) As sPointType
        Dim newPoint As New sPointType
        readBase(newPoint, inPoint)

        newPoint.position.x = inPoint.Location.X
        newPoint.position.y = inPoint.Location.Y
        newPoint.position.z = inPoint.Location.Z
        Return newPoint
    End Function
    ''' <summary>
    ''' Loads the file and reads its "Model" layout into a new collection, which is registered as a
    ''' block definition under blockName and also returned. If the load returns Nothing, the result
    ''' is Nothing. A load that throws is not caught here.
    ''' </summary>
    Public Function importAsBlock(pr As classProject, ByVal fname As String, blockName As String) As classEntitiesCollection
        Dim doc As DxfDocument = DxfDocument.Load(fname)
        If doc IsNot Nothing Then
            Dim newEnts As New classEntitiesCollection
            Call importEntities(newEnts, doc, "Model")
            ' The layers read from the file are added to the project first, and the project's
            ' layer list is then assigned to the block, so the block and the drawing refer to the
            ' same set of layer names.
            For Each newl As Object In newEnts.layers
                pr.entities.addLayer(newl)
            Next
            newEnts.layers = pr.entities.layers
            Call pr.addBlockDefinition(blockName, newEnts)
            Return newEnts
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Appends to the collection it is given rather than replacing its contents. Every layer in the
    ''' document is added, but an entity is added only when its owner's layout has exactly the
    ''' requested name; an empty name means "Model". Entity kinds other than the seven looped here
    ''' are skipped.
    ''' </summary>
    Public Function importEntities(ByRef entities As classEntitiesCollection, ByRef inDoc As DxfDocument, fromLayout As String) As classEntitiesCollection
        If inDoc IsNot Nothing Then
            Dim thelayout As String
            If fromLayout = "" Then
                thelayout = "Model"
            Else
                thelayout = fromLayout
            End If
            'first add the layer definitions
            For Each inlayer As netDxf.Tables.Layer In inDoc.Layers
                entities.addLayer(readLayer(inlayer))
            Next
            'next read the entities
            'lines
            For Each inline As netDxf.Entities.Line In inDoc.Lines
                ' The comparison is a plain string match, so an entity on a paper-space layout is
                ' left out when "Model" is requested, and the other way round.
                If inline.Owner.Record.Layout.Name = thelayout Then
                    entities.addLine(readLine(inline))
                End If
            Next
            'LwPolylines
            For Each inPoly As netDxf.Entities.LwPolyline In inDoc.LwPolylines
                If inPoly.Owner.Record.Layout.Name = thelayout Then
                    entities.addPolyline(readLwPolyline(inPoly))
                End If
            Next
            'Polylines
            For Each inPoly As netDxf.Entities.Polyline In inDoc.Polylines
                If inPoly.Owner.Record.Layout.Name = thelayout Then
                    entities.addPolyline(readPolyline(inPoly))
                End If
            Next
            'texts
            For Each inText As netDxf.Entities.Text In inDoc.Texts
                If inText.Owner.Record.Layout.Name = thelayout Then
                    entities.addLabel(readText(inText))
                End If
            Next
            'points
            For Each inPoint As netDxf.Entities.Point In inDoc.Points
                If inPoint.Owner.Record.Layout.Name = thelayout Then
                    entities.addPoint(readPoint(inPoint))
                End If
            Next

            'Circles
            For Each inCircle As netDxf.Entities.Circle In inDoc.Circles
                If inCircle.Owner.Record.Layout.Name = thelayout Then
                    entities.addCircle(readCircle(inCircle))
                End If
            Next
            'Arcs
            For Each inArc As netDxf.Entities.Arc In inDoc.Arcs
                If inArc.Owner.Record.Layout.Name = thelayout Then
                    entities.addArc(readArc(inArc))
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' A load that throws shows its error message. A load that returns Nothing shows a message instead.
    ''' </summary>
    Public Sub import(ByRef pr As classProject, ByVal fname As String, fromLayout As String)
        ' Defaults to "Model" in the same way as importEntities, so that the entity filter and the
        ' insert filter further down use the same layout name.
        Dim thelayout As String
        If fromLayout = "" Then
            thelayout = "Model"
        Else
            thelayout = fromLayout
        End If
        Dim doc As DxfDocument

        ' Loading may throw on a malformed file; the message is shown and nothing is added to the
        ' project.
        Try
            doc = DxfDocument.Load(fname)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Problem importing")
            Return
        End Try

        If doc IsNot Nothing Then
            Call importEntities(pr.entities, doc, thelayout)
            'next the blocks from the blocklibrary
            For Each blc As Block In doc.Blocks
                ' Each DXF block becomes its own collection marked as a block and is stored under
                ' the block's name. Unlike top-level entities, the entities of a block are not
                ' filtered by layout.
                Dim newBlock As New classEntitiesCollection
                newBlock.isBlock = True
                For Each ent As netDxf.Entities.EntityObject In blc.Entities
                    ' Handles the same seven kinds as importEntities; any other entity type inside
                    ' a block falls through the Select Case and is dropped.
                    Select Case ent.Type
                        Case EntityType.Line
                            Dim inline As netDxf.Entities.Line = ent
                            newBlock.addLine(readLine(inline))

                        Case EntityType.Polyline
                            Dim inPoly As netDxf.Entities.Polyline = ent
                            newBlock.addPolyline(readPolyline(inPoly))

                        Case EntityType.LwPolyline
                            Dim inPoly As netDxf.Entities.LwPolyline = ent
                            newBlock.addPolyline(readLwPolyline(inPoly))

                        Case EntityType.Text
                            Dim inText As netDxf.Entities.Text = ent
                            newBlock.addLabel(readText(inText))

                        Case EntityType.Point
                            Dim inPoint As netDxf.Entities.Point = ent
                            newBlock.addPoint(readPoint(inPoint))

                        Case EntityType.Circle
                            Dim inCircle As netDxf.Entities.Circle = ent
                            newBlock.addCircle(readCircle(inCircle))

                        Case EntityType.Arc
                            Dim inArc As netDxf.Entities.Arc = ent
                            newBlock.addArc(readArc(inArc))
                    End Select
                Next
                ' Blocks use the project's layer list, which importEntities has already extended
                ' with this file's layers.
                newBlock.layers = pr.entities.layers
                Call pr.addBlockDefinition(blc.Name, newBlock)
                'next do the insertions.
            Next
            ' Runs after every block definition has been registered, so each reference's blockName
            ' refers to a definition that was stored during this same import.
            For Each inins As Insert In doc.Inserts
                If inins.Owner.Record.Layout.Name = thelayout Then 'Note that Insert is derived from EntityObject 
                    Dim blockRef As New sBlockReference
                    blockRef.position.x = inins.Position.X
                    blockRef.position.y = inins.Position.Y
                    blockRef.position.z = inins.Position.Z

                    blockRef.scale.x = inins.Scale.X
                    blockRef.scale.y = inins.Scale.Y
                    blockRef.scale.z = inins.Scale.Z

                    blockRef.rotation = inins.Rotation
                    blockRef.blockName = inins.Block.Name
                    blockRef.layer = inins.Layer.Name
                    pr.entities.addBlockRef(blockRef)
                End If
            Next
        Else
            ' Reached only when Load returns Nothing without throwing.
            MsgBox("Problem importing", MsgBoxStyle.Exclamation, "Error")
        End If
    End Sub

    ''' <summary>
    ''' The text "ByLayer" maps to 256; any other text goes through Val, so "7" gives 7 and text
    ''' with no leading number gives 0. The number is returned as a String because that is the
    ''' function's return type.
    ''' </summary>
    Function inColor(ByVal colString As String) As String
        If colString.ToString = "ByLayer" Then
            Return 256 'ByLayer
        Else
            Return Val(colString.ToString)
        End If

    End Function
    '=========================EXPORTING========================================
    Function entityToNetDxfEntity(ByVal ent As sEntityGeneric) As netDxf.Entities.EntityObject
        ' Converts one project entity into a new netDxf entity. The first TypeOf branch that
        ' matches decides the kind. An unlisted type leaves newDxfEnt as Nothing, which skips the
        ' shared styling at the end, and Nothing is returned to the caller.
        ent.GetType()
        Dim newDxfEnt As netDxf.Entities.EntityObject = Nothing

        If TypeOf ent Is slineType Then
            Dim theT As slineType = ent
            ' The line is built from Vector2 points, so the z values of both vertices are not
            ' written.
            Dim basePoint As New Vector2(theT.vertex(0).x, theT.vertex(0).y)
            Dim secondVertex As New Vector2(theT.vertex(1).x, theT.vertex(1).y)
            newDxfEnt = New netDxf.Entities.Line(basePoint, secondVertex)

        ElseIf TypeOf ent Is sHatchType Then
            Dim theT As sHatchType = CType(ent, sHatchType)
            Dim boundary As New List(Of LwPolylineVertex)
            Dim pattern As New HatchPattern(theT.pattern) With {.Type = HatchType.Predefined, .Scale = 0.05, .Angle = 1}
            Dim boundaryEntities As New List(Of netDxf.Entities.EntityObject)

            For Each vertt As sPolylineVertexType In theT.vertex
                boundary.Add(New LwPolylineVertex(vertt.x, vertt.y, vertt.bulge))
            Next
            ' The hatch's vertices, bulges included, form a single closed lightweight polyline,
            ' which is used as the only boundary path.
            Dim polyPath As New netDxf.Entities.LwPolyline(boundary, False) With {.IsClosed = True}
            boundaryEntities.Add(polyPath)

            Dim path As New HatchBoundaryPath(boundaryEntities)
            Dim boundaryPaths As New List(Of HatchBoundaryPath)
            boundaryPaths.Add(path)

            newDxfEnt = New Entities.Hatch(HatchPattern.Solid, boundaryPaths, False)
            ' Fill colour is applied only for the indexes 1 to 255. The shared block at the end
            ' runs afterwards and replaces it whenever ent.color is also in 1 to 255, so the fill
            ' colour remains only when the entity colour is outside that range.
            Dim colInt As Integer = Val(theT.fillColor)
            If colInt > 0 And colInt <= 255 Then
                newDxfEnt.Color = New AciColor(CShort(colInt))
            End If

        ElseIf TypeOf ent Is sPolylineType Then
            Dim pl As sPolylineType = ent
            Dim vertices As New List(Of LwPolylineVertex)
            For Each pvert As sPolylineVertexType In pl.vertex
                ' Each vertex's z is dropped here, while its bulge is kept.
                Dim newVert As New LwPolylineVertex(pvert.x, pvert.y, 0)
                newVert.Bulge = pvert.bulge
                vertices.Add(newVert)
            Next
            newDxfEnt = New netDxf.Entities.LwPolyline(vertices, False) With {.IsClosed = pl.closed}

        ElseIf TypeOf ent Is sTextType Then
            Dim theT As sTextType = CType(ent, sTextType)
            Dim insP As New Vector3(theT.insertP.x, theT.insertP.y, theT.insertP.z)
            ' The text is trimmed before it is written, so surrounding spaces do not survive a
            ' round trip.
            Dim text As String = theT.text.Trim
            Dim theTxt As New netDxf.Entities.Text(text, insP, theT.ht)
            theTxt.Rotation = theT.rotation
            ' Alignment is set only for values above 0; otherwise netDxf's default for a new Text
            ' stays in place.
            If theT.alignment > 0 Then theTxt.Alignment = theT.alignment
            newDxfEnt = theTxt

        ElseIf TypeOf ent Is sCircleType Then
            Dim theC As sCircleType = CType(ent, sCircleType)
            Dim theCenter As New Vector3(theC.center.x, theC.center.y, theC.center.z)
            newDxfEnt = New netDxf.Entities.Circle(theCenter, theC.radius)

        ElseIf TypeOf ent Is sArcType Then
            Dim theA As sArcType = CType(ent, sArcType)
            Dim theCenter As New Vector3(theA.center.x, theA.center.y, theA.center.z)
            ' VB's Mod keeps the sign of the dividend. With a start angle of 30 and an end angle
            ' of 90: ang2 = |360 + 30 - 90| Mod 360 = 300, ang3 = -30 Mod 360 = -30, and ang4 =
            ' -(30 + 300) Mod 360 = -330. The arc is therefore written from -30 to -330.
            Dim ang2 As Double = (Math.Abs(360 + theA.startAngle - theA.endAngle)) Mod 360
            Dim ang3 As Double = -theA.startAngle Mod 360
            Dim ang4 As Double = -(theA.startAngle + ang2) Mod 360
            newDxfEnt = New netDxf.Entities.Arc(theCenter, theA.radius, ang3, ang4)

        ElseIf TypeOf ent Is sLinearDimension Then
            Dim theDim As sLinearDimension = CType(ent, sLinearDimension)
            '' IMPORTANT IF AUTOCAD DOWNLOADS UPDATE FOR DIMENSION IMPROVEMENTS

            Dim p1 As New Vector2(theDim.vertex(0).x, theDim.vertex(0).y)
            Dim p2 As New Vector2(theDim.vertex(1).x, theDim.vertex(1).y)
            Dim pC As New Vector2(p1.X + (p2.X - p1.X) / 2, p1.Y + (p2.Y - p1.Y) / 2)
            ' An orientation of 1 gives a dimension rotated to 90, an orientation of 2 gives one
            ' rotated to 0, and any other value gives an aligned dimension. In every case the
            ' stored offset is negated before it is passed to netDxf.
            If theDim.orientation = 1 Then
                'VERTICAL ORIENTATION
                Dim off As Double = theDim.dimOffset
                If Not theDim.useExtLines Then
                    'do not create extension lines. Useful if the extension origin is the same as the measured point (the points cannot lie on cad ent.)
                    Dim verticalDim As New netDxf.Entities.LinearDimension(p1, p2, -off, 90, dimStyleNoExt) 'VERTICAL DIMENSION
                    If theDim.textOverride IsNot Nothing Then
                        verticalDim.UserText = theDim.textOverride
                    End If
                    newDxfEnt = verticalDim
                Else
                    'DO CREATE THE EXTENSION LINES
                    Dim verticalDim As New netDxf.Entities.LinearDimension(p1, p2, -off, 90, dimStyle) 'VERTICAL DIMENSION
                    If theDim.textOverride IsNot Nothing Then
                        verticalDim.UserText = theDim.textOverride
                    End If
                    newDxfEnt = verticalDim
                End If

            ElseIf theDim.orientation = 2 Then
                'HORIZONTAL ORIENTATION
                Dim off As Double = theDim.dimOffset
                If Not theDim.useExtLines Then
                    'do not create extension lines. Useful if the extension origin is the same as the measured point (the points cannot lie on cad ent.)
                    Dim horizontalDim As New netDxf.Entities.LinearDimension(p1, p2, -off, 0, dimStyleNoExt) 'HORIZONTAL DIMENSION
                    If theDim.textOverride IsNot Nothing Then
                        horizontalDim.UserText = theDim.textOverride
                    End If
                    newDxfEnt = horizontalDim
                Else
                    'DO CREATE THE EXTENSION LINES
                    Dim horizontalDim As New netDxf.Entities.LinearDimension(p1, p2, -off, 0, dimStyle) 'HORIZONTAL DIMENSION
                    If theDim.textOverride IsNot Nothing Then
                        horizontalDim.UserText = theDim.textOverride
                    End If
                    newDxfEnt = horizontalDim
                End If
            Else
                'aligned
                Dim alignedDim As New netDxf.Entities.AlignedDimension(p1, p2, -theDim.dimOffset, dimStyle)
                If Not theDim.useExtLines Then
                    'do not create extension lines. Useful if the extension origin is the same as the measured point (the points cannot lie on cad ent.)
                    alignedDim.Style = dimStyleNoExt
                End If
                If theDim.textOverride IsNot Nothing Then
                    alignedDim.UserText = theDim.textOverride
                End If
                If theDim.useJagLine Then
                    'NEVER CREATE A JAG LINE IN THE DIMENSION
                End If
                newDxfEnt = alignedDim
            End If

        ElseIf TypeOf ent Is sAngularDimension Then
            Dim theDim As sAngularDimension = CType(ent, sAngularDimension)
            ' Each ray point comes from the angle vertex through the helper methods, using the
            ' angle of the ray's vertex and dimOffset; both measured lines then start at the
            ' vertex pC.
            Dim pC As New Vector2(theDim.angleVertex.x, theDim.angleVertex.y)
            Dim ang1 As sVertexType = theDim.angleVertex.themA_deg(theDim.angleVertex.ThemBproper(theDim.ray1Vertex).getAngleDeg, theDim.dimOffset)
            Dim ang2 As sVertexType = theDim.angleVertex.themA_deg(theDim.angleVertex.ThemBproper(theDim.ray2Vertex).getAngleDeg, theDim.dimOffset)
            Dim p1 As New Vector2(ang1.x, ang1.y)
            Dim p2 As New Vector2(ang2.x, ang2.y)
            newDxfEnt = New Entities.Angular2LineDimension(pC, p1, pC, p2, theDim.dimOffset, dimStyleAng)

        Else
        End If

        ' Styling shared by every kind, applied only when a conversion happened: colour, a new
        ' layer object by name, lineweight, line type by name, and line type scale.
        If Not IsNothing(newDxfEnt) Then
            ' Only ACI indexes 1 to 255 are written, so the ByLayer value 256 and the value 0
            ' leave the colour of the new entity unchanged.
            If Val(ent.color) >= 1 And Val(ent.color) <= 255 Then
                newDxfEnt.Color = New AciColor(CShort(Val(ent.color)))
            End If
            newDxfEnt.Layer = New netDxf.Tables.Layer(ent.layer)
            Dim newlw As Lineweight
            ' The values -3, -1 and 0 give a default Lineweight. Any other value is capped at 200:
            ' 35 stays 35 and 250 becomes 200. Other negative values, such as -2, pass through
            ' unchanged.
            Select Case ent.lineWeight
                Case -3, -1, 0
                    newlw = New Lineweight() 'default
                Case Else
                    newlw = New Lineweight(CShort(Math.Min(ent.lineWeight, 200))) '200 = 2mm
            End Select
            newDxfEnt.Lineweight = newlw
            newDxfEnt.LineType = New LineType(ent.lineType)
            newDxfEnt.LineTypeScale = ent.lineTypeScale

        End If
        Return newDxfEnt
    End Function


    ''' <summary>
    ''' Always writes the "Model" layout into a new document and saves it as text. A save error is
    ''' shown in a message box, while errors thrown while the document is being built are not caught
    ''' here.
    ''' </summary>
    Public Overridable Sub export(pr As classProject, ByVal fname As String, baseTxtHt As Double)
        Dim doc As New DxfDocument()
        Dim LayoutName As String = "Model"
        Call exportToDoc(pr, doc, LayoutName, baseTxtHt)
        Try
            doc.Save(fname, False) 'Text format
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation, "Problem exporting")
        End Try

    End Sub
    ''' <summary>
    ''' Writes each entity that has exportToDXF set straight into the document, which flattens the
    ''' block; exportToDoc repeats the same loop inline for the project's simple blocks.
    ''' </summary>
    Function exportExplodedSimpleBlock(ByRef dxfOut As DxfDocument, ByRef sb As sSimpleBlock) As Boolean
        For Each ent As sEntityGeneric In sb.entities
            If ent.exportToDXF Then
                dxfOut.AddEntity(entityToNetDxfEntity(ent))
            End If
        Next
        Return True
    End Function
    Public Sub exportToDoc(ByRef pr As classProject, ByRef dxfOut As DxfDocument, ByVal layoutName As String, baseTxtHt As Double)
        Try
            ' Setting ActiveLayout to a name that does not exist throws, so the catch creates that
            ' layout and activates it. Entities added afterwards are then placed on it.
            dxfOut.ActiveLayout = layoutName
        Catch ex As Exception
            'layout does not exist
            Dim newLayout As New netDxf.Objects.Layout(layoutName)
            dxfOut.Layouts.Add(newLayout)
            dxfOut.ActiveLayout = newLayout.Name
        End Try

        ' When topo points exist, their special layers are added to the project itself, so the
        ' project's layer list grows with each export that has topo points.
        Dim thereAreTopoPoints As Boolean = pr.entities.topoPoints.Count > 0
        If thereAreTopoPoints Then
            'SPECIAL LAYERS FOR TOPOPOINTS
            Dim layerNames As String() = {"0", "SHMEIA", "ONOM_SHM", "HT", "P_CODE", "STASEIS"}
            Dim layerCols As Integer() = {8, 2, 3, 30, 5, 1}
            ' layerNames and layerCols are parallel arrays, matched by index, so they must keep
            ' the same length and order.
            For i As Integer = 0 To layerNames.Length - 1
                Dim newL As New sLayerClass
                newL.name = layerNames(i)
                newL.acadColor = layerCols(i)
                pr.entities.addLayer(newL)
            Next
        End If

        'new LineType
        Dim typeDash = New LineType("Dash")
        'define the LineType pattern (lengths of the dashes, spaces, and dots)
        ' dash length = 0.15, space = 0.2
        Dim segments As New List(Of Double) From {0.15, -0.2}
        ' A positive segment length draws a dash and a negative one leaves a gap.
        typeDash.Segments = segments
        dxfOut.LineTypes.Add(typeDash)

        'layers with color
        For Each l As sLayerClass In pr.entities.layers
            ' "Defpoints" is skipped and never written as a layer by this loop.
            If l.name <> "Defpoints" Then
                Dim newL As New netDxf.Tables.Layer(l.name)
                newL.Color = New AciColor(CShort(l.acadColor))
                ' A negative lineweight leaves the new layer's default in place; any other value
                ' is capped at 200.
                If l.lineWeight >= 0 Then newL.Lineweight.Value = CShort(Math.Min(l.lineWeight, 200))
                dxfOut.Layers.Add(newL)
            End If
        Next
        For Each sHatch As sHatchType In pr.entities.hatches
            If sHatch.exportToDXF Then
                dxfOut.AddEntity(entityToNetDxfEntity(sHatch))
                ' Each exported hatch is followed by a closed polyline outline on the same layer
                ' and with the same colour, built from the hatch's own vertices.
                Dim Bpoly As New sPolylineType With {.layer = sHatch.layer, .color = sHatch.color, .closed = True}
                Bpoly.addVertexArray(sHatch.vertex)
                dxfOut.AddEntity(entityToNetDxfEntity(Bpoly))
            End If
        Next
        'lines
        For Each sLine As slineType In pr.entities.lines
            dxfOut.AddEntity(entityToNetDxfEntity(sLine))
        Next
        'polylines
        For Each spoly As sPolylineType In pr.entities.polylines
            dxfOut.AddEntity(entityToNetDxfEntity(spoly))
        Next
        'circles
        For Each sCirc As sCircleType In pr.entities.circles
            dxfOut.AddEntity(entityToNetDxfEntity(sCirc))
        Next
        'texts
        For Each sTXt As sTextType In pr.entities.labels
            dxfOut.AddEntity(entityToNetDxfEntity(sTXt))
        Next
        'arcs
        For Each sArc As sArcType In pr.entities.arcs
            dxfOut.AddEntity(entityToNetDxfEntity(sArc))
        Next
        'dimensions
        If pr.entities.linearDimensions.Count > 0 Or pr.entities.angularDimensions.Count > 0 Then
            ' All three styles use baseTxtHt; the angular style takes 0.6 of it, so a base of 2.5
            ' gives 1.5. They must exist before the dimension loops below convert anything.
            dimStyle = New DimensionStyle("XdimStyle") With {
                .DIMBLK = Entities.DimensionArrowhead.Closed,
                .DIMADEC = 2, 'degrees to 0.00
                .DIMSE1 = False, 'do not suppress extension line 1
                .DIMSE2 = False, 'do not suppress Extension line 2
                .DIMTXT = baseTxtHt 'text height
                }
            dimStyleNoExt = New DimensionStyle("XdimStyleNoExt") With {
                .DIMBLK = Entities.DimensionArrowhead.Closed,
                .DIMADEC = 2, 'degrees to 0.00
                .DIMSE1 = True, 'suppress extension line 1
                .DIMSE2 = True, 'suppress Extension line 2
                .DIMTXT = baseTxtHt 'text height
                }
            dimStyleAng = New DimensionStyle("XdimStyleAng") With {
                .DIMBLK = Entities.DimensionArrowhead.Closed,
                .DIMADEC = 2, 'degrees to 0.00
                .DIMSE1 = False, 'do not suppress extension line 1
                .DIMSE2 = False, 'do not suppress Extension line 2
                .DIMTXT = baseTxtHt * 0.6 'text height
                }
        End If

        For Each sdimen As sLinearDimension In pr.entities.linearDimensions
            dxfOut.AddEntity(entityToNetDxfEntity(sdimen))
            ' A jag line that has not been built yet is rendered on demand against the project's
            ' entities. If rendering still leaves it as Nothing, no jag line is written.
            If sdimen.useJagLine Then
                If sdimen.jagLine Is Nothing Then
                    'Lazy rendering
                    sdimen.render(pr.entities)
                End If
                If sdimen.jagLine IsNot Nothing Then
                    dxfOut.AddEntity(entityToNetDxfEntity(sdimen.jagLine))
                End If
            End If
        Next
        'angulars
        For Each sdimOrd As sAngularDimension In pr.entities.angularDimensions
            dxfOut.AddEntity(entityToNetDxfEntity(sdimOrd))
        Next

        For Each stable As sTable In pr.entities.tables
            Dim theEntities As New classEntitiesCollection
            ' Each table is drawn into a temporary collection at its insertion point. Its lines
            ' are written only when drawLines is set, while its labels are always written.
            stable.renderToBlock(theEntities, stable.insertionPt)
            If stable.drawLines Then
                For Each ln As slineType In theEntities.lines
                    dxfOut.AddEntity(entityToNetDxfEntity(ln))
                Next
            End If
            For Each tx As sTextType In theEntities.labels
                dxfOut.AddEntity(entityToNetDxfEntity(tx))
            Next
        Next
        'simple blocks: exported exploded
        For Each sd As sSimpleBlock In pr.entities.simpleBlocks
            ' Simple blocks are exploded into loose entities instead of being written as block
            ' definitions.
            For Each en As sEntityGeneric In sd.entities
                If en.exportToDXF Then
                    dxfOut.AddEntity(entityToNetDxfEntity(en))
                End If
            Next
        Next
        'standard entities
        For Each en As sEntityGeneric In pr.entities.entities
            dxfOut.AddEntity(entityToNetDxfEntity(en))
        Next
        ' Every definition is written except those whose name starts with "*". Inside a
        ' definition, hatches get no outline polyline, and the entities of simple blocks are added
        ' without the exportToDXF check.
        For Each kvp As KeyValuePair(Of String, classEntitiesCollection) In pr.blockDefinitions
            Dim inK As String = kvp.Key
            Dim inV As classEntitiesCollection = kvp.Value
            If Left(inK, 1) <> "*" Then
                Dim dxfBlock As netDxf.Blocks.Block = New netDxf.Blocks.Block(inK)
                For Each itm As sHatchType In inV.hatches
                    dxfBlock.Entities.Add(entityToNetDxfEntity(itm))
                Next
                For Each itm As slineType In inV.lines
                    dxfBlock.Entities.Add(entityToNetDxfEntity(itm))
                Next
                For Each itm As sPolylineType In inV.polylines
                    dxfBlock.Entities.Add(entityToNetDxfEntity(itm))
                Next
                For Each itm As sCircleType In inV.circles
                    dxfBlock.Entities.Add(entityToNetDxfEntity(itm))
                Next
                For Each itm As sTextType In inV.labels
                    dxfBlock.Entities.Add(entityToNetDxfEntity(itm))
                Next
                For Each itm As sArcType In inV.arcs
                    dxfBlock.Entities.Add(entityToNetDxfEntity(itm))
                Next

                For Each sd As sSimpleBlock In inV.simpleBlocks
                    For Each en As sEntityGeneric In sd.entities
                        dxfBlock.Entities.Add(entityToNetDxfEntity(en))
                    Next
                Next
                dxfOut.Blocks.Add(dxfBlock)
            End If
        Next

        For Each sb As sBlockReference In pr.entities.blockRefs
            ' dxfOut.Blocks is looked up by name, so the block definitions loop above must run
            ' before this one; inserts of blocks it did not write ("*" names) are left out. The
            ' insert is placed with a Vector2, so the position's z is not written.
            If dxfOut.Blocks.Contains(sb.blockName) Then
                Dim blockIn As Insert = New Insert(dxfOut.Blocks(sb.blockName), New Vector2(sb.position.x, sb.position.y)) With {
                    .Rotation = sb.rotation,
                    .Scale = New Vector3(sb.scale.x, sb.scale.y, sb.scale.z),
                    .Layer = New netDxf.Tables.Layer(sb.layer)
                }
                dxfOut.AddEntity(blockIn)
            End If
        Next

        ' The point block places its height row at -1.1 and its code row at -2.2 times the text
        ' height. When codes are drawn but heights are not, the two rows swap, so the code takes
        ' the upper row.
        If thereAreTopoPoints Then
            'topopoints
            '============dim and block definition for surveyors==============================
            Dim bsHt = baseTxtHt
            Dim drawPtHt As Boolean = pr.flag.drawPtHt
            Dim drawPtCode As Boolean = pr.flag.drawPtCode
            Dim exportPt3D As Boolean = pr.flag.exportPt3D
            Dim drawStationHT As Boolean = pr.flag.drawStationHT
            Dim ht_base As Double = -1.1
            Dim pc_base As Double = -2.2
            If drawPtCode And Not drawPtHt Then
                ht_base = -2.2
                pc_base = -1.1
            End If

            ' With bsHt = 2.5, the name sits at (1.25, 0.5) with height 2.5, and the height and
            ' code rows are drawn at 0.7 of that size, which is 1.75.
            Dim attName As New netDxf.Entities.AttributeDefinition("name") With {
                .Position = New Vector3(bsHt / 2, bsHt * 0.2, 0),
                .Height = bsHt,
                .Prompt = "Onoma shmeiou",
                .Layer = New netDxf.Tables.Layer("ONOM_SHM")
            }
            Dim attHeight As New netDxf.Entities.AttributeDefinition("ht") With {
                .Position = New Vector3(bsHt / 2, ht_base * bsHt, 0),
                .Height = bsHt * 0.7,
                .Prompt = "Ypsometro shmeiou",
                .Layer = New netDxf.Tables.Layer("HT")
            }
            Dim attPcode As New netDxf.Entities.AttributeDefinition("pcode") With {
                .Position = New Vector3(bsHt / 2, pc_base * bsHt, 0),
                .Height = bsHt * 0.7,
                .Prompt = "Pcode",
                .Layer = New netDxf.Tables.Layer("P_CODE")
            }
            Dim attTextName As New netDxf.Entities.Attribute(attName)
            Dim attTextHt As New netDxf.Entities.Attribute(attHeight)
            Dim attTextPCode As New netDxf.Entities.Attribute(attPcode)
            ' The block's geometry is a single point at the origin, and its attribute definitions
            ' are named "name", "ht" and "pcode".
            Dim shmeia_block As New netDxf.Blocks.Block("point")
            shmeia_block.AttributeDefinitions.Add(attName)
            shmeia_block.AttributeDefinitions.Add(attHeight)
            shmeia_block.AttributeDefinitions.Add(attPcode)
            Dim pt0 As New Entities.Point(0, 0, 0)
            shmeia_block.Entities.Add(pt0)
            ' This value is only a starting one: the topo loop overwrites it before each insert.
            shmeia_block.AttributeDefinitions("name").Value = "_name"
            dxfOut.Blocks.Add(shmeia_block)

            ' The station block fixes its rows at -1.1 and -2.2 regardless of the flags, and puts
            ' every part of the block on STASEIS.
            Dim staseis_layer As New netDxf.Tables.Layer("STASEIS")
            Dim attNam As New netDxf.Entities.AttributeDefinition("name") With {
                .Position = New Vector3(bsHt / 2, bsHt * 0.2, 0),
                .Height = bsHt,
                .Prompt = "Onoma shmeiou",
                .Layer = staseis_layer
            }
            Dim attHei As New netDxf.Entities.AttributeDefinition("ht") With {
                .Position = New Vector3(bsHt / 2, -1.1 * bsHt, 0),
                .Height = bsHt * 0.7,
                .Prompt = "Ypsometro shmeiou",
                .Layer = staseis_layer
            }
            Dim attPcod As New netDxf.Entities.AttributeDefinition("pcode") With {
                .Position = New Vector3(bsHt / 2, -2.2 * bsHt, 0),
                .Height = bsHt * 0.7,
                .Prompt = "Pcode",
                .Layer = staseis_layer
            }
            Dim attTexNam As New netDxf.Entities.Attribute(attNam)
            Dim attTexHt As New netDxf.Entities.Attribute(attHei)
            Dim attTexPCod As New netDxf.Entities.Attribute(attPcod)
            Dim stasis_block As New netDxf.Blocks.Block("station")
            stasis_block.AttributeDefinitions.Add(attNam)
            stasis_block.AttributeDefinitions.Add(attHei)
            stasis_block.AttributeDefinitions.Add(attPcod)

            ' The notch runs along x from bsHt/2 to 5·bsHt; with bsHt = 2 that is from 1 to 10.
            Dim p0 As New Vector2(bsHt / 2, 0)
            Dim p5 As New Vector2(bsHt * 5, 0)
            Dim notchLine As New Entities.Line(p0, p5) With {
                .Layer = staseis_layer
                }
            stasis_block.Entities.Add(notchLine)
            Dim stationPt As New Entities.Point(0, 0, 0) With {
                .Layer = staseis_layer
                }
            stasis_block.Entities.Add(stationPt)

            stasis_block.AttributeDefinitions("name").Value = "_name"
            dxfOut.Blocks.Add(stasis_block)

            ' For each point, the attribute values of the shared block definition are rewritten
            ' just before its Insert is constructed, so that insert picks up this point's values.
            ' Reordering these steps would attach one point's values to another point.
            For Each pt As sTopoPointType In pr.entities.topoPoints
                Dim ptZCorr As Double
                ' Without exportPt3D every insert is placed at z = 0, while the height text still
                ' shows the real z.
                If exportPt3D Then
                    ptZCorr = pt.position.z
                Else
                    ptZCorr = 0
                End If
                If CBool(pt.is_Station) Then
                    stasis_block.AttributeDefinitions("name").Value = pt.name
                    ' A z of exactly 0 counts as having no height. The height is formatted to
                    ' three decimals, so 12.3456 shows as "12.346".
                    If pt.position.z <> 0 And drawStationHT Then
                        stasis_block.AttributeDefinitions("ht").Value = String.Format("{0:0.000}", (pt.position.z))
                    Else
                        stasis_block.AttributeDefinitions("ht").Value = Nothing
                    End If
                    ' The code is written only when it is not Nothing and drawPtCode is set;
                    ' otherwise the attribute is cleared, so a value from the previous point is
                    ' not carried over.
                    If Not IsNothing(pt.pcode) And drawPtCode Then
                        stasis_block.AttributeDefinitions("pcode").Value = pt.pcode
                    Else
                        stasis_block.AttributeDefinitions("pcode").Value = Nothing
                    End If
                    Dim ptRef As New netDxf.Entities.Insert(stasis_block, New Vector3(pt.position.x, pt.position.y, ptZCorr)) With {
                        .Layer = New netDxf.Tables.Layer("STASEIS")
                    }
                    dxfOut.AddEntity(ptRef)
                Else 'not station: use shmeia
                    shmeia_block.AttributeDefinitions("name").Value = pt.name
                    If pt.position.z <> 0 And drawPtHt Then
                        shmeia_block.AttributeDefinitions("ht").Value = String.Format("{0:0.000}", (pt.position.z))
                    Else
                        shmeia_block.AttributeDefinitions("ht").Value = Nothing
                    End If
                    If Not IsNothing(pt.pcode) And drawPtCode Then
                        shmeia_block.AttributeDefinitions("pcode").Value = pt.pcode
                    Else
                        shmeia_block.AttributeDefinitions("pcode").Value = Nothing
                    End If
                    Dim ptRef As New netDxf.Entities.Insert(shmeia_block, New Vector3(pt.position.x, pt.position.y, ptZCorr)) With {
                        .Layer = New netDxf.Tables.Layer("SHMEIA")
                    }
                    dxfOut.AddEntity(ptRef)
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Loads the whole file just to list its layout names; the list is empty when Load returns
    ''' Nothing, and a load that throws is not caught here.
    ''' </summary>
    Friend Function getAvailableLayouts(fname As String) As List(Of String)
        Dim allOut As New List(Of String)
        Dim doc As DxfDocument = DxfDocument.Load(fname)
        If doc IsNot Nothing Then
            For Each lay As Objects.Layout In doc.Layouts
                allOut.Add(lay.Name)
            Next
        End If
        Return allOut
    End Function
End Class
End Namespace
