' Draws one retaining wall of a design section into DXF entity collections: the elevation strip
' with piles, beams and lagging, plan bays of the pile, sheet or panel pattern with their
' dimensions, name tables, ground hatching and result diagrams. Geometry comes from the wall
' template (width W, spacing S, beam, lagging, concrete sections) plus either a wall element or a
' wall instance for X, Top and length L. Section sizes pass through parentDS.convDXtoBig before
' drawing. setSurfaceElevations must run before render or renderDecorations when lagging should
' follow the ground, and renderSheetPile builds its outline from renderLock polylines.
Imports HelixPile.clsDXF
Imports HelixPile.CalnotoCad.myStageClass

Namespace CalnotoCad
    ''' <summary>
    ''' Represents an instance of a wall in a design section, encapsulating its properties and behaviors for building the 2D CAD view
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class encapWall
        ''' <summary>
        ''' Wall template shared by every render method: it supplies WallType, WallTypeClassIndex,
        ''' width W, spacing S, beam, lagging settings, sheet data and concrete sections.
        ''' renderSectionDimensions can write back into it, since its last-bay branch clamps
        ''' LagIndex_Conc to zero or more on this object.
        ''' </summary>
        Friend thisWall As MOD_Walls.Wall
        ''' <summary>
        ''' Results read only by getPressuresMinMax and renderDiagrams. Both dereference RES.EL, so
        ''' it must be set before either is called; renderDiagrams returns Nothing when RES.EL is
        ''' Nothing.
        ''' </summary>
        Friend thisWallRes As MOD_WallResults.WallResults
        ''' <summary>
        ''' Instance geometry (X, Top, L) used whenever isElement is False. renderDecorations reads
        ''' it even when an element is present, so it should be set in both cases before that method
        ''' runs.
        ''' </summary>
        Friend thisWallInstance As MOD_WallResults.WallInstance
        ''' <summary>
        ''' Only assigned when the constructor receives a non-Nothing element; every reader checks
        ''' isElement first.
        ''' </summary>
        Friend thisElement As MOD_WallElements.WallElement
        ''' <summary>
        ''' Chooses the geometry source in render, renderName, renderNameProkat, renderMainPileSide
        ''' and renderDiaphragmWallSide: True takes X, Top, L and Name from thisElement, False takes
        ''' X, Top and L from thisWallInstance.
        ''' </summary>
        Friend isElement As Boolean = False
        ''' <summary>
        ''' Zero-based position of the wall instance; renderNameProkat shows it one-based, so index
        ''' 0 is printed as "Wall Section #1".
        ''' </summary>
        Friend index As Integer
        ''' <summary>
        ''' Ground levels (y values) at the left face (x = X) and the right face (x = X + W). They
        ''' stay 0 until setSurfaceElevations is called.
        ''' </summary>
        Private _surfaceElevationLeft, _surfaceElevationRight As Double
        ''' <summary>
        ''' Next ground vertex beyond each face. They stay unset until setSurfaceElevations runs,
        ''' and renderDecorations reads their x and y without a check.
        ''' </summary>
        Private _surfacePointNextLeft, _surfacePointNextRight As sVertexType
        ''' <summary>
        ''' Becomes True in setSurfaceElevations. It switches render to ground-following lagging and
        ''' side strips, and makes lagging heights the difference between the two ground levels
        ''' instead of the wall length.
        ''' </summary>
        Private _flagUseSurfaceElevations As Boolean = False


        ''' <summary>
        ''' Layer names are per-instance fields, so a caller can rename layers for one wall before
        ''' rendering. WALL holds outlines, names and panels; WALL_INACTIVE and WALLEL_ACTIVATED are
        ''' chosen by render's isActive and renderJustActive flags.
        ''' </summary>
        Friend layerName_Walls As String = "WALL"
        Friend layerName_WallsInactive As String = "WALL_INACTIVE"
        Friend layerName_WallsJustActive As String = "WALLEL_ACTIVATED"
        ''' <summary>
        ''' BEAMS, LAGGING and REBARS hold steel sections, lagging boards or slabs, and
        ''' reinforcement. Sheet-pile elevations in render go to BEAMS regardless of the active
        ''' state.
        ''' </summary>
        Friend layerName_Beams As String = "BEAMS"
        Friend layerName_Lagging As String = "LAGGING"
        Friend layerName_Rebars As String = "REBARS"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="encapWall"/> class representing an instance of a wall in a design section, encapsulating its properties and behaviors for building the 2D CAD view
        ''' </summary>
        ''' <param name="parWall">The wall template used for this instance</param>
        ''' <param name="paramArrays">The collection of array references containing the objects that represent the current state of the project graphics.</param>
        ''' <param name="wallIndex">The index of the wall instance in the break point.</param>
        ''' <param name="parWallElement">The wall element associated to this instance.</param>
        ''' <param name="parInst">The wall instance object associated to this instance, containing its geometry (L, top, etc) and results.</param>
        ''' <param name="parRES">The wall results object associateed to this instance, containing the results of the design section.</param>
        ''' <remarks></remarks>
        Public Sub New(ByRef parWall As MOD_Walls.Wall, ByRef paramArrays As globalArrayReferenceClass, wallIndex As Integer, ByRef parWallElement As MOD_WallElements.WallElement, ByRef parInst As MOD_WallResults.WallInstance, ByRef parRES As MOD_WallResults.WallResults)
            ' Stores the references it is given; later render calls read these live objects, so
            ' changes to the wall, instance or results after construction show up in the next
            ' drawing.
            thisWall = parWall
            thisWallInstance = parInst
            thisWallRes = parRES
            index = wallIndex
            ' The element is optional. When it is Nothing, isElement stays False and all geometry
            ' comes from parInst, which then has to be non-Nothing for render and its siblings to
            ' work.
            If Not parWallElement Is Nothing Then
                isElement = True
                thisElement = parWallElement
            End If

        End Sub

        ''' <summary>
        ''' Gets or sets the elevation of the left surface at the wall's location.
        ''' </summary>
        Public Property surfaceElevationLeft As Double
            Get
                Return _surfaceElevationLeft
            End Get
            Set(value As Double)
                _surfaceElevationLeft = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the elevation of the right surface at the wall's location.
        ''' </summary>
        Public Property surfaceElevationRight As Double
            Get
                Return _surfaceElevationRight
            End Get
            Set(value As Double)
                _surfaceElevationRight = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the next surface point located to the left of the wall's location (next change of slope)
        ''' </summary>
        Public Property surfacePointNextLeft As sVertexType
            Get
                Return _surfacePointNextLeft
            End Get
            Set(value As sVertexType)
                _surfacePointNextLeft = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the next surface point located to the right of the wall's location (next change of slope)
        ''' </summary>
        Public Property surfacePointNextRight As sVertexType
            Get
                Return _surfacePointNextRight
            End Get
            Set(value As sVertexType)
                _surfacePointNextRight = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating whether to use surface elevations for rendering.
        ''' </summary>
        Public Property flagUseSurfaceElevations As Boolean
            Get
                Return _flagUseSurfaceElevations
            End Get
            Set(value As Boolean)
                _flagUseSurfaceElevations = value
            End Set
        End Property

        ''' <summary>
        ''' Sets the surface elevations on both sides of the wall.
        ''' </summary>
        ''' <param name="onLeft">Elevation on the left side.</param>
        ''' <param name="onRight">Elevation on the right side.</param>
        ''' <param name="nextLeft">Next surface vertex on the left side.</param>
        ''' <param name="nextRight">Next surface vertex on the right side.</param>
        Public Sub setSurfaceElevations(onLeft As Double, onRight As Double, ByRef nextLeft As sVertexType, ByRef nextRight As sVertexType)
            ' Stores both ground levels and the next slope-change points in one call, so render
            ' and renderDecorations see a consistent set.
            Me.surfaceElevationLeft = onLeft
            Me.surfaceElevationRight = onRight
            ' The fields receive the result of clone, not the caller's vertex references.
            Me.surfacePointNextLeft = nextLeft.clone
            Me.surfacePointNextRight = nextRight.clone
            ' Raising the flag last makes the stored values active for render's soldier-pile
            ' strips and lagging heights.
            Me.flagUseSurfaceElevations = True
        End Sub

        ''' <summary>
        ''' Gets the string description of the wall type.
        ''' </summary>
        ''' <returns>A string representing the wall type.</returns>
        ''' <remarks></remarks>
        Friend Function getTypeString() As String
            ' Maps the wall type to a display label. Any value outside the six listed types falls
            ' through to "Type " followed by the WallType value as String.Format renders it.
            Dim tmpSTR As String
            Select Case thisWall.WallType
                Case MOD_Walls.wallType.soldierPileLagging
                    tmpSTR = "Soldier Pile-Lagging"
                Case MOD_Walls.wallType.SHEETPILES
                    tmpSTR = "Sheet Pile"
                Case MOD_Walls.wallType.SECANTPILES
                    tmpSTR = "Secant Pile"
                Case MOD_Walls.wallType.TANGENTPILES
                    tmpSTR = "Tangent Pile"
                Case MOD_Walls.wallType.DIAPHRAGMWALL
                    tmpSTR = "Diaphragm Wall"
                Case MOD_Walls.wallType.TREMIDWALL
                    tmpSTR = "Tremied Wall"
                Case Else
                    tmpSTR = String.Format("Type {0}", thisWall.WallType)
            End Select
            Return tmpSTR
        End Function

        ''' <summary>
        ''' Renders the name of the wall with details using a professional style, optionally including additional wall information.
        ''' </summary>
        ''' <param name="prj">The project object containing settings and entities collection.</param>
        ''' <param name="parentDS">The parent design section object containing the project info and dimensioning settings.</param>
        ''' <param name="txtHt">The height of the text for rendering.</param>
        ''' <param name="tablePosition">The position index for the table containing the wall information.</param>
        ''' <param name="insertionPointOverride">An optional override for the insertion point of the wall name.</param>
        ''' <param name="displayWallIndex">A flag indicating whether to display the wall index in the table.</param>
        ''' <param name="LRwallIndex">The index of the wall on the left or right side.</param>
        ''' <param name="P3">The 3D project object used for additional context or calculations.</param>
        ''' <returns>The rendered <see cref="sTable"/> object containing the wall information.</returns>
        Friend Function renderNameProkat(prj As classProject, ByRef parentDS As encapDesignSection, txtHt As Double, tablePosition As Integer, insertionPointOverride As sVertexType, displayWallIndex As Boolean, LRwallIndex As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep) As sTable
            ' Builds a one-column text table centred under the wall's bottom, adds it to
            ' prj.entities and returns the same object.
            Dim tmpSTR As String
            Dim insertPoint As sVertexType
            Dim currentW, currentL As Double

            ' The extra-information rows are computed on every call, but they are only added to
            ' the table when the project setting at 197 is on.
            Dim tmpStringList As List(Of String) = MOD_DesignSection.RETURN_WallStringListDXF(thisWall, parentDS.thisSection.ProjectInfo, False, parentDS.thisSection, 0, LRwallIndex, True, P3)

            ' An element supplies its own position and length; otherwise the instance does. The
            ' width always comes from the wall template.
            If isElement Then
                insertPoint = New sVertexType(thisElement.X, thisElement.Top, 0R)
                currentW = thisWall.W
                currentL = thisElement.L
                tmpSTR = thisElement.Name
            Else
                insertPoint = New sVertexType(thisWallInstance.X, thisWallInstance.Top, 0R)
                currentW = thisWall.W
                currentL = thisWallInstance.L
            End If

            ' The table width is twenty text heights; with txtHt 0.25 the table is 5.0 wide.
            Dim tableSpace As Double = txtHt * 20.0

            Dim pnt1 As sVertexType
            ' Default placement centres the table on the wall axis, three text heights below the
            ' bottom (Top - L). Example: X 10, Top 0, W 1, L 12, txtHt 0.25 give x = 10 + 0.5 -
            ' 2.5 = 8.0 and y = -12 - 0.75 = -12.75.
            If insertionPointOverride Is Nothing Then
                pnt1 = New sVertexType(insertPoint.x + currentW / 2.0 - tableSpace / 2, insertPoint.y - currentL - txtHt * 3.0)
            Else
                ' An override point is read as the top centre of the table, so only half the width
                ' is subtracted from x.
                pnt1 = New sVertexType(insertionPointOverride.x - tableSpace / 2, insertionPointOverride.y)
            End If

            ' One column on the WALL layer. The trailing 7 is passed straight to the sTable
            ' constructor.
            Dim tmpTable As New sTable(pnt1, txtHt, tableSpace, 1, Nothing, layerName_Walls, 7)
            ' Grid lines and background clearing are both turned off, so the text sits directly
            ' over the drawing.
            tmpTable.drawLines = False
            tmpTable.clearBack = False
            ' The section number is one-based: index 2 prints "Wall Section #3".
            If displayWallIndex Then tmpTable.addRow({String.Format("Wall Section #{0:0}", index + 1)})


            ' Each string from RETURN_WallStringListDXF becomes its own row, in list order, below
            ' the optional number row.
            If prj.settings.settingsWallViewShowExtraWallInfo Then
                For Each tRow As String In tmpStringList
                    tmpTable.addRow({tRow})
                Next
            End If

            prj.entities.addTable(tmpTable)
            Return tmpTable
        End Function

        ''' <summary>
        ''' Renders the name of the wall with details using a simple style.
        ''' </summary>
        ''' <param name="blck">The graphic object (block) collection where the wall name will be rendered.</param>
        ''' <param name="txtHt">The height of the text for rendering.</param>
        ''' <param name="position">The position index for the wall name.</param>
        ''' <param name="nameOverride">An optional override for the wall name.</param>
        ''' <returns>The rendered <see cref="sTable"/> object containing the wall name and details.</returns>
        Friend Function renderName(blck As classEntitiesCollection, txtHt As Double, position As Integer, nameOverride As String) As sTable
            ' Simple two-line label: a name (with spacing for some wall types), then beam or
            ' diameter information. It uses the same placement as renderNameProkat's default but
            ' adds the table to the given collection.
            Dim insertPoint As sVertexType
            Dim currentW, currentL As Double
            Dim tmpSTR As String
            Dim flagDisplaySpacing As Boolean = False
            Dim flagDisplayBeam As Boolean = False

            ' Per wall type: soldier pile, secant and tangent walls get both the "/S" suffix and
            ' the beam line; tremied walls get only the beam line; sheet piles and diaphragm walls
            ' get neither.
            Select Case thisWall.WallType
                Case MOD_Walls.wallType.soldierPileLagging
                    flagDisplaySpacing = True
                    flagDisplayBeam = True
                Case MOD_Walls.wallType.SECANTPILES
                    flagDisplaySpacing = True
                    flagDisplayBeam = True
                Case MOD_Walls.wallType.TANGENTPILES
                    flagDisplaySpacing = True
                    flagDisplayBeam = True
                Case MOD_Walls.wallType.TREMIDWALL
                    flagDisplayBeam = True
                Case MOD_Walls.wallType.SHEETPILES
                Case MOD_Walls.wallType.DIAPHRAGMWALL
                Case Else
                    tmpSTR = String.Format("Type {0}", thisWall.WallType)
            End Select

            ' An element prints its own Name unchanged, without the spacing suffix, even when
            ' flagDisplaySpacing is True.
            If isElement Then
                insertPoint = New sVertexType(thisElement.X, thisElement.Top, 0R)
                currentW = thisWall.W
                currentL = thisElement.L
                tmpSTR = thisElement.Name

            Else
                insertPoint = New sVertexType(thisWallInstance.X, thisWallInstance.Top, 0R)
                currentW = thisWall.W
                currentL = thisWallInstance.L
                Dim nameOverride2 As String
                ' The caller's override wins when it is not Nothing; otherwise the template's Name
                ' is used.
                If Not nameOverride Is Nothing Then
                    nameOverride2 = nameOverride
                Else
                    nameOverride2 = thisWall.Name
                End If
                If flagDisplaySpacing Then
                    ' The spacing is appended with up to two decimals: name "P1" with S 2.5 gives
                    ' "P1/2.5", and S 2.0 gives "P1/2".
                    tmpSTR = String.Format(nameOverride2 & "/{0:0.##}", thisWall.S)
                Else
                    tmpSTR = nameOverride2
                End If

            End If

            ' Centres a 20-text-height wide table on the wall axis, three text heights below the
            ' bottom. This matches renderNameProkat's default, since 10 × txtHt is half the width.
            Dim pnt1 As New sVertexType(insertPoint.x + currentW / 2.0 - 10 * txtHt, insertPoint.y - currentL - txtHt * 3.0)

            Dim txtWidth As Double = 20.0 * txtHt
            Dim tmpTable As New sTable(pnt1, txtHt, txtWidth, 1, Nothing, layerName_Walls, 7)
            tmpTable.drawLines = False
            tmpTable.clearBack = False
            tmpTable.addRow({tmpSTR})
            If flagDisplayBeam Then
                Dim txt As String
                ' Plain concrete shows the diameter sign with W and S, for example W 0.8 and S 1.2
                ' give "⌀ 0.8/1.2". Otherwise the beam designation is followed by "/S".
                If thisWall.UsePlainConcrete Then
                    txt = String.Format("⌀ {0:0.##}/{1:0.##}", currentW, thisWall.S)
                Else
                    txt = String.Format(thisWall.Beam.DES & "/{0:0.##}", thisWall.S)
                End If
                tmpTable.addRow({txt})
            End If
            blck.addTable(tmpTable)

            Return tmpTable
        End Function

        ''' <summary>
        ''' Renders the wall as a rectangular polyline (retaining wall rectangle) within a specified graphic object collection.
        ''' </summary>
        ''' <param name="blck">The graphic object (block) collection where the wall will be rendered.</param>
        ''' <param name="parentDS">The parent design section object containing the project info and dimensioning settings.</param>
        ''' <param name="isActive">A flag indicating whether the wall is in its final active state or deleted/suppressed.</param>
        ''' <param name="renderJustActive">A flag indicating whether the wall is newly activated in the CURRENT stage of construction</param>
        Friend Function render(blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, isActive As Boolean, renderJustActive As Boolean) As sPolylineType
            ' Draws the wall in elevation: a rectangle W wide from Top down to Top - L, plus
            ' beams, reinforcement and lagging according to the wall type. Negative heights passed
            ' to addFilledRectangle draw downward from the top-left corner.
            Dim currentW, currentL As Double
            Dim currentType As Integer
            Dim insertPoint As sVertexType
            Dim polyWall As sPolylineType
            Dim ucLayer As String
            ' Layer choice: an active wall newly activated in this stage goes to WALLEL_ACTIVATED,
            ' an active wall otherwise to WALL, and an inactive one to WALL_INACTIVE. Only the
            ' branches that pass ucLayer follow this choice.
            If isActive Then
                If renderJustActive Then
                    ucLayer = layerName_WallsJustActive

                Else
                    ucLayer = layerName_Walls

                End If

            Else

                ucLayer = layerName_WallsInactive
            End If

            ' Same geometry rule as the name methods: element position and length when present,
            ' else the instance's.
            If isElement Then
                insertPoint = New sVertexType(thisElement.X, thisElement.Top, 0R)
                currentW = thisWall.W
                currentL = thisElement.L
            Else
                insertPoint = New sVertexType(thisWallInstance.X, thisWallInstance.Top, 0R)
                currentW = thisWall.W
                currentL = thisWallInstance.L
            End If

            currentType = thisWall.WallType
            Select Case currentType
                Case MOD_Walls.wallType.soldierPileLagging


                    ' Beam depth and flange thickness are converted to drawing units because the
                    ' lagging offsets below mix them with W and S.
                    Dim encapBeam As New encapSteelBeam(thisWall.Beam)
                    Dim beamD, beamTf As Double
                    beamD = parentDS.convDXtoBig(encapBeam.thisBeam.D)
                    beamTf = parentDS.convDXtoBig(encapBeam.thisBeam.tf)

                    ' When ground levels are known and a lagging type is set, the full rectangle
                    ' is replaced by two side strips, each (W - beamD)/2 wide, running from that
                    ' side's ground level down to the wall bottom. Example: W 1.0 and beamD 0.3
                    ' give strips 0.35 wide, at X to X + 0.35 and X + 0.65 to X + 1.0.
                    If flagUseSurfaceElevations And thisWall.LagType <> MOD_Walls.laggingType.NOT_SET Then
                        Dim latDim As Double = (currentW - beamD) / 2.0
                        Dim tmpPoly As New sPolylineType
                        Dim vert101 As New sVertexType(insertPoint.x, Me.surfaceElevationLeft, 0.0)
                        Dim vert102 As New sVertexType(insertPoint.x + latDim, Me.surfaceElevationLeft, 0.0)
                        Dim vert103 As New sVertexType(insertPoint.x, insertPoint.y - currentL, 0.0)
                        Dim vert104 As New sVertexType(insertPoint.x + latDim, insertPoint.y - currentL, 0.0)
                        ' The vertices go inner-top, outer-top, outer-bottom, inner-bottom. The
                        ' strip is left open on the beam side, and the solid hatch built from it
                        ' is excluded from DXF export.
                        tmpPoly.addVertex(vert102)
                        tmpPoly.addVertex(vert101)
                        tmpPoly.addVertex(vert103)
                        tmpPoly.addVertex(vert104)
                        blck.addPolyline(tmpPoly)
                        Dim newHatch101 As New sHatchType(tmpPoly)
                        newHatch101.isSolid = True
                        newHatch101.drawBoundary = False
                        newHatch101.fillColor = 254
                        newHatch101.textureScale = 0.7
                        newHatch101.exportToDXF = False
                        blck.addHatch(newHatch101)

                        ' Mirror of the left strip, measured back from the right face X + W and
                        ' topped at the right ground level.
                        Dim tmpPoly2 As New sPolylineType
                        Dim vert201 As New sVertexType(insertPoint.x + currentW, Me.surfaceElevationRight, 0.0)
                        Dim vert202 As New sVertexType(insertPoint.x + currentW - latDim, Me.surfaceElevationRight, 0.0)
                        Dim vert203 As New sVertexType(insertPoint.x + currentW, insertPoint.y - currentL, 0.0)
                        Dim vert204 As New sVertexType(insertPoint.x + currentW - latDim, insertPoint.y - currentL, 0.0)
                        tmpPoly2.addVertex(vert202)
                        tmpPoly2.addVertex(vert201)
                        tmpPoly2.addVertex(vert203)
                        tmpPoly2.addVertex(vert204)
                        blck.addPolyline(tmpPoly2)
                        Dim newHatch102 As New sHatchType(tmpPoly2)
                        newHatch102.isSolid = True
                        newHatch102.drawBoundary = False
                        newHatch102.fillColor = 254
                        newHatch102.textureScale = 0.7
                        newHatch102.exportToDXF = False
                        blck.addHatch(newHatch102)
                    Else
                        ' Without ground data, one filled rectangle covers the full W × L on the
                        ' state layer, with its boundary drawn.
                        Dim newHatch1 As sHatchType = blck.addFilledRectangle(insertPoint.x, insertPoint.y, currentW, -currentL, ucLayer)
                        newHatch1.isSolid = True
                        newHatch1.drawBoundary = True
                        newHatch1.fillColor = 254
                        newHatch1.textureScale = 0.7
                    End If
                    ' Class indices 0, 8, 14 and 40 draw the reinforcement cage through
                    ' renderMainPileSide at the wall axis. Every other index draws the steel beam
                    ' along the axis for the full length L.
                    Select Case thisWall.WallTypeClassIndex
                        Case 0, 8, 14, 40
                            Dim newPnt As New sVertexType(insertPoint.x + currentW / 2.0, insertPoint.y, 0.0)
                            renderMainPileSide(blck, parentDS, thisWall, newPnt, False)
                        Case Else
                            encapBeam.renderWithCuts(blck, parentDS, insertPoint.x + currentW / 2.0, insertPoint.y, 180.0, currentL, -1.0, layerName_Beams, 90.0, 90.0)
                    End Select

                    ''' LAGGING
                    Select Case thisWall.LagType
                        ' With no lagging type set, nothing more is drawn beyond the pile or beam.
                        Case MOD_Walls.laggingType.NOT_SET

                        Case MOD_Walls.laggingType.concreteSLAB
                            Dim tmpPoint As New sVertexType
                            tmpPoint.y = insertPoint.y
                            Dim myLagging As MOD_Lagging.ConcreteLagging
                            ' A negative concrete lagging index falls back to the first concrete
                            ' lagging section.
                            If thisWall.LagIndex_Conc < 0 Then
                                myLagging = parentDS.arrayRefs.rConcreteLaggingSections(0)
                            Else
                                myLagging = parentDS.arrayRefs.rConcreteLaggingSections(thisWall.LagIndex_Conc)
                            End If

                            Dim myThick As Double = parentDS.convDXtoBig(myLagging.MySlab.H)
                            Dim newPnt As New sVertexType(insertPoint.x + currentW / 2.0, insertPoint.y, 0.0)
                            ' Lagging counts as spaced when the wall is wider than the beam depth,
                            ' or for class indices 0 and 40. In the outer positions below, spaced
                            ' lagging sits against the wall face instead of the beam flange,
                            ' except for class indices 1, 2, 4, 43 and 5.
                            Dim flagSPACEDlagging As Boolean = (thisWall.W > beamD) Or (thisWall.WallTypeClassIndex = 0) Or (thisWall.WallTypeClassIndex = 40)
                            Dim myLeft As Double

                            ' LagPosition picks the slab centre x (tmpPoint.x). -2 and 2 put the
                            ' slab outside the left or right face, -1 and 1 inside the flange, and
                            ' 0 on the axis. Example for -2 when spaced: axis 10.5, W 1.0 and
                            ' thickness 0.2 give a centre of 9.9, so the slab spans 9.8 to 10.0.
                            Select Case thisWall.LagPosition
                                Case -2

                                    If flagSPACEDlagging And Not (thisWall.WallTypeClassIndex = 1) And Not (thisWall.WallTypeClassIndex = 2) And Not (thisWall.WallTypeClassIndex = 4) And Not (thisWall.WallTypeClassIndex = 43) And Not (thisWall.WallTypeClassIndex = 5) Then
                                        tmpPoint.x = newPnt.x - thisWall.W / 2.0 - myThick / 2.0
                                        myLeft = newPnt.x - thisWall.W / 2.0
                                    Else
                                        myLeft = newPnt.x - beamD / 2.0 - myThick / 2.0
                                        tmpPoint.x = newPnt.x - beamD / 2.0 - myThick / 2.0
                                    End If
                                Case -1
                                    ' Inside-flange position: beamD 0.3, tf 0.02, thickness 0.1
                                    ' and axis 10.5 give a centre of 10.5 - 0.15 + 0.02 + 0.05 =
                                    ' 10.42, so the slab spans 10.37 to 10.47 against the inner
                                    ' face of the left flange.
                                    myLeft = newPnt.x - beamD / 2.0 + beamTf
                                    tmpPoint.x = newPnt.x - beamD / 2.0 + beamTf + myThick / 2.0
                                Case 0
                                    myLeft = newPnt.x
                                    tmpPoint.x = newPnt.x
                                Case 1
                                    myLeft = newPnt.x + beamD / 2.0 - beamTf
                                    tmpPoint.x = newPnt.x + beamD / 2.0 - beamTf - myThick / 2.0
                                Case 2
                                    If flagSPACEDlagging And Not (thisWall.WallTypeClassIndex = 1) And Not (thisWall.WallTypeClassIndex = 2) And Not (thisWall.WallTypeClassIndex = 4) And Not (thisWall.WallTypeClassIndex = 43) And Not (thisWall.WallTypeClassIndex = 5) Then
                                        tmpPoint.x = newPnt.x + thisWall.W / 2.0 + myThick / 2.0
                                        myLeft = newPnt.x + thisWall.W / 2.0
                                    Else
                                        myLeft = newPnt.x + beamD / 2.0 + myThick / 2.0
                                        tmpPoint.x = newPnt.x + beamD / 2.0 + myThick / 2.0
                                    End If
                            End Select
                            ' With ground levels, the slab top is the higher ground and its height
                            ' is the difference between the two levels. Example: left 0 and right
                            ' -3 give top 0 and height 3. Without them, the slab covers the full
                            ' wall length.
                            Dim raccord As Double
                            If flagUseSurfaceElevations Then
                                tmpPoint.y = Math.Max(surfaceElevationLeft, surfaceElevationRight)
                                raccord = Math.Abs(surfaceElevationLeft - surfaceElevationRight)
                            Else
                                raccord = currentL
                            End If
                            ' Converts the centre to the left edge, because
                            ' renderDiaphragmWallSide draws from a top-left corner downward over
                            ' the customL height given as raccord.
                            Dim newLeft As Double = tmpPoint.x - myThick / 2.0
                            Dim newTop As Double = tmpPoint.y
                            Dim newPnt2 As New sVertexType(newLeft, newTop, 0.0)
                            renderDiaphragmWallSide(blck, parentDS, myLagging.MySlab, newPnt2, layerName_Walls, raccord)
                        ' Timber and steel tubes share the positioning logic. The thickness comes
                        ' from the timber section selected by LagIndex_Timber, or from the wall's
                        ' steel tube size.
                        Case MOD_Walls.laggingType.TIMBER, MOD_Walls.laggingType.steelTUBEs
                            Dim tmpPoint As New sVertexType
                            tmpPoint.y = insertPoint.y
                            Dim myThick As Double
                            If thisWall.LagType = MOD_Walls.laggingType.TIMBER Then
                                Dim myLagging As MOD_Lagging.TimberLagging = parentDS.arrayRefs.rTimberLaggingSections(thisWall.LagIndex_Timber)
                                myThick = parentDS.convDXtoBig(myLagging.Thick)
                            Else
                                myThick = parentDS.convDXtoBig(thisWall.Lag_SteelT)
                            End If

                            Dim Th1, Th2 As Double
                            ' Th1 is the board pitch: 1.0 in unit system 1 and 0.33 otherwise. Th2
                            ' is the drawn board height, 95 percent of the pitch, which leaves a
                            ' visible gap between boards.
                            If parentDS.getUnitSystem = 1 Then
                                Th1 = 1.0
                            Else
                                Th1 = 0.33
                            End If
                            Th2 = 0.95 * Th1
                            Dim newPnt As New sVertexType(insertPoint.x + currentW / 2.0, insertPoint.y, 0.0)
                            Dim flagSPACEDlagging As Boolean = (thisWall.W > beamD) Or (thisWall.WallTypeClassIndex = 0) Or (thisWall.WallTypeClassIndex = 40)
                            Dim myLeft As Double
                            Select Case thisWall.LagPosition
                                Case -2
                                    If flagSPACEDlagging And Not (thisWall.WallTypeClassIndex = 1) And Not (thisWall.WallTypeClassIndex = 2) And Not (thisWall.WallTypeClassIndex = 4) And Not (thisWall.WallTypeClassIndex = 43) And Not (thisWall.WallTypeClassIndex = 5) Then
                                        tmpPoint.x = newPnt.x - thisWall.W / 2.0 - myThick / 2.0
                                        myLeft = newPnt.x - thisWall.W / 2.0
                                    Else
                                        myLeft = newPnt.x - beamD / 2.0 - myThick / 2.0
                                        tmpPoint.x = newPnt.x - beamD / 2.0 - myThick / 2.0
                                    End If
                                Case -1
                                    myLeft = newPnt.x - beamD / 2.0
                                    tmpPoint.x = newPnt.x - beamD / 2.0 + beamTf + myThick / 2.0
                                Case 0
                                    myLeft = newPnt.x
                                    tmpPoint.x = newPnt.x
                                Case 1
                                    myLeft = newPnt.x + beamD / 2.0
                                    tmpPoint.x = newPnt.x + beamD / 2.0 - beamTf - myThick / 2.0
                                Case 2
                                    If flagSPACEDlagging And Not (thisWall.WallTypeClassIndex = 1) And Not (thisWall.WallTypeClassIndex = 2) And Not (thisWall.WallTypeClassIndex = 4) And Not (thisWall.WallTypeClassIndex = 43) And Not (thisWall.WallTypeClassIndex = 5) Then
                                        tmpPoint.x = newPnt.x + thisWall.W / 2.0 + myThick / 2.0
                                        myLeft = newPnt.x + thisWall.W / 2.0
                                    Else
                                        myLeft = newPnt.x + beamD / 2.0 + myThick / 2.0
                                        tmpPoint.x = newPnt.x + beamD / 2.0 + myThick / 2.0
                                    End If
                            End Select
                            Dim raccord As Double
                            If flagUseSurfaceElevations Then
                                tmpPoint.y = Math.Max(surfaceElevationLeft, surfaceElevationRight)
                                raccord = Math.Abs(surfaceElevationLeft - surfaceElevationRight)

                            Else
                                raccord = currentL
                            End If

                            ' Steel tubes are drawn as one solid rectangle of colour index 163,
                            ' spanning the whole lagging height on the LAGGING layer.
                            If thisWall.LagType = MOD_Walls.laggingType.steelTUBEs Then
                                Dim newHatch1 As sHatchType = blck.addFilledRectangle(tmpPoint.x - myThick / 2.0, tmpPoint.y, myThick, -raccord, layerName_Lagging)
                                newHatch1.isSolid = True
                                newHatch1.drawBoundary = True
                                newHatch1.fillColor = 163
                            Else
                                ' vertNum is the board count minus one, with the count rounded
                                ' up to whole boards. Example: raccord 2.5 and pitch 1.0 give vertNum 2,
                                ' so three boards start at 0, 1 and 2 below the top.
                                Dim vertNum As Integer = CInt(Math.Ceiling(raccord / Th1)) - 1
                                ' Each board starts Th1 × i below the top. Every board is Th2 tall
                                ' except the last one, which is trimmed to end at the lagging
                                ' bottom. Example: raccord 2.5 and Th1 1.0 give a last board (i =
                                ' 2) of 1 - (3 - 2.5) = 0.5.
                                For i As Integer = 0 To vertNum
                                    Dim th_corr As Double = Th2
                                    If (Th1 * (i + 1)) > raccord Then
                                        th_corr = Th1 - (Th1 * (i + 1) - raccord)
                                    End If
                                    Dim x0 As Double = tmpPoint.x - myThick / 2
                                    Dim y0 As Double = tmpPoint.y - Th1 * i
                                    ' Each board is a rectangle crossed by two diagonals, drawn as
                                    ' three separate entities.
                                    blck.addRectangle(x0, y0, myThick, -th_corr, layerName_Lagging)
                                    blck.addLine(New slineType(x0, y0, x0 + myThick, y0 - th_corr, layerName_Lagging))
                                    blck.addLine(New slineType(x0 + myThick, y0, x0, y0 - th_corr, layerName_Lagging))
                                Next

                            End If
                    End Select

                ' Sheet piles are an unfilled outline on the BEAMS layer, whatever the active
                ' state.
                Case MOD_Walls.wallType.SHEETPILES
                    Dim newHatch1 As sHatchType = blck.addFilledRectangle(insertPoint.x, insertPoint.y, currentW, -currentL, layerName_Beams)
                    newHatch1.isSolid = False
                    newHatch1.drawBoundary = True
                    newHatch1.fillColor = 254
                    newHatch1.textureScale = 0.7

                ' Secant walls use the same pile or beam choice as soldier piles, but class index
                ' 40 is not in the cage list here.
                Case MOD_Walls.wallType.SECANTPILES
                    Dim newHatch1 As sHatchType = blck.addFilledRectangle(insertPoint.x, insertPoint.y, currentW, -currentL, ucLayer)
                    newHatch1.isSolid = True
                    newHatch1.drawBoundary = True
                    newHatch1.fillColor = 254
                    newHatch1.textureScale = 0.7

                    Dim encapBeam As New encapSteelBeam(thisWall.Beam)
                    Select Case thisWall.WallTypeClassIndex
                        Case 14, 8, 0
                            Dim newPnt As New sVertexType(insertPoint.x + currentW / 2.0, insertPoint.y, 0.0)
                            renderMainPileSide(blck, parentDS, thisWall, newPnt, False)
                        Case Else
                            encapBeam.renderWithCuts(blck, parentDS, insertPoint.x + currentW / 2.0, insertPoint.y, 180.0, currentL, -1.0, layerName_Beams, 90.0, 90.0)
                    End Select

                    ' When secondary piles have their own size, two dashed lines at axis ± size/2
                    ' show them. Example: axis 10.5 and size 0.6 give lines at 10.2 and 10.8.
                    If thisWall.Secant_EmptyPile_Different Then
                        Dim relCoord As Double = thisWall.Secant_EmptyPile_Size / 2.0
                        Dim l1 As New slineType(insertPoint.x + currentW / 2.0 - relCoord, insertPoint.y, insertPoint.x + currentW / 2.0 - relCoord, insertPoint.y - currentL, ucLayer) With {.lineType = "DASH"}
                        Dim l2 As New slineType(insertPoint.x + currentW / 2.0 + relCoord, insertPoint.y, insertPoint.x + currentW / 2.0 + relCoord, insertPoint.y - currentL, ucLayer) With {.lineType = "DASH"}
                        blck.addLine(l1)
                        blck.addLine(l2)
                    End If

                Case MOD_Walls.wallType.TANGENTPILES
                    Dim newHatch1 As sHatchType = blck.addFilledRectangle(insertPoint.x, insertPoint.y, currentW, -currentL, ucLayer)
                    newHatch1.isSolid = True
                    newHatch1.drawBoundary = True
                    newHatch1.fillColor = 254
                    newHatch1.textureScale = 0.7

                    Dim encapBeam As New encapSteelBeam(thisWall.Beam)
                    Select Case thisWall.WallTypeClassIndex
                        Case 14, 8, 0
                            Dim newPnt As New sVertexType(insertPoint.x + currentW / 2.0, insertPoint.y, 0.0)
                            renderMainPileSide(blck, parentDS, thisWall, newPnt, False)
                        Case Else
                            encapBeam.renderWithCuts(blck, parentDS, insertPoint.x + currentW / 2.0, insertPoint.y, 180.0, currentL, -1.0, layerName_Beams, 90.0, 90.0)
                    End Select

                    ' A tangent wall with a pile offset gets an extra filled strip PileOffset wide
                    ' beyond the right face, plus a dashed line at X + PileOffset.
                    If thisWall.UsePileOffset And thisWall.WallType = MOD_Walls.wallType.TANGENTPILES Then
                        Dim relCoord As Double = thisWall.PileOffset
                        Dim relCoordC As Double = thisWall.Secant_EmptyPile_Size / 2.0
                        Dim l1 As New slineType(insertPoint.x + currentW + relCoord, insertPoint.y, insertPoint.x + currentW + relCoord, insertPoint.y - currentL, ucLayer)
                        Dim l1b As New slineType(insertPoint.x + currentW, insertPoint.y, insertPoint.x + currentW, insertPoint.y, ucLayer)
                        Dim l2 As New slineType(insertPoint.x + relCoord, insertPoint.y - currentL, insertPoint.x + relCoord, insertPoint.y - currentL, ucLayer)
                        Dim l2b As New slineType(insertPoint.x + relCoord, insertPoint.y, insertPoint.x + relCoord, insertPoint.y - currentL, ucLayer) With {.lineType = "DASH"}
                        blck.addLine(l1)
                        blck.addLine(l2b)
                        blck.addLine(l1b)
                        blck.addLine(l2)

                        Dim newHatch2 As sHatchType = blck.addFilledRectangle(insertPoint.x + currentW, insertPoint.y, relCoord, -currentL, ucLayer)
                        newHatch2.isSolid = True
                        newHatch2.drawBoundary = True
                        newHatch2.fillColor = 254
                        newHatch2.textureScale = 0.7
                    End If

                ' Diaphragm walls draw the first concrete section. Passing -1 as customL keeps the
                ' element or instance length.
                Case MOD_Walls.wallType.DIAPHRAGMWALL
                    Dim myLagging = thisWall.Diaphragm(0)
                    renderDiaphragmWallSide(blck, parentDS, myLagging, insertPoint, ucLayer, -1.0)

                ' Tremied walls combine a filled panel with the steel beam on the axis. This hatch
                ' sets no texture scale, unlike the other branches.
                Case MOD_Walls.wallType.TREMIDWALL

                    Dim newHatch1 As sHatchType = blck.addFilledRectangle(insertPoint.x, insertPoint.y, currentW, -currentL, ucLayer)
                    newHatch1.isSolid = True
                    newHatch1.drawBoundary = True
                    newHatch1.fillColor = 254

                    Dim encapBeam As New encapSteelBeam(thisWall.Beam)
                    encapBeam.renderWithCuts(blck, parentDS, insertPoint.x + currentW / 2.0, insertPoint.y, 180.0, currentL, -1.0, layerName_Beams, 90.0, 90.0)
                    Dim beamD, beamTf As Double
                    beamD = parentDS.convDXtoBig(encapBeam.thisBeam.D)
                    beamTf = parentDS.convDXtoBig(encapBeam.thisBeam.tf)

                ' Any other wall type falls back to a plain filled W × L rectangle.
                Case Else
                    Dim newHatch1 As sHatchType = blck.addFilledRectangle(insertPoint.x, insertPoint.y, currentW, -currentL, ucLayer)
                    newHatch1.isSolid = True
                    newHatch1.drawBoundary = True
                    newHatch1.fillColor = 254
                    newHatch1.textureScale = 0.7

            End Select

            Return polyWall
        End Function

        ''' <summary>
        ''' Renders a section of the wall as a rectangular polyline (retaining wall rectangle) within a specified graphic object collection.
        ''' </summary>
        ''' <param name="blck">The graphic object (block) collection where the wall section will be rendered.</param>
        ''' <param name="parentDS">The parent design section object containing the project info and dimensioning settings.</param>
        ''' <param name="insertPnt">The insertion point for the wall section rendering.</param>
        ''' <param name="isAlternate">A flag indicating whether the section alternates (e.g, sheet pile shapes, wall pile offsets).</param>
        ''' <param name="isLast">A flag indicating whether this is the last section of the wall in the current design session.</param>
        ''' <param name="spacing">An optional spacing value between objects in the section (e.g., between piles, sheet piles or lagging)</param>
        ''' <returns>The collection of entities <see cref="classEntitiesCollection"/> representing the rendered wall section.</returns>
        Friend Function renderSection(blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, ByRef insertPnt As sVertexType, isAlternate As Boolean, isLast As Boolean, Optional ByVal spacing As Double = -1.0) As classEntitiesCollection
            ' Draws one plan bay starting at insertPnt. A spacing of zero or less means the
            ' default: the sheet width for sheet piles, else the wall spacing S. Example: the
            ' default -1 with S 2.0 gives a 2.0 bay.
            Dim S As Double
            If spacing <= 0.0 Then
                If thisWall.WallType = MOD_Walls.wallType.SHEETPILES Then
                    S = parentDS.convDXtoBig(thisWall.Sheet.b)
                Else
                    S = thisWall.S
                End If

            Else
                S = spacing

            End If


            ' insertPnt is the pile or beam centre for most types. The Case Else rectangle instead
            ' takes it as a corner.
            Select Case thisWall.WallType
                Case MOD_Walls.wallType.soldierPileLagging
                    ' The pile is drawn in every bay. Lagging is skipped when isLast is True,
                    ' because no bay follows the last pile.
                    renderMainPile(blck, parentDS, thisWall, insertPnt, isAlternate)
                    Dim encapBeam As New encapSteelBeam(thisWall.Beam)
                    Dim beamD, beamTf As Double
                    beamD = parentDS.convDXtoBig(encapBeam.thisBeam.D)
                    beamTf = parentDS.convDXtoBig(encapBeam.thisBeam.tf)
                    If Not isLast Then
                        Dim tmpPoint As New sVertexType
                        Dim myThick As Double
                        ' The lagging length is shortened by three web thicknesses and centred in
                        ' the bay. Example: S 2.0 and tw 0.01 give newS 1.97, starting 0.015 above
                        ' insertPnt.y.
                        Dim newS As Double = S - parentDS.convDXtoBig(encapBeam.thisBeam.tw) * 3.0
                        tmpPoint.y = insertPnt.y + (S - newS) / 2.0
                        Dim myLagging As MOD_Lagging.ConcreteLagging

                        ' Thickness by lagging type. NOT_SET leaves myThick at 0, and myLagging is
                        ' only filled for concrete slabs, which is the only branch that reads it.
                        Select Case thisWall.LagType
                            Case MOD_Walls.laggingType.TIMBER
                                Dim tmpLag As MOD_Lagging.TimberLagging = parentDS.arrayRefs.rTimberLaggingSections(thisWall.LagIndex_Timber)
                                myThick = parentDS.convDXtoBig(tmpLag.Thick)

                            Case MOD_Walls.laggingType.concreteSLAB
                                If thisWall.LagIndex_Conc < 0 Then myLagging = parentDS.arrayRefs.rConcreteLaggingSections(0) Else myLagging = parentDS.arrayRefs.rConcreteLaggingSections(thisWall.LagIndex_Conc)
                                myThick = parentDS.convDXtoBig(myLagging.MySlab.H)

                            Case MOD_Walls.laggingType.steelTUBEs

                                myThick = parentDS.convDXtoBig(thisWall.Lag_SteelT)
                            Case MOD_Walls.laggingType.NOT_SET

                        End Select


                        ' Spacing here depends only on W > beamD; the class-index 0 and 40 cases
                        ' that render adds are not included.
                        Dim flagSPACEDlagging As Boolean = (thisWall.W > beamD)
                        Dim myLeft As Double
                        Select Case thisWall.LagPosition
                            Case -2
                                If flagSPACEDlagging And Not (thisWall.WallTypeClassIndex = 1) And Not (thisWall.WallTypeClassIndex = 2) And Not (thisWall.WallTypeClassIndex = 4) And Not (thisWall.WallTypeClassIndex = 43) And Not (thisWall.WallTypeClassIndex = 5) Then
                                    tmpPoint.x = insertPnt.x - thisWall.W / 2.0 - myThick / 2.0
                                    myLeft = insertPnt.x - thisWall.W / 2.0
                                Else
                                    myLeft = insertPnt.x - beamD / 2.0 - myThick / 2.0
                                    tmpPoint.x = insertPnt.x - beamD / 2.0 - myThick / 2.0
                                End If
                            ' For inner positions, myLeft is the lagging face on the far side from
                            ' the flange (one full thickness in), while tmpPoint.x is its centre.
                            Case -1
                                myLeft = insertPnt.x - beamD / 2.0 + beamTf + myThick
                                tmpPoint.x = insertPnt.x - beamD / 2.0 + beamTf + myThick / 2.0
                            Case 0
                                myLeft = insertPnt.x
                                tmpPoint.x = insertPnt.x
                            Case 1
                                myLeft = insertPnt.x + beamD / 2.0 - beamTf - myThick
                                tmpPoint.x = insertPnt.x + beamD / 2.0 - beamTf - myThick / 2.0
                            Case 2
                                If flagSPACEDlagging And Not (thisWall.WallTypeClassIndex = 1) And Not (thisWall.WallTypeClassIndex = 2) And Not (thisWall.WallTypeClassIndex = 4) And Not (thisWall.WallTypeClassIndex = 43) And Not (thisWall.WallTypeClassIndex = 5) Then
                                    tmpPoint.x = insertPnt.x + thisWall.W / 2.0 + myThick / 2.0
                                    myLeft = insertPnt.x + thisWall.W / 2.0
                                Else
                                    myLeft = insertPnt.x + beamD / 2.0 + myThick / 2.0
                                    tmpPoint.x = insertPnt.x + beamD / 2.0 + myThick / 2.0
                                End If
                        End Select


                        ' When spaced and not class index 1, lagging away from the outer faces is
                        ' trimmed to where it meets the circular pile of radius W/2: piledist =
                        ' √((W/2)² + d²), with d the horizontal offset of myLeft from the axis.
                        ' Example: W 0.6 and position 0 give d 0, piledist 0.3, newS = S - 0.6,
                        ' start y + 0.3, so the lagging runs pile edge to pile edge.
                        If flagSPACEDlagging And Not (thisWall.WallTypeClassIndex = 1) Then
                            Dim S_absDelta As Double = Math.Abs(myLeft - insertPnt.x)
                            Dim piledist As Double = Math.Sqrt((thisWall.W / 2.0) ^ 2 + (S_absDelta) ^ 2)
                            If Math.Abs(thisWall.LagPosition) <> 2 Then
                                newS = S - thisWall.W * 2.0 + piledist * 2.0
                                tmpPoint.y = insertPnt.y + thisWall.W - piledist
                            End If
                        End If

                        ' Concrete slabs reuse the diaphragm plan drawing, centred on tmpPoint and
                        ' spanning newS. Timber and tubes get a plain rectangle centred on
                        ' tmpPoint.x.
                        If thisWall.LagType = MOD_Walls.laggingType.concreteSLAB Then
                            renderDiaphragmWallTop(blck, parentDS, myLagging.MySlab, tmpPoint, newS)

                        Else
                            Dim newHatch3 As sHatchType = blck.addFilledRectangle(tmpPoint.x - myThick / 2.0, tmpPoint.y, myThick, newS, layerName_Lagging)
                            newHatch3.drawBoundary = True
                            ' Tubes are solid with colour index 163; timber is a pattern hatch
                            ' with colour index 30 and isSolid False.
                            If thisWall.LagType = MOD_Walls.laggingType.steelTUBEs Then
                                newHatch3.fillColor = 163
                                newHatch3.isSolid = True
                            Else
                                newHatch3.fillColor = 30
                                newHatch3.isSolid = False
                            End If

                            newHatch3.textureScale = 0.7
                        End If

                    End If


                Case MOD_Walls.wallType.SHEETPILES
                    Dim thisSheetPile = thisWall.Sheet
                    ' The sheet section is drawn at insertPnt. isAlternate flips the profile for
                    ' alternating sheets.
                    renderSheetPile(blck, parentDS, thisSheetPile, insertPnt, isAlternate)

                Case MOD_Walls.wallType.SECANTPILES
                    ' Secant bays pass the resolved spacing S so that the secondary piles fill the
                    ' gap to the next main pile.
                    renderSecantPile(blck, parentDS, thisWall, insertPnt, S, isAlternate, isLast)

                Case MOD_Walls.wallType.TANGENTPILES
                    renderMainPile(blck, parentDS, thisWall, insertPnt, isAlternate)

                Case MOD_Walls.wallType.DIAPHRAGMWALL
                    Dim thisConcrete = thisWall.Diaphragm(0)
                    Dim thisSpacing As Double = thisWall.S
                    ' The panel spans thisWall.S directly, independent of the spacing argument.
                    renderDiaphragmWallTop(blck, parentDS, thisConcrete, insertPnt, thisSpacing)

                Case MOD_Walls.wallType.TREMIDWALL
                    Dim encapBeam As New encapSteelBeam(thisWall.Beam)
                    Dim beamD, beamW, beamTf As Double
                    beamD = parentDS.convDXtoBig(encapBeam.thisBeam.D)
                    beamW = thisWall.W

                    Dim localOffset As Double = 0.0
                    Dim relCoord As Double
                    ' Beam layout by class index. 23 draws two sections facing opposite ways at ±
                    ' ChannelOffset/2. 24 draws one section shifted by bf/2. 47 draws two at ±
                    ' (ChannelOffset + bf)/2. All others draw one centred section. Example for 47:
                    ' ChannelOffset 0.1 and bf 0.2 give ± 0.15.
                    Select Case thisWall.WallTypeClassIndex
                        Case 23

                            relCoord = parentDS.convDXtoBig(thisWall.ChannelOffset / 2.0)

                            encapBeam.renderSection(blck, parentDS, insertPnt.x + localOffset, insertPnt.y + relCoord, 90.0, layerName_Beams)
                            encapBeam.renderSection(blck, parentDS, insertPnt.x + localOffset, insertPnt.y - relCoord, -90.0, layerName_Beams)

                        Case 24
                            relCoord = parentDS.convDXtoBig(encapBeam.thisBeam.bf) / 2.0
                            Dim ang As Double = 90.0
                            encapBeam.renderSection(blck, parentDS, insertPnt.x + localOffset, insertPnt.y + relCoord, ang, layerName_Beams)
                        Case 47
                            relCoord = parentDS.convDXtoBig((thisWall.ChannelOffset + thisWall.Beam.bf) / 2.0)
                            encapBeam.renderSection(blck, parentDS, insertPnt.x + localOffset, insertPnt.y + relCoord, 90.0, layerName_Beams)
                            encapBeam.renderSection(blck, parentDS, insertPnt.x + localOffset, insertPnt.y - relCoord, -90.0, layerName_Beams)
                        Case Else
                            encapBeam.renderSection(blck, parentDS, insertPnt.x + localOffset, insertPnt.y, 90.0, layerName_Beams)
                    End Select
                    If Not isLast Then
                        'adds the soldier pile lagging/panel portion
                        Dim newPnt As sVertexType = New sVertexType(insertPnt.x - beamW / 2.0, insertPnt.y, 0.0)
                        Dim newHatch3 As sHatchType = blck.addFilledRectangle(newPnt.x, newPnt.y, thisWall.W, S, layerName_Walls)

                        newHatch3.fillColor = 254
                        ' Class index 23 shows the panel through the hatch boundary. Otherwise two
                        ' open polylines outline the concrete on each side of the beam, each W/2 -
                        ' beamD/2 wide. Example: W 1.0 and beamD 0.4 give 0.3 per side.
                        If thisWall.WallTypeClassIndex = 23 Then
                            newHatch3.drawBoundary = True
                        Else
                            Dim newPline As New sPolylineType(layerName_Walls, "ByLayer")
                            newPline.addVertex(New sVertexType(newPnt.x + beamW / 2.0 - beamD / 2.0, newPnt.y, 0.0))
                            newPline.addVertex(New sVertexType(newPnt.x, newPnt.y, 0.0))
                            newPline.addVertex(New sVertexType(newPnt.x, newPnt.y + S, 0.0))
                            newPline.addVertex(New sVertexType(newPnt.x + beamW / 2.0 - beamD / 2.0, newPnt.y + S, 0.0))
                            blck.addPolyline(newPline)
                            Dim newPline_bis As New sPolylineType(layerName_Walls, "ByLayer")
                            newPline_bis.addVertex(New sVertexType(newPnt.x + beamW / 2.0 + beamD / 2.0, newPnt.y, 0.0))
                            newPline_bis.addVertex(New sVertexType(newPnt.x + beamW, newPnt.y, 0.0))
                            newPline_bis.addVertex(New sVertexType(newPnt.x + beamW, newPnt.y + S, 0.0))
                            newPline_bis.addVertex(New sVertexType(newPnt.x + beamW / 2.0 + beamD / 2.0, newPnt.y + S, 0.0))
                            blck.addPolyline(newPline_bis)
                        End If
                    End If

                ' Combined beam and sheet-pile bay: piles at the bay origin, then a pair of sheets
                ' filling the space to the next pile.
                Case MOD_Walls.wallType.stIntrigue
                    Dim encapBeam As New encapSteelBeam(thisWall.Beam)
                    Dim beamD, beamBF, beamTf As Double
                    beamD = parentDS.convDXtoBig(encapBeam.thisBeam.D)
                    beamBF = parentDS.convDXtoBig(encapBeam.thisBeam.bf)
                    beamTf = parentDS.convDXtoBig(encapBeam.thisBeam.tf)

                    Dim thisPile As MOD_SheetPiles.SheetPile = thisWall.Sheet
                    Dim sheetH As Double = parentDS.convDXtoBig(thisPile.h)
                    Dim sheetB As Double = parentDS.convDXtoBig(thisPile.b)
                    Dim sheetTf As Double = parentDS.convDXtoBig(thisPile.Tf)
                    Dim sheetTw As Double = parentDS.convDXtoBig(thisPile.Tw)

                    Dim flagDouble As Boolean = True
                    Dim mySpace, Voffs, Hoffs As Double


                    Select Case thisWall.WallTypeClassIndex
                        ' mySpace is what is left of the bay after one flange width and two sheet
                        ' widths, split evenly on both sides of the pair. Example: S 2.0, bf 0.3
                        ' and b 0.6 give mySpace 0.5 and Hoffs 0.4, so the sheets span y + 0.4 to
                        ' y + 1.6, leaving 0.4 on each side.
                        Case 26
                            mySpace = S - beamBF - 2.0 * sheetB
                            Voffs = sheetH / 2.0 - beamD / 2.0
                            Hoffs = beamBF / 2.0 + mySpace / 2.0
                            renderMainPile(blck, parentDS, thisWall, insertPnt, False)

                        Case 27
                            mySpace = S - beamBF - 2.0 * sheetB
                            Voffs = sheetH / 2.0 - beamD / 2.0
                            Hoffs = beamBF / 2.0 + mySpace / 2.0

                            ' Class index 27 draws two piles, back to back, at ± (bf/2 + 0.005),
                            ' so they stand 0.01 apart.
                            Dim sw As Double = 0.01
                            Dim p1 As New sVertexType(insertPnt.x, insertPnt.y - beamBF / 2.0 - sw / 2.0, 0)
                            Dim p2 As New sVertexType(insertPnt.x, insertPnt.y + beamBF / 2.0 + sw / 2.0, 0)
                            renderMainPile(blck, parentDS, thisWall, p1, False)
                            renderMainPile(blck, parentDS, thisWall, p2, False)

                        Case 28
                            mySpace = S - beamBF - 2.0 * sheetB
                            Voffs = -sheetH / 2.0
                            Hoffs = beamBF / 2.0 + mySpace / 2.0
                            renderMainPile(blck, parentDS, thisWall, insertPnt, False)
                            ' Class indices 28 and 46 centre the sheets on the pile line (Voffs =
                            ' -sheetH/2) and clear flagDouble, which swaps which sheet of the pair
                            ' is drawn as the alternate.
                            flagDouble = False
                        Case 46
                            mySpace = S - beamBF - 2.0 * sheetB
                            Voffs = -sheetH / 2.0
                            Hoffs = beamBF / 2.0 + mySpace / 2.0
                            renderMainPile(blck, parentDS, thisWall, insertPnt, False)
                            flagDouble = False
                    End Select

                    ' Any class index not listed leaves the offsets at zero and draws no pile, but
                    ' the sheet pair below is still drawn for non-last bays.
                    If Not isLast Then
                        Dim tmpSheet = thisWall.CombinedSheetData

                        Dim newPnt As New sVertexType(insertPnt.x + Voffs, insertPnt.y + Hoffs, 0)
                        Dim newPnt2 As New sVertexType(insertPnt.x + Voffs, insertPnt.y + Hoffs + sheetB, 0)
                        ' The two sheets get opposite isAlternate values, so their profiles
                        ' alternate; the second sheet starts one sheet width (b) above the first.
                        renderSheetPile(blck, parentDS, thisPile, newPnt, flagDouble)
                        renderSheetPile(blck, parentDS, thisPile, newPnt2, Not flagDouble)

                    End If


                ' Fallback bay: an unfilled rectangle W × S on the WALL layer with its corner at
                ' insertPnt, not centred on it.
                Case Else
                    Dim newHatch1 As sHatchType = blck.addFilledRectangle(insertPnt.x, insertPnt.y, thisWall.W, S, layerName_Walls)
                    newHatch1.isSolid = False
                    newHatch1.drawBoundary = True
                    newHatch1.fillColor = 7
                    newHatch1.textureScale = 0.7

            End Select

            Return blck
        End Function

        ''' <summary>
        ''' Renders the dimensions of a wall section within a specified graphic collection object,
        ''' including details such as beam dimensions, spacing, and cover for diaphragm walls.
        ''' </summary>
        ''' <param name="prj">The project whose entities collection receives the wall section dimensions.</param>
        ''' <param name="parentDS">The parent design section object containing the project info and dimensioning settings.</param>
        ''' <param name="insertPnt">The insertion point for rendering the wall section dimensions.</param>
        ''' <param name="txtHt">The height of the text for rendering dimensions.</param>
        ''' <param name="layerName">The name of the layer where the dimensions will be rendered.</param>
        ''' <param name="isAlternate">Indicates whether the wall section alternates (e.g, sheet pile shapes, wall pile offsets).</param>
        ''' <param name="isLast">Indicates whether this is the last section of the wall in the current design session.</param>
        ''' <param name="spacing">Optional spacing value to override the wall's default spacing.</param>
        ''' <returns>The collection of entities <see cref="classEntitiesCollection"/> with the rendered dimensions.</returns>
        Friend Function renderSectionDimensions(ByRef prj As classProject, ByRef parentDS As encapDesignSection, ByRef insertPnt As sVertexType, txtHt As Double, layerName As String, isAlternate As Boolean, isLast As Boolean, Optional ByVal spacing As Double = -1.0) As classEntitiesCollection
            ' Dimensions and labels go into prj.entities; blck is that same collection. Non-last
            ' bays get width and spacing dimensions. The last bay gets type-specific labels:
            ' lagging thickness, sheet designation, pile sizes, beams, channel gap and
            ' reinforcement.
            Dim blck = prj.entities
            Dim textSpace As Double = txtHt * 3.0
            Dim S As Double
            ' Same default-spacing rule as renderSection, so both methods agree on the bay length.
            If spacing <= 0.0 Then
                If thisWall.WallType = MOD_Walls.wallType.SHEETPILES Then
                    S = parentDS.convDXtoBig(thisWall.Sheet.b)
                Else
                    S = thisWall.S
                End If

            Else
                S = spacing

            End If
            Dim W As Double = thisWall.W
            Dim Rdim As Double = 0.0
            Dim topRightP, botRightP As sVertexType

            If Not isLast Then

                ' The spacing dimension runs along the left face (x - W/2) from the bay start to S
                ' above it.
                topRightP = New sVertexType(insertPnt.x - W / 2.0, insertPnt.y + S)
                botRightP = New sVertexType(insertPnt.x - W / 2.0, insertPnt.y)
                Dim botLeftP, botRightP2 As sVertexType
                Dim tmpDirectionSafetyFlag As Integer = 1
                Select Case thisWall.WallType
                    ' Pile-based types place the width dimension half a width below the pile
                    ' centre. Class index 27 doubles that shift because it draws two piles side by
                    ' side.
                    Case MOD_Walls.wallType.soldierPileLagging, MOD_Walls.wallType.SECANTPILES, MOD_Walls.wallType.TANGENTPILES, MOD_Walls.wallType.stIntrigue
                        botLeftP = New sVertexType(insertPnt.x - W / 2.0, insertPnt.y - W / 2.0)
                        botRightP2 = New sVertexType(insertPnt.x + W / 2.0, insertPnt.y - W / 2.0)
                        If thisWall.WallTypeClassIndex = 27 Then
                            botLeftP.y -= W / 2.0
                            botRightP2.y -= W / 2.0
                        End If

                    Case MOD_Walls.wallType.TREMIDWALL
                        botLeftP = New sVertexType(insertPnt.x - W / 2.0, insertPnt.y)
                        botRightP2 = New sVertexType(insertPnt.x + W / 2.0, insertPnt.y)
                        ' For tremied walls the width dimension is pushed out by half the beam
                        ' depth so that it clears the beam drawing.
                        Rdim = parentDS.convDXtoBig(thisWall.Beam.D) / 2.0

                    Case MOD_Walls.wallType.DIAPHRAGMWALL
                        Dim thisConcrete = thisWall.Diaphragm(0)
                        botLeftP = New sVertexType(insertPnt.x - W / 2.0, insertPnt.y)
                        botRightP2 = New sVertexType(insertPnt.x + W / 2.0, insertPnt.y)
                        ' T-shaped panels get a web-thickness dimension centred at S/2: type 1 on
                        ' the right face, type 2 on the left. Type 2 also moves the spacing
                        ' dimension to the right face and flips its offset through
                        ' tmpDirectionSafetyFlag so that it lies outside.
                        Select Case thisConcrete.Type
                            Case 1
                                Dim tmpCosproj As Double = parentDS.convDXtoBig(thisConcrete.Tw)
                                Dim tmpV1 As New sVertexType(insertPnt.x + W / 2.0, insertPnt.y + S / 2.0 + tmpCosproj / 2.0)
                                Dim tmpV2 As New sVertexType(insertPnt.x + W / 2.0, insertPnt.y + S / 2.0 - tmpCosproj / 2.0)
                                prj.entities.addLinearDimension(New sLinearDimension(tmpV1, tmpV2, 1, textSpace, txtHt, layerName))
                            Case 2
                                Dim tmpCosproj As Double = parentDS.convDXtoBig(thisConcrete.Tw)
                                Dim tmpV1 As New sVertexType(insertPnt.x - W / 2.0, insertPnt.y + S / 2.0 + tmpCosproj / 2.0)
                                Dim tmpV2 As New sVertexType(insertPnt.x - W / 2.0, insertPnt.y + S / 2.0 - tmpCosproj / 2.0)
                                prj.entities.addLinearDimension(New sLinearDimension(tmpV1, tmpV2, 1, -textSpace, txtHt, layerName))
                                topRightP.x += W
                                botRightP.x += W
                                tmpDirectionSafetyFlag = -1
                        End Select

                    Case Else
                        botLeftP = New sVertexType(insertPnt.x - W / 2.0, insertPnt.y)
                        botRightP2 = New sVertexType(insertPnt.x + W / 2.0, insertPnt.y)
                End Select

                ' The width dimension runs between the bottom points with its offset increased by
                ' Rdim, which is nonzero only for tremied walls. The spacing dimension offset is
                ' flipped by tmpDirectionSafetyFlag.
                prj.entities.addLinearDimension(New sLinearDimension(botRightP2, botLeftP, 2, textSpace + Rdim, txtHt, layerName))
                prj.entities.addLinearDimension(New sLinearDimension(topRightP, botRightP, 1, -textSpace * tmpDirectionSafetyFlag, txtHt, layerName))
            Else

                ' Clamps a negative concrete lagging index to 0 on the wall template itself, so
                ' the index read below is valid and the change persists on the template.
                thisWall.LagIndex_Conc = Math.Max(thisWall.LagIndex_Conc, 0)


                Select Case thisWall.WallType
                    ' Labels the lagging thickness of the last soldier-pile bay. The lagging
                    ' centre x is found with the same LagPosition rules as renderSection.
                    Case MOD_Walls.wallType.soldierPileLagging
                        Dim encapBeam As New encapSteelBeam(thisWall.Beam)
                        Dim beamD, beamTf As Double
                        beamD = parentDS.convDXtoBig(encapBeam.thisBeam.D)
                        beamTf = parentDS.convDXtoBig(encapBeam.thisBeam.tf)
                        Dim tmpPoint As New sVertexType
                        Dim myThick As Double
                        Dim newS As Double = S - parentDS.convDXtoBig(encapBeam.thisBeam.tw) * 3.0
                        ' The y here is measured downward from insertPnt, unlike renderSection,
                        ' which adds the same offset.
                        tmpPoint.y = insertPnt.y - (S - newS) / 2.0
                        Dim tmpLag As MOD_Lagging.TimberLagging
                        Dim myLagging As MOD_Lagging.ConcreteLagging

                        Select Case thisWall.LagType
                            Case MOD_Walls.laggingType.TIMBER
                                tmpLag = parentDS.arrayRefs.rTimberLaggingSections(thisWall.LagIndex_Timber)
                                myThick = parentDS.convDXtoBig(tmpLag.Thick)

                            Case MOD_Walls.laggingType.concreteSLAB
                                myLagging = parentDS.arrayRefs.rConcreteLaggingSections(thisWall.LagIndex_Conc)
                                myThick = parentDS.convDXtoBig(myLagging.MySlab.H)

                            Case MOD_Walls.laggingType.steelTUBEs

                                myThick = parentDS.convDXtoBig(thisWall.Lag_SteelT)
                            Case MOD_Walls.laggingType.NOT_SET

                        End Select

                        Dim flagSPACEDlagging As Boolean = (thisWall.W > beamD)
                        Dim myLeft As Double
                        Select Case thisWall.LagPosition
                            Case -2
                                If flagSPACEDlagging And Not (thisWall.WallTypeClassIndex = 1) And Not (thisWall.WallTypeClassIndex = 2) And Not (thisWall.WallTypeClassIndex = 4) And Not (thisWall.WallTypeClassIndex = 43) And Not (thisWall.WallTypeClassIndex = 5) Then
                                    tmpPoint.x = insertPnt.x - thisWall.W / 2.0 - myThick / 2.0
                                    myLeft = insertPnt.x - thisWall.W / 2.0
                                Else
                                    myLeft = insertPnt.x - beamD / 2.0 - myThick / 2.0
                                    tmpPoint.x = insertPnt.x - beamD / 2.0 - myThick / 2.0
                                End If
                            Case -1
                                myLeft = insertPnt.x - beamD / 2.0 + beamTf
                                tmpPoint.x = insertPnt.x - beamD / 2.0 + beamTf + myThick / 2.0
                            Case 0
                                myLeft = insertPnt.x
                                tmpPoint.x = insertPnt.x
                            Case 1
                                myLeft = insertPnt.x + beamD / 2.0 - beamTf
                                tmpPoint.x = insertPnt.x + beamD / 2.0 - beamTf - myThick / 2.0
                            Case 2
                                If flagSPACEDlagging And Not (thisWall.WallTypeClassIndex = 1) And Not (thisWall.WallTypeClassIndex = 2) And Not (thisWall.WallTypeClassIndex = 4) And Not (thisWall.WallTypeClassIndex = 43) And Not (thisWall.WallTypeClassIndex = 5) Then
                                    tmpPoint.x = insertPnt.x + thisWall.W / 2.0 + myThick / 2.0
                                    myLeft = insertPnt.x + thisWall.W / 2.0
                                Else
                                    myLeft = insertPnt.x + beamD / 2.0 + myThick / 2.0
                                    tmpPoint.x = insertPnt.x + beamD / 2.0 + myThick / 2.0
                                End If
                        End Select


                        ' The thickness arrow is drawn at the lagging centre, half a bay below
                        ' insertPnt.
                        Dim dimPnt As New sVertexType(tmpPoint.x, insertPnt.y - S / 2.0, 0.0)
                        Dim tmpB As New sSimpleBlock("0")
                        Dim tmpSTR As String
                        ' Timber and concrete slab show their section thickness with two decimals
                        ' and the length unit. Steel tubes and NOT_SET leave tmpSTR as Nothing,
                        ' which renderArrowsOutsideHorizontal turns into an empty label.
                        Select Case thisWall.LagType
                            Case MOD_Walls.laggingType.TIMBER
                                tmpSTR = String.Format("{0:0.00} " & parentDS.thisSection.ProjectInfo.UnitD, tmpLag.Thick)
                            Case MOD_Walls.laggingType.concreteSLAB
                                tmpSTR = String.Format("{0:0.00} " & parentDS.thisSection.ProjectInfo.UnitD, myLagging.MySlab.H)

                        End Select

                        tmpB = renderArrowsOutsideHorizontal(dimPnt, myThick, txtHt, tmpSTR, layerName, True, False)
                        prj.entities.addSimpleBlock(tmpB)


                    Case MOD_Walls.wallType.SHEETPILES
                        ' U sheets attach the designation leader at half the sheet width; other
                        ' shapes attach it at 80 percent. In both cases the leader rises up and to
                        ' the left of the left face.
                        If thisWall.Sheet.Shape = "U" Then
                            Dim topLeftP As New sVertexType(insertPnt.x - W / 2.0, insertPnt.y + S * 0.5)
                            Dim topLeft2 As New sVertexType(topLeftP.x - textSpace * 1.5, topLeftP.y + textSpace * 0.5)
                            Dim topLeft3 As New sVertexType(topLeftP.x - textSpace * 1.5, topLeftP.y + textSpace * 2.5)
                            Dim tmpDetail As sSimpleBlock = prj.entities.renderLeaderLine(topLeft3, topLeftP, topLeft2, txtHt, 0, layerName)
                            blck.addSimpleBlock(tmpDetail)
                            Dim tmpTxt As New sTextType(thisWall.Sheet.Designation, topLeft3.x, topLeft3.y + txtHt * 0.3, txtHt, 0.0, layerName) With {.alignment = 10}
                            prj.entities.addLabel(tmpTxt)
                        Else
                            Dim topLeftP As New sVertexType(insertPnt.x - W / 2.0, insertPnt.y + S * 0.8)
                            Dim topLeft2 As New sVertexType(topLeftP.x - textSpace * 1.5, topLeftP.y + textSpace * 0.5)
                            Dim topLeft3 As New sVertexType(topLeftP.x - textSpace * 1.5, topLeftP.y + textSpace * 2.5)
                            Dim tmpDetail As sSimpleBlock = prj.entities.renderLeaderLine(topLeft3, topLeftP, topLeft2, txtHt, 0, layerName)
                            blck.addSimpleBlock(tmpDetail)
                            Dim tmpTxt As New sTextType(thisWall.Sheet.Designation, topLeft3.x, topLeft3.y + txtHt * 0.3, txtHt, 0.0, layerName) With {.alignment = 10}
                            prj.entities.addLabel(tmpTxt)
                        End If

                    Case MOD_Walls.wallType.SECANTPILES
                        Dim tmpBeamPilePitch As Double = thisWall.Secant_EmptyPile_Size
                        ' Secondary pile size is only dimensioned when it differs from W: a width
                        ' dimension above the pile and a leader labelled with the phi sign and two
                        ' decimals. Example: size 0.6 gives the label φ0.60.
                        If tmpBeamPilePitch <> W Then
                            Dim botLeftP As New sVertexType(insertPnt.x - tmpBeamPilePitch / 2.0, insertPnt.y + W / 2.0)
                            Dim botRightP2 As New sVertexType(insertPnt.x + tmpBeamPilePitch / 2.0, insertPnt.y + W / 2.0)
                            prj.entities.addLinearDimension(New sLinearDimension(botRightP2, botLeftP, 2, -textSpace, txtHt, layerName))

                            Dim botLeftP_Bis As New sVertexType(insertPnt.x - tmpBeamPilePitch / 2.0, insertPnt.y - S / 2.0)
                            Dim botLeftP_Bis_End As New sVertexType(insertPnt.x - tmpBeamPilePitch / 2.0 - textSpace, insertPnt.y - S / 2.0)
                            Dim tmpDetail As sSimpleBlock = prj.entities.renderLeaderLine(botLeftP_Bis_End, botLeftP_Bis, Nothing, txtHt, 0, layerName)
                            blck.addSimpleBlock(tmpDetail)
                            Dim tmpSTR As String = String.Format(Mod_Math.GREEK_PHI & "{0:0.00}", tmpBeamPilePitch)
                            Dim tmpTxt As New sTextType(tmpSTR, botLeftP_Bis_End.x, botLeftP_Bis_End.y - txtHt * 0.5, txtHt, 0.0, layerName) With {.alignment = 11}
                            prj.entities.addLabel(tmpTxt)

                        End If

                    Case MOD_Walls.wallType.TANGENTPILES
                        Dim mySS As Double = thisWall.PileOffset
                        ' The tangent pile offset is dimensioned only when it is positive, from
                        ' the pile axis to axis + PileOffset.
                        If mySS > 0 Then
                            Dim botLeftP As New sVertexType(insertPnt.x, insertPnt.y + W / 2.0)
                            Dim botRightP2 As New sVertexType(insertPnt.x + mySS, insertPnt.y + W / 2.0)
                            prj.entities.addLinearDimension(New sLinearDimension(botRightP2, botLeftP, 2, -textSpace, txtHt, layerName))
                        End If

                    Case MOD_Walls.wallType.DIAPHRAGMWALL
                        Dim myLagging = thisWall.Diaphragm(0)
                        Dim myH As Double = parentDS.convDXtoBig(myLagging.H)
                        Dim myTf As Double = parentDS.convDXtoBig(myLagging.Tf)
                        Dim myTw As Double = parentDS.convDXtoBig(myLagging.Tw)
                        Dim mytopSet As MOD_ConcreteSections.ReinforcementSet = myLagging.RStop(0).clone
                        Dim mybotSet As MOD_ConcreteSections.ReinforcementSet = myLagging.RSbot(0).clone
                        Dim myCover As MOD_Concrete.Rebar = myLagging.Rv

                        Dim botLeftP As New sVertexType(insertPnt.x - W / 2.0, insertPnt.y + S)
                        Dim botRightP2 As New sVertexType(insertPnt.x + W / 2.0, insertPnt.y + S)
                        ' T-shaped diaphragm panels split the top width dimension at the flange:
                        ' type 1 measures Tf from the left face, type 2 from the right face. Type
                        ' 0 adds no split.
                        Select Case myLagging.Type
                            Case 1
                                Dim flangeP As New sVertexType(insertPnt.x - W / 2.0 + myTf, insertPnt.y + S)
                                prj.entities.addLinearDimension(New sLinearDimension(botRightP2, flangeP, 2, -textSpace, txtHt, layerName))
                                prj.entities.addLinearDimension(New sLinearDimension(flangeP, botLeftP, 2, -textSpace, txtHt, layerName))
                            Case 2
                                Dim flangeP As New sVertexType(insertPnt.x + W / 2.0 - myTf, insertPnt.y + S)
                                prj.entities.addLinearDimension(New sLinearDimension(botRightP2, flangeP, 2, -textSpace, txtHt, layerName))
                                prj.entities.addLinearDimension(New sLinearDimension(flangeP, botLeftP, 2, -textSpace, txtHt, layerName))
                            Case 0

                        End Select


                        ' Leaders point at the first top and first bottom bar lines, cover C in
                        ' from each face. They are raised one text height above mid-bay and
                        ' labelled with the bar names.
                        Dim myDxAtop As Double = parentDS.convDXtoBig(mytopSet.C)
                        Dim newTextP2 As New sVertexType(insertPnt.x - W / 2.0 + myDxAtop, insertPnt.y + (S) / 2.0 + txtHt)
                        Dim newTextP21 As New sVertexType(newTextP2.x - textSpace * 0.5, newTextP2.y + textSpace)
                        Dim newTextP22 As New sVertexType(newTextP2.x - textSpace, newTextP2.y + textSpace)
                        Dim tmpTextStopBig As sSimpleBlock = prj.entities.renderLeaderLine(newTextP22, newTextP2, newTextP21, txtHt, 0, layerName)
                        blck.addSimpleBlock(tmpTextStopBig)
                        Dim tmpTextStopBig_TXT As New sTextType(mytopSet.R.Name, newTextP22.x - txtHt * 0.5, newTextP22.y - txtHt * 0.5, txtHt, 0.0, layerName) With {.alignment = 11}
                        prj.entities.addLabel(tmpTextStopBig_TXT)

                        Dim myDyAweb As Double = parentDS.convDXtoBig(mybotSet.C)
                        Dim newTextP2b As New sVertexType(insertPnt.x + W / 2.0 - myDyAweb, insertPnt.y + (S) / 2.0 + txtHt)
                        Dim newTextP21b As New sVertexType(newTextP2b.x + textSpace * 0.5, newTextP2b.y + textSpace)
                        Dim newTextP22b As New sVertexType(newTextP2b.x + textSpace, newTextP2b.y + textSpace)
                        Dim tmpTextStopBig_bis As sSimpleBlock = prj.entities.renderLeaderLine(newTextP22b, newTextP2b, newTextP21b, txtHt, 0, layerName)
                        blck.addSimpleBlock(tmpTextStopBig_bis)
                        Dim tmpTextStopBig_bis_TXT As New sTextType(mybotSet.R.Name, newTextP22b.x + txtHt * 0.5, newTextP22b.y - txtHt * 0.5, txtHt, 0.0, layerName)
                        prj.entities.addLabel(tmpTextStopBig_bis_TXT)

                        ' One cover dimension per top reinforcement layer. Each is centred on its
                        ' cover band and stacked 1.2 text heights lower than the one before, so
                        ' the layers do not overlap.
                        For i As Integer = 0 To myLagging.RStop.Length - 1
                            Dim mySet As MOD_ConcreteSections.ReinforcementSet = myLagging.RStop(i).clone
                            Dim nBars As Integer = mySet.N
                            Dim newBotP As New sVertexType(insertPnt.x - myH / 2.0, insertPnt.y)
                            Dim dy As Double = parentDS.convDXtoBig(mySet.C)
                            Dim newDimPnt As New sVertexType(insertPnt.x - W / 2.0 + dy / 2.0, insertPnt.y + S / 2.0 - i * txtHt * 1.2)
                            Dim dimBlck As New sSimpleBlock("0")
                            Dim tmpSTR As String = String.Format("{0:0.00} " & parentDS.thisSection.ProjectInfo.UnitD, mySet.C)
                            dimBlck = renderArrowsOutsideHorizontal(newDimPnt, dy, txtHt, tmpSTR, layerName, True, True)
                            prj.entities.addSimpleBlock(dimBlck)
                        Next

                        ' Same stacking for bottom layers, measured from the right face, with text
                        ' on the right side of the arrows.
                        For i As Integer = 0 To myLagging.RSbot.Length - 1
                            Dim mySet As MOD_ConcreteSections.ReinforcementSet = myLagging.RSbot(i).clone
                            Dim nBars As Integer = mySet.N
                            Dim newBotP As New sVertexType(insertPnt.x + myH / 2.0, insertPnt.y)
                            Dim dy As Double = parentDS.convDXtoBig(mySet.C)
                            Dim newDimPnt As New sVertexType(insertPnt.x + W / 2.0 - dy / 2.0, insertPnt.y + S / 2.0 - i * txtHt * 1.2)
                            Dim dimBlck As New sSimpleBlock("0")
                            Dim tmpSTR As String = String.Format("{0:0.00} " & parentDS.thisSection.ProjectInfo.UnitD, mySet.C)
                            dimBlck = renderArrowsOutsideHorizontal(newDimPnt, dy, txtHt, tmpSTR, layerName, False, True)
                            prj.entities.addSimpleBlock(dimBlck)
                        Next
                    Case MOD_Walls.wallType.stIntrigue

                        Dim oX As Double = 0.0

                        Dim sapOffY As Double = parentDS.convDXtoBig(thisWall.Sheet.b)
                        Dim cPnt1 As sVertexType
                        Dim cPnt2 As sVertexType
                        Dim cPnt3 As sVertexType

                        ' Class indices 28 and 46 start the designation leader from the pile axis
                        ' and move its label an extra half width left. Other indices start from
                        ' the left face. All start 80 percent of a sheet width above the mid-bay
                        ' point.
                        Select Case thisWall.WallTypeClassIndex
                            Case 28
                                cPnt1 = New sVertexType(insertPnt.x, insertPnt.y - S / 2 + sapOffY * 0.8)
                                cPnt2 = New sVertexType(cPnt1.x - W / 2.0 - textSpace * 2.0, cPnt1.y - textSpace * 0.5)
                                cPnt3 = New sVertexType(cPnt1.x - W / 2.0 - textSpace * 2.0, cPnt1.y - textSpace * 1.5)
                            Case 46
                                cPnt1 = New sVertexType(insertPnt.x, insertPnt.y - S / 2 + sapOffY * 0.8)
                                cPnt2 = New sVertexType(cPnt1.x - W / 2.0 - textSpace * 2.0, cPnt1.y - textSpace * 0.5)
                                cPnt3 = New sVertexType(cPnt1.x - W / 2.0 - textSpace * 2.0, cPnt1.y - textSpace * 1.5)
                            Case Else
                                cPnt1 = New sVertexType(insertPnt.x - W / 2.0 + oX, insertPnt.y - S / 2 + sapOffY * 0.8)
                                cPnt2 = New sVertexType(cPnt1.x - textSpace * 2.0, cPnt1.y - textSpace * 0.5)
                                cPnt3 = New sVertexType(cPnt1.x - textSpace * 2.0, cPnt1.y - textSpace * 1.5)


                        End Select

                        Dim tmpDetail As sSimpleBlock = prj.entities.renderLeaderLine(cPnt3, cPnt1, cPnt2, txtHt, 0, layerName)
                        blck.addSimpleBlock(tmpDetail)
                        Dim tmpTxt As New sTextType(thisWall.Sheet.Designation, cPnt3.x, cPnt3.y - txtHt * 1.3, txtHt, 0.0, layerName) With {.alignment = 10}
                        prj.entities.addLabel(tmpTxt)

                End Select

                ' Beam-carrying walls get a designation leader at the left flange. Tangent walls
                ' in an alternate bay shift it by PileOffset to follow the offset pile.
                If usesBeam() Then
                    Dim beamD, beamTf, beamBF As Double
                    beamD = parentDS.convDXtoBig(thisWall.Beam.D)
                    beamTf = parentDS.convDXtoBig(thisWall.Beam.tf)
                    beamBF = parentDS.convDXtoBig(thisWall.Beam.bf)
                    Dim insOffset As Double = 0.0
                    If isAlternate And thisWall.WallType = MOD_Walls.wallType.TANGENTPILES Then
                        insOffset = thisWall.PileOffset
                    End If


                    Dim btmLp As New sVertexType(insertPnt.x - beamD / 2.0 + insOffset, insertPnt.y)
                    Dim btmLp2 As New sVertexType(btmLp.x - textSpace * 1.5, btmLp.y + textSpace)
                    Dim btmLp3 As New sVertexType(btmLp.x - textSpace * 1.5, btmLp.y + textSpace * 3.0)
                    Dim tmpDetail As sSimpleBlock = prj.entities.renderLeaderLine(btmLp3, btmLp, btmLp2, txtHt, 0, layerName)
                    blck.addSimpleBlock(tmpDetail)
                    Dim tmpTxt As New sTextType(thisWall.Beam.DES, btmLp3.x, btmLp3.y + txtHt * 0.3, txtHt, 0.0, layerName) With {.alignment = 10}
                    prj.entities.addLabel(tmpTxt)


                    If thisWall.UseDoubleChannel Then

                        ' Double-channel class indices dimension the gap between the channels on
                        ' the right face. The label is converted back with convDXtoSmall so that
                        ' it shows section units; the 4, 12, 17 branch and the 43 branch do the
                        ' same thing.
                        Select Case (thisWall.WallTypeClassIndex)
                            Case 4, 12, 17
                                Dim tmpCosproj As Double = parentDS.convDXtoBig(thisWall.ChannelOffset)
                                topRightP = New sVertexType(insertPnt.x + W / 2.0, insertPnt.y + tmpCosproj / 2.0)
                                botRightP = New sVertexType(insertPnt.x + W / 2.0, insertPnt.y - tmpCosproj / 2.0)
                                Dim tmpSTR As String = String.Format("{0:0.00} " & parentDS.thisSection.ProjectInfo.UnitD, parentDS.convDXtoSmall(tmpCosproj))
                                prj.entities.addLinearDimension(New sLinearDimension(topRightP, botRightP, 1, textSpace, txtHt, layerName)).textOverride = tmpSTR
                            Case 43
                                Dim tmpCosproj As Double = parentDS.convDXtoBig(thisWall.ChannelOffset)
                                topRightP = New sVertexType(insertPnt.x + W / 2.0, insertPnt.y + tmpCosproj / 2.0)
                                botRightP = New sVertexType(insertPnt.x + W / 2.0, insertPnt.y - tmpCosproj / 2.0)
                                Dim tmpSTR As String = String.Format("{0:0.00} " & parentDS.thisSection.ProjectInfo.UnitD, parentDS.convDXtoSmall(tmpCosproj))
                                prj.entities.addLinearDimension(New sLinearDimension(topRightP, botRightP, 1, textSpace, txtHt, layerName)).textOverride = tmpSTR
                        End Select

                    End If
                End If


                ' Class indices 0, 8 and 14 label the pile cage: the longitudinal bar name, one
                ' cover dimension per layer, and a stirrup leader.
                Select Case thisWall.WallTypeClassIndex
                    Case 0, 8, 14
                        Dim myLagging = thisWall.Diaphragm(0)
                        Dim myH As Double = parentDS.convDXtoBig(myLagging.H)
                        Dim myTf As Double = parentDS.convDXtoBig(myLagging.Tf)
                        Dim myTw As Double = parentDS.convDXtoBig(myLagging.Tw)
                        Dim mytopSet As MOD_ConcreteSections.ReinforcementSet = myLagging.RStop(0).clone
                        Dim mybotSet As MOD_ConcreteSections.ReinforcementSet = myLagging.RSbot(0).clone
                        Dim myCover As MOD_Concrete.Rebar = myLagging.Rv


                        Dim botLeftP As New sVertexType(insertPnt.x - W / 2.0, insertPnt.y + S)
                        Dim botRightP2 As New sVertexType(insertPnt.x + W / 2.0, insertPnt.y + S)
                        Dim myDxTop As Double = parentDS.convDXtoBig(mytopSet.C)
                        Dim newTextP2 As New sVertexType(insertPnt.x + W / 2.0 - myDxTop, insertPnt.y)
                        Dim newTextP21 As New sVertexType(newTextP2.x + textSpace * 0.5, newTextP2.y + textSpace)
                        Dim newTextP22 As New sVertexType(newTextP2.x + textSpace, newTextP2.y + textSpace)
                        Dim tmpDetail As sSimpleBlock = prj.entities.renderLeaderLine(newTextP22, newTextP2, newTextP21, txtHt, 0, layerName)
                        blck.addSimpleBlock(tmpDetail)
                        Dim tmpTxt As New sTextType(mytopSet.R.Name, newTextP22.x + txtHt * 0.5, newTextP22.y - txtHt * 0.5, txtHt, 0.0, layerName)
                        prj.entities.addLabel(tmpTxt)

                        For i As Integer = 0 To myLagging.RStop.Length - 1
                            Dim mySet As MOD_ConcreteSections.ReinforcementSet = myLagging.RStop(i).clone
                            Dim nBars As Integer = mySet.N
                            Dim newBotP As New sVertexType(insertPnt.x - myH / 2.0, insertPnt.y)
                            Dim dy As Double = parentDS.convDXtoBig(mySet.C)
                            Dim newDimPnt As New sVertexType(insertPnt.x - W / 2.0 + dy / 2.0, insertPnt.y - i * txtHt * 1.2)
                            Dim dimBlck As New sSimpleBlock("0")
                            Dim tmpSTR As String = String.Format("{0:0.00} " & parentDS.thisSection.ProjectInfo.UnitD, mySet.C)
                            dimBlck = renderArrowsOutsideHorizontal(newDimPnt, dy, txtHt, tmpSTR, layerName, True, True)
                            prj.entities.addSimpleBlock(dimBlck)
                        Next

                        Dim myDyAweb As Double = parentDS.convDXtoBig(mytopSet.R.D) / 2.0
                        Dim myDyC As Double = parentDS.convDXtoBig(myCover.D)
                        ' Distance from the face to the stirrup centreline: cover minus bar radius
                        ' minus half the stirrup diameter. Example: C 0.075, bar diameter 0.025
                        ' and stirrup diameter 0.012 give 0.075 - 0.0125 - 0.006 = 0.0565.
                        Dim myDyRs As Double = parentDS.convDXtoBig(mytopSet.C) - myDyAweb - myDyC / 2.0

                        Dim newTextP2b As New sVertexType(insertPnt.x + W / 2.0 - myDyRs, insertPnt.y)
                        Dim newTextP21b As New sVertexType(newTextP2b.x + textSpace * 0.5, newTextP2.y - textSpace)
                        Dim newTextP22b As New sVertexType(newTextP2b.x + textSpace, newTextP2.y - textSpace)
                        Dim tmpDetailb As sSimpleBlock = prj.entities.renderLeaderLine(newTextP22b, newTextP2b, newTextP21b, txtHt, 0, layerName)
                        blck.addSimpleBlock(tmpDetailb)
                        ' The stirrup label is the stirrup name followed by its spacing Sv with
                        ' one decimal.
                        Dim tmpTxtb As New sTextType(String.Format(myCover.Name & "/{0:0.0}", myLagging.Sv), newTextP22b.x + txtHt * 0.5, newTextP22b.y - txtHt * 0.5, txtHt, 0.0, layerName)
                        prj.entities.addLabel(tmpTxtb)


                End Select

            End If

            Return blck
        End Function

        ''' <summary>
        ''' Renders the top rebars for a wall section within the specified graphic objects collection
        ''' </summary>
        ''' <param name="blck">The graphic objects collection where the rebars will be rendered.</param>
        ''' <param name="parentDS">The parent design section object containing the project info and dimensioning settings</param>
        ''' <param name="rebars">The rebar set to be rendered</param>
        ''' <param name="clearSmall">The clearance distance for the rebars</param>
        ''' <param name="startPnt">The starting point for rendering the rebars</param>
        ''' <param name="numBars">The number of rebars to render</param>
        ''' <param name="S">The spacing between rebars</param>
        ''' <param name="isTop">Indicates whether the rebars are on the top side of the wall.</param>
        ''' <param name="layername">The name of the layer where rebars will be rendered.</param>
        ''' <param name="horizontal">Indicates whether the rebars are horizontal.</param>
        ''' <param name="noHorOffset">Optional parameter to indicate no horizontal offset.</param>
        Friend Sub renderRebarsTop(blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, rebars As MOD_ConcreteSections.ReinforcementSet, clearSmall As Double,
                                   ByRef startPnt As sVertexType, numBars As Integer, S As Double, isTop As Boolean,
                                   layername As String, Optional ByVal horizontal As Boolean = False, Optional noHorOffset As Boolean = False)

            ' Draws bars as filled circles in plan. Pitch = (S - 2 × clearance) / max(numBars - 1,
            ' 1). Example: S 1.0, clearance 0.05 and 5 bars give 0.225, so bars sit at 0.05,
            ' 0.275, …, 0.95 from the start. Zero bars draws nothing.
            Dim myR As Double = parentDS.convDXtoBig(rebars.R.D) / 2.0
            Dim myC As Double = parentDS.convDXtoBig(rebars.C)
            Dim mySmallC As Double = parentDS.convDXtoBig(clearSmall)
            Dim newS As Double = (S - 2.0 * mySmallC) / Math.Max(numBars - 1, 1)
            ' A single vertical bar is centred: the pitch and the clearance both become S/2.
            If (numBars = 1) And Not horizontal Then
                newS = S / 2.0
                mySmallC = newS
            End If
            Dim newStartPnt As sVertexType
            If noHorOffset Then
                'renderRebars without horizontal offset (avoid going back to the bars on the other side)
                newStartPnt = New sVertexType(startPnt.x, startPnt.y + mySmallC)
            Else
                ' Bars move cover C inward from the face: to the right for top-side sets and to
                ' the left for bottom-side sets. noHorOffset keeps the given x for callers that
                ' already applied the cover.
                If isTop Then
                    newStartPnt = New sVertexType(startPnt.x + myC, startPnt.y + mySmallC)
                Else
                    newStartPnt = New sVertexType(startPnt.x - myC, startPnt.y + mySmallC)
                End If
            End If
            For i As Integer = 0 To numBars - 1
                ' Horizontal rows run along x from the offset start at the original y, since the
                ' clearance added at 1302 is subtracted again. Vertical rows run along y.
                If horizontal Then
                    Dim tmpNewCirc As New sCircleType(New sVertexType(newStartPnt.x + newS * i, newStartPnt.y - mySmallC), myR) With {.layer = layername, .isFilled = True}
                    blck.addCircle(tmpNewCirc)

                Else
                    Dim tmpNewCirc As New sCircleType(New sVertexType(newStartPnt.x, newStartPnt.y + newS * i), myR) With {.layer = layername, .isFilled = True}
                    blck.addCircle(tmpNewCirc)

                End If
            Next
        End Sub

        ''' <summary>
        ''' Renders the side rebars for a diaphragm wall within the specified graphic objects collection
        ''' </summary>
        ''' <param name="parentDS">The parent design section object containing the project info and dimensioning settings</param>
        ''' <param name="rebars">The rebar set to be rendered</param>
        ''' <param name="clearSmall">The clearance distance for the rebars</param>
        ''' <param name="startPnt">The starting point for rendering the rebars</param>
        ''' <param name="numBars">The number of rebars to render</param>
        ''' <param name="ht">The height of the rebars</param>
        ''' <param name="S">The spacing between rebars</param>
        ''' <param name="layername">The name of the layer where rebars will be rendered</param>
        ''' <param name="horizontal">Indicates whether the rebars are horizontal</param>
        ''' <param name="noHorOffset">Optional parameter to indicate no horizontal offset</param>
        ''' <param name="blck">The graphic objects collection where the rebars will be rendered</param>
        Friend Sub renderRebarsSide(blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, rebars As MOD_ConcreteSections.ReinforcementSet, clearSmall As Double,
                                   ByRef startPnt As sVertexType, numBars As Integer, ht As Double, S As Double, layername As String, horizontal As Boolean, Optional noHorOffset As Boolean = False)

            ' Draws bars in elevation as hatched strips, one bar diameter wide, running ht from
            ' the start. Callers pass a negative ht so the strips go downward.
            Dim myR As Double = parentDS.convDXtoBig(rebars.R.D) / 2.0
            Dim myC As Double = parentDS.convDXtoBig(rebars.C)
            Dim mySmallC As Double = parentDS.convDXtoBig(clearSmall)
            Dim newS As Double = (S - 2.0 * mySmallC) / Math.Max(numBars - 1, 1)
            Dim newStartPnt As sVertexType
            If noHorOffset Then
                'renderRebars without horizontal offset (avoids going back to the bars on the other side)
                newStartPnt = New sVertexType(startPnt.x, startPnt.y)
            Else
                newStartPnt = New sVertexType(startPnt.x + myC, startPnt.y)
            End If
            Dim numIter As Integer
            ' Vertical mode draws one strip, whatever numBars is. Horizontal mode draws numBars
            ' strips spaced by the pitch from 1340.
            If horizontal Then
                numIter = numBars - 1
            Else
                numIter = 0
            End If
            For i As Integer = 0 To numIter
                Dim tmpLine As New slineType(newStartPnt.x + newS * i, newStartPnt.y, newStartPnt.x + newS * i, newStartPnt.y + ht, layername)
                Dim tmpPline As sPolylineType = tmpLine.extrude(-myR * 2.0, True, False)
                blck.addPolyline(tmpPline)
                blck.addHatch(New sHatchType(tmpPline))
            Next
        End Sub


        ''' <summary>
        ''' Elevation of a circular reinforced pile. Only class indices 0, 8 and 14 draw anything:
        ''' the longitudinal bars visible on the front half and the stirrups or spiral down the
        ''' length.
        ''' </summary>
        Friend Sub renderMainPileSide(blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, rWall As MOD_Walls.Wall, ByRef insertPnt As sVertexType, isAlternate As Boolean)
            Dim encapBeam As New encapSteelBeam(thisWall.Beam)

            Dim beamOffset As Double = 0.0

            ' An alternate bay of a tangent wall with pile offset shifts the cage by PileOffset.
            If thisWall.UsePileOffset And (thisWall.WallType = MOD_Walls.wallType.TANGENTPILES) Then
                If isAlternate Then
                    beamOffset = thisWall.PileOffset
                End If
            End If

            Dim myScale As Double
            Dim beamDiam As Double = rWall.W


            Select Case rWall.WallTypeClassIndex
                Case 0, 8, 14
                    Dim myLagging = rWall.Diaphragm(0)
                    Dim myCover As MOD_Concrete.Rebar = myLagging.Rv
                    Dim myDiameter As Double = parentDS.convDXtoBig(myCover.D)
                    Dim myL As Double = If(isElement, thisElement.L, thisWallInstance.L)
                    Dim newP As New sVertexType(insertPnt.x + beamOffset, insertPnt.y)

                    Dim mytopSet As MOD_ConcreteSections.ReinforcementSet = myLagging.RStop(0).clone

                    Dim nBars As Integer = mytopSet.N
                    ' Bars lie on a circle of radius W/2 - C. Angles from 0 to 180 in steps of
                    ' 360/N cover the front half; each bar's x is taken from the point at angle i
                    ' - 90 on that circle. Example: N 8 gives steps of 45 and five bars at 0, 45,
                    ' 90, 135 and 180.
                    Dim Rmedio As Double = beamDiam / 2.0 - parentDS.convDXtoBig(mytopSet.C)
                    Dim angStep As Double = 360.0 / nBars
                    Dim myRr0 As Double = parentDS.convDXtoBig(mytopSet.R.D)

                    For i As Double = 0.0 To 180 Step angStep
                        Dim tmpX As Double = newP.themA_deg(i - 90.0, Rmedio).x
                        Dim tmpLine As New slineType(tmpX, newP.y, tmpX, newP.y - myL, layerName_Rebars)
                        Dim tmpPline As sPolylineType = tmpLine.extrude(myRr0, True, False)
                        blck.addPolyline(tmpPline)
                        blck.addHatch(New sHatchType(tmpPline))
                    Next

                    Dim myStep As Double = parentDS.convDXtoBig(myLagging.Sv)
                    If (myStep > 0) Then
                        ' Assigning the quotient to an Integer rounds it. Half the leftover length
                        ' centres the stirrups; when that margin is under half a step, one stirrup
                        ' is dropped and the margin grows by half a step. Example: L 10 and step
                        ' 0.3 give 33 → 32 iterations with margin 0.2, so 33 stirrups run from 0.2
                        ' to 9.8.
                        Dim nIter As Integer = myL / myStep
                        Dim refShift As Double = (myL - nIter * myStep) / 2.0
                        If refShift < myStep / 2.0 Then
                            nIter -= 1
                            refShift += myStep / 2.0
                        End If
                        Dim ledge_S As Double = insertPnt.x - Rmedio - myRr0
                        Dim ledge_L As Double = (Rmedio + myRr0) * 2.0

                        For i As Integer = 0 To nIter

                            ' A spiral is shown as a solid front line falling half a step and a
                            ' dashed back line falling the other half. The back line is skipped on
                            ' the last turn so the spiral does not run past the final stirrup
                            ' level.
                            If myLagging.IsSpiral Then

                                Dim tmpLine As New slineType(ledge_S, newP.y - myStep * i - refShift, ledge_S + ledge_L, newP.y - myStep * i - myStep / 2.0 - refShift, layerName_Rebars)
                                Dim tmpPline As sPolylineType = tmpLine.extrude(myDiameter, True, True)
                                blck.addPolyline(tmpPline)
                                blck.addHatch(New sHatchType(tmpPline))

                                Dim tmpLineBis As New slineType(ledge_S, newP.y - myStep * i - myStep - refShift, ledge_S + ledge_L, newP.y - myStep * i - myStep / 2.0 - refShift, layerName_Rebars)
                                If i <> nIter Then
                                    Dim tmpPlineBis As sPolylineType = tmpLineBis.extrude(myDiameter, True, True)
                                    tmpPlineBis.lineType = "DASH"
                                    tmpPlineBis.lineTypeScale = 0.5
                                    blck.addPolyline(tmpPlineBis)
                                End If


                            Else
                                ' Plain stirrups are level hatched strips, one stirrup diameter
                                ' thick, spanning the bar circle plus one bar diameter on each
                                ' side.
                                Dim tmpLine As New slineType(ledge_S, newP.y - myStep * i - refShift, ledge_S + ledge_L, newP.y - myStep * i - refShift, layerName_Rebars)
                                Dim tmpPline As sPolylineType = tmpLine.extrude(myDiameter, True, True)

                                blck.addPolyline(tmpPline)
                                blck.addHatch(New sHatchType(tmpPline))
                            End If
                        Next

                    End If


            End Select
        End Sub

        ''' <summary>
        ''' Decides whether the section labels a beam. Class indices 5, 13 and 19 always do.
        ''' WallType 5 always does. WallType 0, 2, 3 and 8 do only with the four listed pile types.
        ''' Everything else returns False.
        ''' </summary>
        Friend Function usesBeam() As Boolean
            Select Case thisWall.WallTypeClassIndex
                Case 5, 13, 19
                    Return True
            End Select

            Select Case thisWall.WallType
                Case 0, 2, 3, 8
                    Select Case thisWall.PileType
                        Case MOD_Walls.pileType.PILE_DX, MOD_Walls.pileType.PILE_SX, MOD_Walls.pileType.TWIN_PILEDX, MOD_Walls.pileType.TWIN_PILESX
                            Return True
                        Case Else

                    End Select

                Case 5
                    Return True
                Case Else

            End Select
            Return False
        End Function

        ''' <summary>
        ''' Plan of one pile or beam: either a reinforced circular cage or one or two steel
        ''' sections, then the pile outline circle.
        ''' </summary>
        Friend Sub renderMainPile(blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, rWall As MOD_Walls.Wall, ByRef insertPnt As sVertexType, isAlternate As Boolean)
            Dim encapBeam As New encapSteelBeam(thisWall.Beam)
            Dim beamOffset As Double = 0.0

            If thisWall.UsePileOffset And (thisWall.WallType = MOD_Walls.wallType.TANGENTPILES) Then
                If isAlternate Then
                    beamOffset = thisWall.PileOffset
                End If
            End If

            Dim beamDiam As Double = rWall.W


            Select Case rWall.WallTypeClassIndex
                Case 0, 8, 14
                    Dim myLagging = rWall.Diaphragm(0)

                    ' For each top reinforcement layer, N filled bars at angles from 360/N to 360
                    ' on a circle of radius W/2 - C. Example: N 6 places bars at 60, 120, …, 360.
                    ' A circle at the bar outer edge and a filled ring one stirrup diameter thick
                    ' follow.
                    For ik As Integer = 0 To myLagging.RStop.Length - 1


                        Dim mySet As MOD_ConcreteSections.ReinforcementSet = myLagging.RStop(ik).clone
                        Dim myCover As MOD_Concrete.Rebar = myLagging.Rv
                        Dim nBars As Integer = mySet.N
                        Dim Rmedio As Double = beamDiam / 2.0 - parentDS.convDXtoBig(mySet.C)
                        Dim angStep As Double = 360.0 / nBars
                        Dim newP As New sVertexType(insertPnt.x + beamOffset, insertPnt.y)
                        Dim myR0 As Double
                        myR0 = parentDS.convDXtoBig(mySet.R.D) / 2.0
                        Dim myRc As Double = parentDS.convDXtoBig(myCover.D)
                        For i As Double = angStep To 360.0 Step angStep

                            Dim tmpA As New sCircleType(newP.themA_deg(i, Rmedio), myR0) With {.layer = layerName_Rebars, .isFilled = True}
                            blck.addCircle(tmpA)
                        Next
                        blck.addCircle(New sCircleType(newP, Rmedio + myR0)).layer = layerName_Rebars
                        blck.addCircle(New sCircleType(newP, Rmedio + myR0 + myRc) With {.layer = layerName_Rebars, .isFilled = True, .isFilledInsideRadius = Rmedio + myR0}).layer = layerName_Rebars

                    Next

                Case 4, 12, 17
                    ' Double channels sit at ± (ChannelOffset/2 + bf/2) from the axis, facing
                    ' opposite ways. Class index 43 uses the same offset but draws both at 90
                    ' degrees.
                    Dim myDelta As Double = parentDS.convDXtoBig(rWall.ChannelOffset / 2.0) + parentDS.convDXtoBig(encapBeam.thisBeam.bf) / 2
                    encapBeam.renderSection(blck, parentDS, insertPnt.x + beamOffset, insertPnt.y + myDelta, 90.0, layerName_Beams)
                    encapBeam.renderSection(blck, parentDS, insertPnt.x + beamOffset, insertPnt.y - myDelta, -90.0, layerName_Beams)

                Case 43
                    Dim myDelta As Double = parentDS.convDXtoBig(rWall.ChannelOffset / 2.0) + parentDS.convDXtoBig(encapBeam.thisBeam.bf) / 2
                    encapBeam.renderSection(blck, parentDS, insertPnt.x + beamOffset, insertPnt.y + myDelta, 90.0, layerName_Beams)
                    encapBeam.renderSection(blck, parentDS, insertPnt.x + beamOffset, insertPnt.y - myDelta, 90.0, layerName_Beams)

                ' Class indices 5, 13 and 19 draw one section shifted by a quarter of the flange
                ' width. Class indices 6, 11 and 18 draw no steel section.
                Case 5, 13, 19
                    Dim myDelta As Double = parentDS.convDXtoBig(encapBeam.thisBeam.bf) / 4
                    encapBeam.renderSection(blck, parentDS, insertPnt.x + beamOffset, insertPnt.y + myDelta, 90.0, layerName_Beams)

                Case 1, 2, 3, 7, 9, 10, 15, 16

                    encapBeam.renderSection(blck, parentDS, insertPnt.x + beamOffset, insertPnt.y, 90.0, layerName_Beams)
                Case 6, 11, 18
                Case Else
                    encapBeam.renderSection(blck, parentDS, insertPnt.x + beamOffset, insertPnt.y, 90.0, layerName_Beams)

            End Select

            Dim beamD, beamTf As Double
            beamD = parentDS.convDXtoBig(encapBeam.thisBeam.D)
            beamTf = parentDS.convDXtoBig(encapBeam.thisBeam.tf)

            ' The pile circle of diameter W is skipped for the combined sheet type. It is drawn
            ' only when W exceeds the beam depth by more than 0.001 or the pile type is 0, 8 or
            ' 14. Example: W 0.6 and beamD 0.3 draw it; W equal to beamD does not.
            If (thisWall.WallType <> MOD_Walls.wallType.stIntrigue) Then
                Dim newCirc2 As New sCircleType(New sVertexType(insertPnt.x + beamOffset, insertPnt.y), beamDiam / 2.0)
                If (beamDiam - beamD > 0.001) Or thisWall.PileType = 0 Or thisWall.PileType = 8 Or thisWall.PileType = 14 Then
                    blck.addCircle(newCirc2).layer = layerName_Walls
                End If
            End If
        End Sub

        ''' <summary>
        ''' Draws the main pile, then, except on the last bay, the secondary piles up to the next
        ''' main pile, trimmed into arcs where neighbouring circles overlap.
        ''' </summary>
        Friend Sub renderSecantPile(blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, rWall As MOD_Walls.Wall, ByRef insertPnt As sVertexType, spacing As Double, isAlternate As Boolean, Optional ByVal isLast As Boolean = False)
            renderMainPile(blck, parentDS, thisWall, insertPnt, isAlternate)
            Dim beamDiam As Double = rWall.W

            If Not isLast Then

                ' Despite its name, realPileDiam holds a radius: half the secondary size, or half
                ' of W.
                Dim realPileDiam As Double
                If thisWall.Secant_EmptyPile_Different Then
                    realPileDiam = thisWall.Secant_EmptyPile_Size / 2.0
                Else
                    realPileDiam = beamDiam / 2.0
                End If

                Dim num As Integer = thisWall.Secant_NemptyPiles
                Dim StotBase As Double = spacing - beamDiam
                ' The total overlap is shared equally among the num + 1 joints. Example: spacing
                ' 1.2, W 0.8, radius 0.4 and one secondary give StotBase 0.4 and delta (0.8 -
                ' 0.4)/2 = 0.2, so the secondary centre lands at 0.4 + 0.4 - 0.2 = 0.6, mid-bay.
                Dim updatedIntersectionDelta As Double = (realPileDiam * 2.0 * num - StotBase) / (num + 1)

                Dim newP As New sVertexType(insertPnt.x, insertPnt.y + beamDiam / 2.0)
                Dim secCircs As New List(Of sCircleType)

                ' The circle list runs main pile, secondaries, next main pile at y + spacing. Each
                ' consecutive pair is intersected to find the cut points.
                secCircs.Add(New sCircleType(New sVertexType(insertPnt.x, insertPnt.y), beamDiam / 2.0))

                For i As Integer = 1 To num
                    Dim newCirc As New sCircleType(New sVertexType(newP.x, newP.y + realPileDiam - updatedIntersectionDelta + (i - 1) * (realPileDiam * 2.0 - updatedIntersectionDelta)), realPileDiam)
                    secCircs.Add(newCirc)

                Next


                secCircs.Add(New sCircleType(New sVertexType(insertPnt.x, insertPnt.y + spacing), beamDiam / 2.0))

                Dim secPts As New List(Of List(Of sVertexType))
                For i As Integer = 0 To secCircs.Count - 2
                    secPts.Add(secCircs(i).intersectWithCirce(secCircs(i + 1)))
                Next


                ' Each secondary circle is drawn as two arcs between its cut points with the
                ' previous and next circles, plus the arc of the following circle between its own
                ' cut points. Only loop positions 0, 1 and 2 are handled.
                For i As Integer = 0 To secPts.Count - 2
                    Dim CP1 As List(Of sVertexType) = secPts(i)
                    Dim CP2 As List(Of sVertexType) = secPts(i + 1)
                    Dim circ1 As sCircleType = secCircs(i + 1)
                    Dim circ2 As sCircleType = secCircs(i + 2)
                    Select Case i
                        Case 0, 2

                            ' When either intersection list is Nothing the circles do not cross,
                            ' so the full secondary circle is drawn. With two points or fewer in a
                            ' list, nothing is drawn for that position.
                            If (Not CP1 Is Nothing) And (Not CP2 Is Nothing) Then


                                If (CP1.Count > 1) And (CP2.Count > 1) Then
                                    blck.addArc(arcCenterAndPoints(circ1.center, circ1.radius, CP1(0), CP2(0), False)).layer = layerName_Walls
                                    blck.addArc(arcCenterAndPoints(circ1.center, circ1.radius, CP1(1), CP2(1), False)).layer = layerName_Walls
                                    blck.addArc(arcCenterAndPoints(circ2.center, circ2.radius, CP2(1), CP2(0), False)).layer = layerName_Walls
                                End If


                            Else ' cant trace secant lines
                                blck.addCircle(circ1).layer = layerName_Walls
                            End If

                        Case 1
                            ' Position 1 is trimmed only when there are two secondaries. With
                            ' three secondaries (five circles) the middle one is drawn as a full
                            ' circle.
                            If num = 2 Then

                                If (Not CP1 Is Nothing) And (Not CP2 Is Nothing) Then
                                    If (CP1.Count > 1) And (CP2.Count > 1) Then
                                        blck.addArc(arcCenterAndPoints(circ1.center, circ1.radius, CP1(0), CP2(0), False)).layer = layerName_Walls
                                        blck.addArc(arcCenterAndPoints(circ1.center, circ1.radius, CP1(1), CP2(1), False)).layer = layerName_Walls
                                        blck.addArc(arcCenterAndPoints(circ2.center, circ2.radius, CP2(1), CP2(0), False)).layer = layerName_Walls
                                    End If

                                Else  ' cant trace secant lines
                                    blck.addCircle(circ1).layer = layerName_Walls
                                End If

                            Else
                                If secCircs.Count = 5 Then
                                    blck.addCircle(secCircs(2)).layer = layerName_Walls
                                End If

                            End If
                    End Select
                Next

            End If

        End Sub

        ''' <summary>
        ''' Elevation of a concrete section from a top-left corner. customL of zero or more replaces
        ''' the element or instance length: render passes -1 for full walls and the lagging height
        ''' for slabs.
        ''' </summary>
        Friend Sub renderDiaphragmWallSide(blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, thisConcrete As MOD_ConcreteSections.ConcreteSection, ByRef startPnt As sVertexType, layerName As String, customL As Double)
            Dim diaphW As Double
            Dim diaphL As Double
            If isElement Then
                diaphW = thisWall.W
                diaphL = thisElement.L
            Else
                diaphW = thisWall.W
                diaphL = thisWallInstance.L
            End If
            If customL >= 0.0 Then diaphL = customL

            Dim diaphD As Double = parentDS.convDXtoBig(thisConcrete.H)
            Dim diaphTf As Double = parentDS.convDXtoBig(thisConcrete.Tf)
            Select Case thisConcrete.Type
                ' Type 0 is a rectangle H wide. Top bars are drawn one strip per layer at cover C
                ' from the left, and bottom bars at H - C from the left using noHorOffset, since
                ' the cover is already applied. Clearances come from the first set of each side.
                Case 0
                    Dim newHatch3 As sHatchType = blck.addFilledRectangle(startPnt.x, startPnt.y, diaphD, -diaphL, layerName)
                    newHatch3.drawBoundary = True
                    newHatch3.closed = True
                    newHatch3.fixedScale = True
                    newHatch3.fillColor = 254
                    newHatch3.textureScale = 0.7


                    Dim allstopsets As MOD_ConcreteSections.ReinforcementSet = thisConcrete.RStop(0).clone
                    Dim allStartsets As MOD_ConcreteSections.ReinforcementSet
                    For i As Integer = 0 To thisConcrete.RStop.Length - 1
                        Dim tmpSet As MOD_ConcreteSections.ReinforcementSet = thisConcrete.RStop(i).clone
                        Dim nBars As Integer = tmpSet.N
                        renderRebarsSide(blck, parentDS, tmpSet, allstopsets.C, startPnt, nBars, -diaphL, diaphW, layerName_Rebars, False, False)
                    Next
                    allStartsets = thisConcrete.RSbot(0).clone
                    For i As Integer = 0 To thisConcrete.RSbot.Length - 1
                        Dim tmpSet As MOD_ConcreteSections.ReinforcementSet = thisConcrete.RSbot(i).clone
                        Dim nBars As Integer = tmpSet.N
                        Dim tmpStart As New sVertexType(startPnt.x + diaphD - parentDS.convDXtoBig(tmpSet.C), startPnt.y)
                        renderRebarsSide(blck, parentDS, tmpSet, allStartsets.C, tmpStart, nBars, -diaphL, diaphW, layerName_Rebars, False, True)
                    Next
                    Dim myCover As MOD_Concrete.Rebar = thisConcrete.Rv
                    Dim myDyAweb As Double = parentDS.convDXtoBig(myCover.D)
                    Dim myStep As Double = parentDS.convDXtoBig(thisConcrete.Sv)
                    ' Stirrups use the same count and centring rule as renderMainPileSide. They
                    ' span between the outer bar edges (C - D/2 from each face), widened by one
                    ' stirrup diameter.
                    If (myStep > 0) Then
                        Dim nIter As Integer = diaphL / myStep
                        Dim refShift As Double = (diaphL - nIter * myStep) / 2.0
                        If refShift < myStep / 2.0 Then
                            nIter -= 1
                            refShift += myStep / 2.0
                        End If
                        Dim myDxstop As Double = parentDS.convDXtoBig(allstopsets.C) - parentDS.convDXtoBig(allstopsets.R.D) / 2.0
                        Dim myDxSbot As Double = parentDS.convDXtoBig(allStartsets.C) - parentDS.convDXtoBig(allStartsets.R.D) / 2.0
                        Dim tmpRW As Double = diaphW - myDxstop - myDxSbot + myDyAweb
                        Dim ledge_S As Double = startPnt.x + myDxstop - myDyAweb / 2.0

                        For i As Integer = 0 To nIter
                            Dim tmpLine As New slineType(ledge_S, startPnt.y - myStep * i - refShift, ledge_S + tmpRW, startPnt.y - myStep * i - refShift, layerName_Rebars)
                            Dim tmpPline As sPolylineType = tmpLine.extrude(myDyAweb, True, True)
                            blck.addPolyline(tmpPline)
                            blck.addHatch(New sHatchType(tmpPline))
                        Next
                    End If

                ' Type 1 splits the rectangle into a flange of width Tf at the left and the
                ' remaining web. Bars are placed as for type 0, using each set's own cover.
                Case 1

                    Dim newHatch3 As sHatchType = blck.addFilledRectangle(startPnt.x, startPnt.y, diaphTf, -diaphL, layerName)
                    newHatch3.drawBoundary = True
                    newHatch3.closed = True
                    newHatch3.fixedScale = True
                    newHatch3.fillColor = 254
                    newHatch3.textureScale = 0.7

                    Dim newHatch4 As sHatchType = blck.addFilledRectangle(startPnt.x + diaphTf, startPnt.y, diaphD - diaphTf, -diaphL, layerName)
                    newHatch4.drawBoundary = True
                    newHatch4.closed = True
                    newHatch4.fixedScale = True
                    newHatch4.fillColor = 254
                    newHatch4.textureScale = 0.7

                    For i As Integer = 0 To thisConcrete.RStop.Length - 1
                        Dim mySet As MOD_ConcreteSections.ReinforcementSet = thisConcrete.RStop(i).clone
                        Dim nBars As Integer = mySet.N

                        renderRebarsSide(blck, parentDS, mySet, mySet.C, startPnt, nBars, -diaphL, diaphW, layerName_Rebars, False, False)
                    Next

                    For i As Integer = 0 To thisConcrete.RSbot.Length - 1
                        Dim mySet As MOD_ConcreteSections.ReinforcementSet = thisConcrete.RSbot(i).clone
                        Dim nBars As Integer = mySet.N
                        Dim newStartPnt As New sVertexType(startPnt.x + diaphD - parentDS.convDXtoBig(mySet.C), startPnt.y)
                        renderRebarsSide(blck, parentDS, mySet, mySet.C, newStartPnt, nBars, -diaphL, diaphW, layerName_Rebars, False, True)
                    Next


                ' Type 2 mirrors type 1 with the flange on the right and draws no reinforcement.
                Case 2

                    Dim newHatch3 As sHatchType = blck.addFilledRectangle(startPnt.x + diaphD - diaphTf, startPnt.y, diaphTf, -diaphL, layerName)
                    newHatch3.drawBoundary = True
                    newHatch3.closed = True
                    newHatch3.fixedScale = True
                    newHatch3.fillColor = 254
                    newHatch3.textureScale = 0.7

                    Dim newHatch4 As sHatchType = blck.addFilledRectangle(startPnt.x, startPnt.y, diaphD - diaphTf, -diaphL, layerName)
                    newHatch4.drawBoundary = True
                    newHatch4.closed = True
                    newHatch4.fixedScale = True
                    newHatch4.fillColor = 254
                    newHatch4.textureScale = 0.7

            End Select

        End Sub

        ''' <summary>
        ''' Plan of a concrete panel centred on insertPnt.x and spanning S upward. Bars, stirrups
        ''' and the outline are drawn by section type: 0 rectangular, 1 T with the flange on the
        ''' left, 2 T with the flange on the right.
        ''' </summary>
        Friend Sub renderDiaphragmWallTop(blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, thisConcrete As MOD_ConcreteSections.ConcreteSection, ByRef insertPnt As sVertexType, S As Double)
            Dim diaphD As Double = parentDS.convDXtoBig(thisConcrete.H)
            Dim diaphTf As Double = parentDS.convDXtoBig(thisConcrete.Tf)
            Dim diaphTw As Double = parentDS.convDXtoBig(thisConcrete.Tw)
            Dim allstopsets As MOD_ConcreteSections.ReinforcementSet = thisConcrete.RStop(0).clone
            Dim allStartsets As MOD_ConcreteSections.ReinforcementSet = thisConcrete.RSbot(0).clone
            Dim myCover As MOD_Concrete.Rebar = thisConcrete.Rv
            Select Case thisConcrete.Type
                ' Top bars run along the left face and bottom bars along the right face, each over
                ' the full span S with the first set's clearance.
                Case 0
                    For i As Integer = 0 To thisConcrete.RStop.Length - 1
                        Dim tmpSet As MOD_ConcreteSections.ReinforcementSet = thisConcrete.RStop(i).clone
                        Dim nBars As Integer = tmpSet.N
                        Dim tmpStart As New sVertexType(insertPnt.x - diaphD / 2.0, insertPnt.y)
                        renderRebarsTop(blck, parentDS, tmpSet, allstopsets.C, tmpStart, nBars, S, True, layerName_Rebars, False, False)
                    Next


                    For i As Integer = 0 To thisConcrete.RSbot.Length - 1
                        Dim tmpSet As MOD_ConcreteSections.ReinforcementSet = thisConcrete.RSbot(i).clone
                        Dim nBars As Integer = tmpSet.N
                        Dim tmpStart As New sVertexType(insertPnt.x + diaphD / 2.0, insertPnt.y)
                        renderRebarsTop(blck, parentDS, tmpSet, allStartsets.C, tmpStart, nBars, S, False, layerName_Rebars, False, False)
                    Next

                    Dim newHatch3 As sHatchType = blck.addFilledRectangle(insertPnt.x - diaphD / 2.0, insertPnt.y, diaphD, S, layerName_Walls)
                    newHatch3.drawBoundary = True
                    newHatch3.closed = True
                    newHatch3.fixedScale = True
                    newHatch3.fillColor = 254
                    newHatch3.textureScale = 0.7

                Case 1
                    ' Type 1 top bars cover the whole flange length S, while bottom bars fill only
                    ' the web, Tw wide and centred at (S - Tw)/2.
                    For i As Integer = 0 To thisConcrete.RStop.Length - 1
                        Dim tmpSet As MOD_ConcreteSections.ReinforcementSet = thisConcrete.RStop(i).clone
                        Dim nBars As Integer = tmpSet.N
                        Dim tmpStart As New sVertexType(insertPnt.x - diaphD / 2.0, insertPnt.y)
                        renderRebarsTop(blck, parentDS, tmpSet, allstopsets.C, tmpStart, nBars, S, True, layerName_Rebars, False, False)
                    Next


                    For i As Integer = 0 To thisConcrete.RSbot.Length - 1
                        Dim tmpSet As MOD_ConcreteSections.ReinforcementSet = thisConcrete.RSbot(i).clone
                        Dim nBars As Integer = tmpSet.N
                        Dim tmpStart As New sVertexType(insertPnt.x + diaphD / 2.0, insertPnt.y + (S - diaphTw) / 2.0)
                        renderRebarsTop(blck, parentDS, tmpSet, allStartsets.C, tmpStart, nBars, diaphTw, False, layerName_Rebars, False, False)
                    Next

                    ' Inner flange bars are split between the two flange wings on either side of
                    ' the web, half of N each. The Double N/2 passed to an Integer is rounded: N 6
                    ' gives 3 per wing.
                    If thisConcrete.Tsection_HasInnerFlangeReinf Then

                        Dim tmpLayer = thisConcrete.Tsection_InnerFlange
                        Dim tmpReinfSet As New MOD_ConcreteSections.ReinforcementSet With {.R = tmpLayer.R, .C = allStartsets.C, .N = tmpLayer.nBars}
                        Dim radRebarsAreaStart As Double = (S - diaphTw) / 2.0
                        Dim tmpStart As New sVertexType(insertPnt.x - diaphD / 2.0 + diaphTf, insertPnt.y)
                        renderRebarsTop(blck, parentDS, tmpReinfSet, tmpReinfSet.C, tmpStart, tmpReinfSet.N / 2.0, radRebarsAreaStart, False, layerName_Rebars, False, False)
                        tmpStart.y = tmpStart.y + radRebarsAreaStart + diaphTw
                        renderRebarsTop(blck, parentDS, tmpReinfSet, tmpReinfSet.C, tmpStart, tmpReinfSet.N / 2.0, radRebarsAreaStart, False, layerName_Rebars, False, False)
                    End If

                    Dim beamD As Double = parentDS.convDXtoBig(allStartsets.C)

                    Dim beamOffset As Double = 0.0

                    ' A second web layer is moved inward by half the main bar diameter, one
                    ' stirrup diameter and half its own bar diameter. That offset also narrows the
                    ' stirrup width below.
                    If thisConcrete.Tsection_UseWeb2ndLayer Then
                        Dim tmpLayer = thisConcrete.Tsection_Web2ndLayer
                        Dim tmpReinfSet As New MOD_ConcreteSections.ReinforcementSet With {.R = tmpLayer.R, .C = allStartsets.C, .N = tmpLayer.nBars}
                        Dim radRebarsAreaStart As Double = diaphTw
                        beamOffset = parentDS.convDXtoBig(allStartsets.R.D / 2.0 + myCover.D + tmpLayer.R.D / 2.0)
                        Dim tmpStart As New sVertexType(insertPnt.x + diaphD / 2.0 - beamD - beamOffset, insertPnt.y + (S - diaphTw) / 2.0)

                        renderRebarsTop(blck, parentDS, tmpReinfSet, tmpReinfSet.C, tmpStart, tmpReinfSet.N, radRebarsAreaStart, False, layerName_Rebars, False, True)

                    End If

                    Dim tmpStirrups = thisConcrete.Tsection_RBside
                    Dim stirSpacing As Double = parentDS.convDXtoBig(thisConcrete.Tsection_RBspace)
                    Dim stirSectionWidth As Double = diaphD - diaphTf - parentDS.convDXtoBig(allStartsets.C) - beamOffset
                    ' Stirrup count is truncated: (width - step/2) / step. stirExtraS splits the
                    ' width into count + 0.5 intervals and halves it. Example: width 1.0 and step
                    ' 0.2 give Fix(4.5) = 4 and stirExtraS ≈ 0.111; the stirrups fall at about
                    ' 0.111, 0.333, 0.556 and 0.778.
                    Dim stirNum As Integer = CInt(Fix((stirSectionWidth - stirSpacing / 2.0) / (stirSpacing)))
                    Dim stirExtraS As Double = stirSectionWidth / (stirNum + 0.5) / 2.0
                    ' The clearance is stored back in section units with convDXtoSmall, because
                    ' renderRebarsTop converts clearances to drawing units again.
                    Dim tmpReinfSet2 As New MOD_ConcreteSections.ReinforcementSet With {.R = tmpStirrups, .C = parentDS.convDXtoSmall(stirExtraS), .N = stirNum}

                    Dim relOffset As Double = (parentDS.convDXtoBig(allStartsets.R.D) - parentDS.convDXtoBig(tmpStirrups.D)) / 2.0
                    Dim tmpStart2 As New sVertexType(insertPnt.x - diaphD / 2.0 + diaphTf, insertPnt.y + (S - diaphTw) / 2.0 + parentDS.convDXtoBig(allStartsets.C) - relOffset)
                    renderRebarsTop(blck, parentDS, tmpReinfSet2, tmpReinfSet2.C, tmpStart2, stirNum, stirSectionWidth - stirExtraS, True, layerName_Rebars, True, False)

                    ' The second stirrup row moves to the opposite side of the web: Tw less twice
                    ' the cover, adjusted by the bar-to-stirrup diameter difference.
                    tmpStart2.y = tmpStart2.y + diaphTw - parentDS.convDXtoBig(allStartsets.C) * 2.0 + relOffset * 2.0
                    renderRebarsTop(blck, parentDS, tmpReinfSet2, tmpReinfSet2.C, tmpStart2, stirNum, stirSectionWidth - stirExtraS, True, layerName_Rebars, True, False)


                    Dim newPline As New sHatchType(layerName_Walls, "ByLayer")
                    Dim tmpVert As New List(Of sVertexType)
                    Dim bx As Double = insertPnt.x - diaphD / 2.0
                    Dim by As Double = insertPnt.y
                    ' The outline is a nine-vertex T: the flange strip along the left, the web
                    ' stub of width Tw reaching the right face at mid-span.
                    tmpVert.AddRange({New sVertexType(bx, by), New sVertexType(bx + diaphTf, by), New sVertexType(bx + diaphTf, by + diaphTf), New sVertexType(bx + diaphTf, by + (S - diaphTw) / 2.0),
                                                  New sVertexType(bx + diaphD, by + (S - diaphTw) / 2.0), New sVertexType(bx + diaphD, by + (S + diaphTw) / 2.0), New sVertexType(bx + diaphTf, by + (S + diaphTw) / 2.0),
                                                  New sVertexType(bx + diaphTf, by + S), New sVertexType(bx, by + S)})
                    newPline.addVertexArray(tmpVert)
                    newPline.drawBoundary = True
                    newPline.closed = True
                    newPline.fixedScale = True
                    newPline.fillColor = 254
                    newPline.textureScale = 0.7
                    blck.addHatch(newPline)


                ' Type 2 mirrors type 1: the top bars fill only the web and the bottom bars run
                ' the full span on the flange side.
                Case 2

                    For i As Integer = 0 To thisConcrete.RStop.Length - 1
                        Dim tmpSet As MOD_ConcreteSections.ReinforcementSet = thisConcrete.RStop(i).clone
                        Dim nBars As Integer = tmpSet.N
                        Dim tmpStart As New sVertexType(insertPnt.x - diaphD / 2.0, insertPnt.y + (S - diaphTw) / 2.0)
                        renderRebarsTop(blck, parentDS, tmpSet, allstopsets.C, tmpStart, nBars, diaphTw, True, layerName_Rebars, False, False)
                    Next

                    For i As Integer = 0 To thisConcrete.RSbot.Length - 1
                        Dim tmpSet As MOD_ConcreteSections.ReinforcementSet = thisConcrete.RSbot(i).clone
                        Dim nBars As Integer = tmpSet.N
                        Dim tmpStart As New sVertexType(insertPnt.x + diaphD / 2.0, insertPnt.y)
                        renderRebarsTop(blck, parentDS, tmpSet, allStartsets.C, tmpStart, nBars, S, False, layerName_Rebars, False, False)
                    Next

                    If thisConcrete.Tsection_HasInnerFlangeReinf Then

                        Dim tmpLayer = thisConcrete.Tsection_InnerFlange
                        Dim tmpReinfSet As New MOD_ConcreteSections.ReinforcementSet With {.R = tmpLayer.R, .C = allstopsets.C, .N = tmpLayer.nBars}
                        Dim radRebarsAreaStart As Double = (S - diaphTw) / 2.0
                        Dim tmpStart As New sVertexType(insertPnt.x + diaphD / 2.0 - diaphTf, insertPnt.y)
                        renderRebarsTop(blck, parentDS, tmpReinfSet, tmpReinfSet.C, tmpStart, tmpReinfSet.N / 2.0, radRebarsAreaStart, True, layerName_Rebars, False, False)
                        tmpStart.y = tmpStart.y + radRebarsAreaStart + diaphTw
                        renderRebarsTop(blck, parentDS, tmpReinfSet, tmpReinfSet.C, tmpStart, tmpReinfSet.N / 2.0, radRebarsAreaStart, True, layerName_Rebars, False, False)
                    End If

                    Dim beamD As Double = parentDS.convDXtoBig(allStartsets.C)

                    Dim beamOffset As Double = 0.0

                    If thisConcrete.Tsection_UseWeb2ndLayer Then
                        Dim tmpLayer = thisConcrete.Tsection_Web2ndLayer
                        Dim tmpReinfSet As New MOD_ConcreteSections.ReinforcementSet With {.R = tmpLayer.R, .C = allstopsets.C, .N = tmpLayer.nBars}
                        Dim radRebarsAreaStart As Double = diaphTw
                        beamOffset = parentDS.convDXtoBig(allstopsets.R.D / 2.0 + myCover.D + tmpLayer.R.D / 2.0)
                        Dim tmpStart As New sVertexType(insertPnt.x - diaphD / 2.0 + beamD + beamOffset, insertPnt.y + (S - diaphTw) / 2.0)

                        renderRebarsTop(blck, parentDS, tmpReinfSet, tmpReinfSet.C, tmpStart, tmpReinfSet.N, radRebarsAreaStart, False, layerName_Rebars, False, True)
                    End If

                    Dim tmpStirrups = thisConcrete.Tsection_RBside
                    Dim stirSpacing As Double = parentDS.convDXtoBig(thisConcrete.Tsection_RBspace)
                    Dim stirSectionWidth As Double = diaphD - diaphTf - parentDS.convDXtoBig(allstopsets.C) - beamOffset
                    Dim stirNum As Integer = CInt(Fix((stirSectionWidth - stirSpacing / 2.0) / (stirSpacing)))

                    Dim stirExtraS As Double = stirSectionWidth / (stirNum + 0.5) / 2.0
                    Dim tmpReinfSet2 As New MOD_ConcreteSections.ReinforcementSet With {.R = tmpStirrups, .C = parentDS.convDXtoSmall(stirExtraS), .N = stirNum}

                    Dim relOffset As Double = (parentDS.convDXtoBig(allstopsets.R.D) - parentDS.convDXtoBig(tmpStirrups.D)) / 2.0
                    ' The stirrups start past the top cover, any second web layer and one
                    ' stirExtraS interval, since the web lies on the left for this type.
                    Dim tmpStart2 As New sVertexType(insertPnt.x - diaphD / 2.0 + parentDS.convDXtoBig(allstopsets.C) + beamOffset + stirExtraS, insertPnt.y + (S - diaphTw) / 2.0 + parentDS.convDXtoBig(allstopsets.C) - relOffset)
                    renderRebarsTop(blck, parentDS, tmpReinfSet2, tmpReinfSet2.C, tmpStart2, stirNum, stirSectionWidth - stirExtraS, True, layerName_Rebars, True, False)

                    tmpStart2.y = tmpStart2.y + diaphTw - parentDS.convDXtoBig(allstopsets.C) * 2.0 + relOffset * 2.0
                    renderRebarsTop(blck, parentDS, tmpReinfSet2, tmpReinfSet2.C, tmpStart2, stirNum, stirSectionWidth - stirExtraS, True, layerName_Rebars, True, False)


                    Dim newPline As New sHatchType(layerName_Walls, "ByLayer")
                    Dim tmpVert As New List(Of sVertexType)
                    Dim bx As Double = insertPnt.x + diaphD / 2.0
                    Dim by As Double = insertPnt.y

                    ' Mirrored nine-vertex T with the flange on the right and the web reaching the
                    ' left face.
                    tmpVert.AddRange({New sVertexType(bx, by), New sVertexType(bx - diaphTf, by), New sVertexType(bx - diaphTf, by + diaphTf), New sVertexType(bx - diaphTf, by + (S - diaphTw) / 2.0),
                                                  New sVertexType(bx - diaphD, by + (S - diaphTw) / 2.0), New sVertexType(bx - diaphD, by + (S + diaphTw) / 2.0), New sVertexType(bx - diaphTf, by + (S + diaphTw) / 2.0),
                                                  New sVertexType(bx - diaphTf, by + S), New sVertexType(bx, by + S)})

                    newPline.addVertexArray(tmpVert)
                    newPline.drawBoundary = True
                    newPline.closed = True
                    newPline.fixedScale = True
                    newPline.fillColor = 254
                    newPline.textureScale = 0.7
                    blck.addHatch(newPline)

            End Select

        End Sub
        ''' <summary>
        ''' Plan of one sheet pile between insertPnt and insertPnt + b in y. Z profiles use a DXF
        ''' block when a matching file exists; otherwise Z and U outlines are built from offset
        ''' lines and renderLock interlocks. A shows a placeholder text.
        ''' </summary>
        Friend Sub renderSheetPile(blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, ByRef thisSheetPile As MOD_SheetPiles.SheetPile, ByRef insertPnt As sVertexType, isAlternate As Boolean)
            Dim h As Double = parentDS.convDXtoBig(thisSheetPile.h)
            Dim b As Double = parentDS.convDXtoBig(thisSheetPile.b)
            Dim alpha As Double = thisSheetPile.Alpha
            Dim tf As Double = parentDS.convDXtoBig(thisSheetPile.Tf)
            Dim tw As Double = parentDS.convDXtoBig(thisSheetPile.Tw)
            Dim realCenterPnt As sVertexType
            Dim realColumn As sVertexType
            Dim topRight, botLeft As sVertexType
            Dim column1, column2, column3 As slineType
            Dim ledge1, ledge2, ledge1b, ledge2b, ledge1c, ledge2c, ledge3, ledge4 As slineType
            Dim edge1, edge2, edge3, edge4, edge5, edge1a, edge2a, el1a, el2a As slineType

            Dim scaleF1 As Double
            Dim scaleF2 As Double

            Dim unitSys As Integer = parentDS.getUnitSystem
            ' Unit-dependent constants: scaleF1 is the gap of the Z ledge lines and scaleF2 the
            ' interlock and block scale, with one pair for unit system 1 and another for all
            ' others.
            Select Case unitSys
                Case 1
                    scaleF1 = 0.283

                    scaleF2 = 0.083333333333
                Case Else
                    scaleF1 = 0.0862584

                    scaleF2 = 0.0254
            End Select

            Select Case thisSheetPile.Shape
                Case "Z"

                    realCenterPnt = New sVertexType(insertPnt.x, insertPnt.y + b / 2.0)

                    Dim refScaleX As Double = 1.0
                    Dim DXFfound As Boolean = False
                    Dim PFstrNAME As String = thisSheetPile.Designation
                    ' The profile file is looked up by designation under TXTdata\SheetPileDXF in
                    ' the parent directory. When it exists, it is imported as a block into the
                    ' project on each call.
                    Dim TheFileName As String = parentDS.getParentDirectory() & "TXTdata\SheetPileDXF\" & PFstrNAME & ".dxf"
                    If IO.File.Exists(TheFileName) Then
                        Dim tmpDXF As New netDXF_IO
                        tmpDXF.importAsBlock(parentDS.arrayRefs.rDrState.getProject, TheFileName, PFstrNAME)
                        DXFfound = True
                    End If

                    ' The normal orientation puts the start corner at +h/2 and the end at -h/2.
                    ' The alternate one swaps the sides, negates alpha and sets refScaleX to -1 so
                    ' that blocks and interlocks are mirrored.
                    If Not isAlternate Then
                        topRight = New sVertexType(insertPnt.x + h / 2, insertPnt.y)
                        botLeft = New sVertexType(insertPnt.x - h / 2, insertPnt.y + b)

                        column3 = New slineType(topRight.x, topRight.y + b / 2, topRight.x, topRight.y, layerName_Walls)
                        column2 = New slineType(botLeft.x, botLeft.y - b / 2, botLeft.x, botLeft.y, layerName_Walls)


                        ledge2b = New slineType(topRight.x, topRight.y + scaleF1, botLeft.x, topRight.y + scaleF1, "0")
                        ledge1b = New slineType(topRight.x, botLeft.y - scaleF1, botLeft.x, botLeft.y - scaleF1, "0")

                        ' The web line passes through the sheet centre at angle -alpha, reaching h
                        ' on each side. Offsetting it by 0.5 and 1.5 web thicknesses gives the two
                        ' web faces.
                        Dim tmp111 As New slineType(realCenterPnt.themA_deg(-alpha, h), realCenterPnt.themA_deg(-180 - alpha, h), "0")
                        ledge1 = tmp111.calcOffset(-tw * 1.5)
                        ledge2 = tmp111.calcOffset(-tw * 0.5)
                    Else
                        topRight = New sVertexType(insertPnt.x - h / 2, insertPnt.y)
                        botLeft = New sVertexType(insertPnt.x + h / 2, insertPnt.y + b)
                        refScaleX = -1.0

                        alpha = -alpha
                        column2 = New slineType(topRight.x, topRight.y, topRight.x, topRight.y + b / 2, layerName_Walls)
                        column3 = New slineType(botLeft.x, botLeft.y, botLeft.x, botLeft.y - b / 2, layerName_Walls)

                        ledge1b = New slineType(topRight.x, topRight.y + scaleF1, botLeft.x, topRight.y + scaleF1, "0")
                        ledge2b = New slineType(topRight.x, botLeft.y - scaleF1, botLeft.x, botLeft.y - scaleF1, "0")

                        Dim tmp111 As New slineType(realCenterPnt.themA_deg(-alpha, h), realCenterPnt.themA_deg(-180 - alpha, h), "0")

                        ledge1 = tmp111.calcOffset(tw * 0.5)
                        ledge2 = tmp111.calcOffset(tw * 1.5)

                    End If

                    ' A found block is placed at the start corner, mirrored in x for alternates,
                    ' and added to the project entities rather than to blck.
                    If DXFfound Then
                        Dim newB As New sBlockReference
                        newB.blockName = PFstrNAME
                        newB.position = topRight
                        newB.scale = New sVertexType(scaleF2 * refScaleX, scaleF2)
                        newB.blockName = PFstrNAME
                        parentDS.arrayRefs.rDrState.getProject().entities.addBlockRef(newB)
                    Else

                        ' Flange faces are offset by Tf from the end columns. Each web face and
                        ' flange face is then extended to meet the ledge lines, giving the corner
                        ' points used by the interlocks.
                        edge1a = column2.calcOffset(tf)

                        edge2a = column3.calcOffset(tf)

                        ledge1c = column2.calcExtendtoMeetLines(ledge1b, ledge2)
                        ledge2c = column3.calcExtendtoMeetLines(ledge1, ledge2b)

                        el1a = edge1a.calcExtendtoMeetLines(ledge1b, ledge1)
                        el2a = edge2a.calcExtendtoMeetLines(ledge2b, ledge2)

                        Dim p1 As sVertexType
                        Dim box As sVertexType
                        Dim p2 As sVertexType
                        Dim bfx As sVertexType

                        If Not isAlternate Then
                            p2 = ledge1c.vertex(0)
                            bfx = el1a.vertex(0)
                            p1 = ledge2c.vertex(1)
                            box = el2a.vertex(0)

                        Else
                            p1 = ledge1c.vertex(0)
                            box = el1a.vertex(0)
                            p2 = ledge2c.vertex(1)
                            bfx = el2a.vertex(0)

                        End If

                        ' The two interlocks use opposite x scale signs so that they face each
                        ' other. Each ends on the corner points chosen above for this orientation.
                        Dim lock1 As sPolylineType = renderLock(thisSheetPile.Interlock & "_START", topRight, p1, box, scaleF2 * refScaleX * (-1.0), scaleF2)
                        Dim lock2 As sPolylineType = renderLock(thisSheetPile.Interlock & "_END", botLeft, p2, bfx, scaleF2 * refScaleX, scaleF2)

                        ' The outline runs along the start interlock, the first web face, the end
                        ' interlock and back along the second web face; the order of corners swaps
                        ' with the orientation so the polygon does not cross itself.
                        If Not isAlternate Then
                            lock1.addVertex(el2a.vertex(1))
                            lock1.addVertex(ledge1c.vertex(1))
                            lock1.addVertexArray(lock2.vertex)
                            lock1.addVertex(el1a.vertex(1))
                            lock1.addVertex(ledge2c.vertex(0))
                        Else

                            lock1.addVertex(el1a.vertex(1))
                            lock1.addVertex(ledge2c.vertex(0))
                            lock1.addVertexArray(lock2.vertex)
                            lock1.addVertex(el2a.vertex(1))
                            lock1.addVertex(ledge1c.vertex(1))

                        End If

                        lock1.closed = True
                        lock1.layer = layerName_Walls
                        blck.addPolyline(lock1)
                    End If


                ' The U profile is symmetric about insertPnt.x, with the outer column h/2 away and
                ' an inner reference column scaleF3 away, on the opposite side when alternate.
                Case "U"

                    Dim realPLC As sVertexType = New sVertexType(insertPnt.x, insertPnt.y)

                    Dim scaleF3 As Double
                    Dim PileWidth As Double
                    Select Case unitSys
                        Case 1
                            scaleF3 = 0.08
                            scaleF2 = 0.083333333333
                        Case Else
                            scaleF3 = 0.024384
                            scaleF2 = 0.0254
                    End Select

                    ' The interlock inset uses the web thickness, so the ledges start Tw inside
                    ' each sheet edge.
                    scaleF1 = tw
                    Dim refScaleX As Double = 1.0

                    If Not isAlternate Then
                        topRight = New sVertexType(insertPnt.x, insertPnt.y + scaleF1)
                        botLeft = New sVertexType(insertPnt.x, insertPnt.y + b - scaleF1)

                        column3 = New slineType(insertPnt.x, insertPnt.y, insertPnt.x, insertPnt.y + b, layerName_Walls)
                        column1 = New slineType(insertPnt.x - h / 2.0, insertPnt.y, insertPnt.x - h / 2.0, insertPnt.y + b, layerName_Walls)
                        column2 = New slineType(insertPnt.x - scaleF3, insertPnt.y, insertPnt.x - scaleF3, insertPnt.y + b, "0")

                    Else
                        topRight = New sVertexType(insertPnt.x, insertPnt.y + scaleF1)
                        botLeft = New sVertexType(insertPnt.x, insertPnt.y + b - scaleF1)
                        refScaleX = -1.0
                        alpha = -alpha
                        column3 = New slineType(insertPnt.x, insertPnt.y, insertPnt.x, insertPnt.y + b, layerName_Walls)
                        column1 = New slineType(insertPnt.x + h / 2.0, insertPnt.y + b, insertPnt.x + h / 2.0, insertPnt.y, layerName_Walls)
                        column2 = New slineType(insertPnt.x + scaleF3, insertPnt.y, insertPnt.x + scaleF3, insertPnt.y + b, layerName_Walls)

                    End If

                    ' Ledges leave the inset points at ± alpha for length h. Offsets by the flange
                    ' thickness (sign flipped when mirrored) give the inner faces, and all of them
                    ' are trimmed against the columns.
                    ledge1 = New slineType(topRight, topRight.themA_deg(-alpha, h), layerName_Walls)
                    ledge2 = New slineType(botLeft, botLeft.themA_deg(-180 + alpha, h), layerName_Walls)

                    edge1 = column1.calcOffset(tw)
                    ledge3 = ledge1.calcExtendtoMeetLines(column1, column2)
                    ledge4 = ledge2.calcExtendtoMeetLines(column1, column2)

                    edge2 = ledge1.calcOffset(tf * refScaleX)
                    edge5 = ledge2.calcOffset(-tf * refScaleX)

                    edge3 = column1.calcExtendtoMeetLines(ledge1, ledge2)
                    edge4 = edge1.calcExtendtoMeetLines(edge2, edge5)

                    ledge1b = edge2.calcExtendtoMeetLines(edge1, column2)
                    ledge2b = edge5.calcExtendtoMeetLines(edge1, column2)
                    Dim TL As sVertexType
                    Dim TL2 As sVertexType
                    Dim BL As sVertexType
                    Dim BL2 As sVertexType
                    TL2 = ledge4.vertex(1)
                    BL2 = ledge2b.vertex(1)
                    TL = ledge3.vertex(1)
                    BL = ledge1b.vertex(1)

                    ' The start interlock is reversed so that the outline runs start lock, outer
                    ' column, end lock, inner column, and closes without self-crossing.
                    Dim lock1 As sPolylineType = renderLock("DHU_START", realPLC, TL, BL, scaleF2 * refScaleX, scaleF2)
                    lock1.reverse()

                    Dim BL3 As New sVertexType(realPLC.x, realPLC.y + b)
                    Dim lock2 As sPolylineType = renderLock("DHU_END", BL3, TL2, BL2, -scaleF2 * refScaleX, scaleF2)
                    lock1.addVertex(edge3.vertex(0))
                    lock1.addVertex(edge3.vertex(1))
                    lock1.addVertexArray(lock2.vertex)
                    lock1.addVertex(edge4.vertex(1))
                    lock1.addVertex(edge4.vertex(0))
                    lock1.closed = True
                    lock1.layer = layerName_Walls
                    blck.addPolyline(lock1)

                Case "A"
                    ' Type A only draws a placeholder text of height 0.5 at insertPnt.
                    blck.addLabel(New sTextType("Type A n/a", insertPnt.x, insertPnt.y, 0.5, 0.0F))

            End Select

        End Sub

        ''' <summary>
        ''' Builds an interlock polyline. The table holds rows of four values: a row number, x, y
        ''' and the bulge of the segment leaving that vertex. x and y are scaled and offset by
        ''' insPnt, with firstPnt and lastPnt added at the two ends.
        ''' </summary>
        Friend Shared Function renderLock(type As String, insPnt As sVertexType, firstPnt As sVertexType, lastPnt As sVertexType, scaleX As Double, scaleY As Double) As sPolylineType
            Dim tmpAr() As Double

            ' vertOffset decides how many trailing rows are shifted at 2376: with 3, the last two
            ' rows; with 2, only the last.
            Dim vertOffset As Integer = 3

            Select Case type
                Case "TF_START"
                    tmpAr = {1.0, 0.0, 1.602, -0.193, 2.0, -0.221, 1.312, 0.0, 3.0, -0.471, 1.18, 0.0, 4.0, -0.869, 0.941,
                             0.132, 5.0, -1.153, 0.55, 0.288, 6.0, -0.965, -0.244, 0.0, 7.0, -0.679, -0.439, 0.841, 8.0,
                             -0.434, -0.217, 0.0, 9.0, -0.679, 0.0, -0.266, 10.0, -0.679, 0.31, -0.264, 11.0, -0.305,
                             0.525, 0.0, 12.0, 0.082, 0.524, -0.275, 13.0, 0.297, 0.331, 0.0, 14.0, 0.372, 0.015, -0.434,
                             15.0, 0.309, -0.068, 0.0, 16.0, 0.198, -0.084, 0.567, 17.0, 0.162, -0.315, 0.197, 18.0, 0.458,
                             -0.444, 0.0, 19.0, 0.851, -0.388, 0.839, 20.0, 0.87, 0.0, -0.298, 21.0, 0.695, 0.213, 0.0,
                             22.0, 0.605, 0.905, 0.196, 23.0, 0.534, 1.031, 0.0, 24.0, 0.443, 1.09, -0.274, 25.0, 0.374,
                             1.211, 0.0}
                    vertOffset = 2

                Case "TF_END"
                    tmpAr = {1.0, 0.0, -1.211, 0.274, 2.0, -0.069, -1.09, 0.0, 3.0, -0.16, -1.031, -0.196, 4.0, -0.231,
                             -0.905, 0.0, 5.0, -0.321, -0.213, 0.298, 6.0, -0.496, 0.0, -0.839, 7.0, -0.477, 0.388, 0.0,
                             8.0, -0.084, 0.444, -0.197, 9.0, 0.212, 0.315, -0.567, 10.0, 0.176, 0.084, 0.0, 11.0, 0.065,
                             0.068, 0.434, 12.0, 0.002, -0.015, 0.0, 13.0, 0.077, -0.331, 0.275, 14.0, 0.292, -0.524, 0.0,
                             15.0, 0.679, -0.525, 0.264, 16.0, 1.053, -0.31, 0.266, 17.0, 1.053, 0.0, 0.0, 18.0, 0.808,
                             0.217, -0.841, 19.0, 1.053, 0.439, 0.0, 20.0, 1.339, 0.244, -0.288, 21.0, 1.527, -0.55, -0.132,
                             22.0, 1.243, -0.941, 0.0, 23.0, 0.845, -1.18, 0.0, 24.0, 0.595, -1.312, 0.193, 25.0, 0.374,
                             -1.602, 0.0}
                    vertOffset = 2

                Case "PN_END"
                    tmpAr = {1.0, 0.0, -2.994, 0.0, 2.0, 0.0, -1.346, 0.0, 3.0, 0.0, -0.517, -0.318, 4.0, 0.119, -0.372,
                             0.0, 5.0, 0.954, -0.372, -0.493, 6.0, 1.015, -0.53, 0.0, 7.0, 0.585, -1.165, 0.139, 8.0, 0.518,
                             -1.359, 0.0, 9.0, 0.446, -2.994, 0.0}
                    vertOffset = 2

                Case "PN_START"
                    tmpAr = {1.0, 0.0, 2.994, 0.0, 2.0, 0.0, 1.346, 0.0, 3.0, 0.0, 0.517, 0.318, 4.0, 0.119, 0.372, 0.0,
                             5.0, 0.954, 0.372, 0.493, 6.0, 1.015, 0.53, 0.0, 7.0, 0.585, 1.165, -0.139, 8.0, 0.518, 1.359,
                             0.0, 9.0, 0.446, 2.994, 0.0}
                    vertOffset = 2

                Case "PN_MIDDLE"
                    tmpAr = {1.0, -0.617, -0.111, 0.0, 2.0, -0.505, -1.268, 0.314, 3.0, -0.478, -1.296, 0.0, 4.0, -0.128,
                             -1.296, 0.382, 5.0, -0.083, -1.237, 0.0, 6.0, -0.083, -0.355, -0.444, 7.0, 0.017, -0.259, 0.0,
                             8.0, 1.104, -0.259, -0.481, 9.0, 1.18, -0.457, 0.0, 10.0, 0.755, -1.064, 0.776, 11.0, 0.901,
                             -1.328, 0.0, 12.0, 1.334, -1.054, 0.16, 13.0, 1.86, -0.277, 0.109, 14.0, 1.86, 0.277, 0.16,
                             15.0, 1.334, 1.054, 0.0, 16.0, 0.901, 1.328, 0.776, 17.0, 0.755, 1.064, 0.0, 18.0, 1.18, 0.457,
                             -0.481, 19.0, 1.104, 0.259, 0.0, 20.0, 0.017, 0.259, -0.444, 21.0, -0.083, 0.355, 0.0, 22.0,
                             -0.083, 1.237, 0.382, 23.0, -0.128, 1.296, 0.0, 24.0, -0.478, 1.296, 0.314, 25.0, -0.505, 1.268,
                             0.0, 26.0, -0.617, 0.111, 0.0}

                Case "KL_END"
                    tmpAr = {1.0, 0.0, -1.236, 0.0, 2.0, 0.0, 0.0, -0.391, 3.0, 0.679, 0.626, -0.391, 4.0, 1.358, 0.0,
                             0.0, 5.0, 1.358, -0.61, 0.0, 6.0, 0.984, -0.61, 0.0, 7.0, 0.984, 0.0, 0.341, 8.0, 0.679, 0.236,
                             0.341, 9.0, 0.374, 0.0, 0.0, 101.0, 0.374, -1.0, 0.0, 10.0, 0.374, -1.5, 0.0}
                    vertOffset = 2

                Case "KL_START"
                    tmpAr = {1.0, 0.0, 1.45, 0.352, 2.0, 0.587, 0.83, 0.0, 3.0, 1.234, 0.698, -0.331, 4.0, 1.476, 0.372,
                             0.0, 5.0, 1.476, -0.675, -0.354, 6.0, 1.171, -0.91, -0.334, 7.0, 0.866, -0.675, 0.0, 8.0,
                             0.866, 0.0, 0.0, 9.0, 0.492, 0.0, 0.0, 10.0, 0.492, -0.61, 0.391, 11.0, 1.171, -1.236, 0.391,
                             12.0, 1.85, -0.61, 0.0, 13.0, 1.85, 0.372, 0.262, 14.0, 1.358, 1.006, 0.0, 15.0, 0.683, 1.159,
                             -0.22, 16.0, 0.374, 1.45, 0.0}

                Case "FS_END"
                    tmpAr = {1.0, 0.0, -2.109, -0.141, 2.0, 0.144, -1.702, 0.0, 3.0, 0.285, -1.502, 0.302, 4.0, 0.285,
                             -1.294, 0.0, 5.0, 0.146, -1.134, -0.196, 6.0, 0.0, -0.771, 0.0, 7.0, 0.0, 0.469, -0.137, 8.0,
                             0.192, 0.824, -0.345, 9.0, 0.475, 0.824, 0.0, 10.0, 0.93, 0.4, -0.22, 11.0, 0.949, 0.363, 0.0,
                             12.0, 0.949, 0.042, -0.437, 13.0, 0.926, 0.024, 0.0, 14.0, 0.453, 0.156, 0.49, 15.0, 0.332,
                             0.021, 0.0, 16.0, 0.529, -0.819, 0.481, 17.0, 0.587, -0.856, 0.0, 18.0, 1.115, -0.727, 0.17,
                             19.0, 1.195, -0.671, 0.0, 20.0, 1.497, -0.168, -0.355, 21.0, 1.562, -0.14, 0.0, 22.0, 1.696,
                             -0.2, -0.354, 23.0, 1.714, -0.255, 0.0, 24.0, 1.487, -0.93, -0.137, 25.0, 1.412, -1.052, 0.0,
                             26.0, 0.629, -1.828, 0.147, 27.0, 0.453, -2.109, 0.0}

                Case "FS_START"
                    tmpAr = {1.0, 0.0, 1.631, 0.16, 2.0, 0.125, 1.309, 0.0, 3.0, 1.004, 0.435, -0.226, 4.0, 1.028, 0.375,
                             0.0, 5.0, 1.028, -0.018, -0.505, 6.0, 0.971, -0.065, 0.0, 7.0, 0.592, 0.022, 0.551, 8.0, 0.487,
                             -0.098, 0.0, 9.0, 0.605, -0.611, 0.397, 10.0, 0.787, -0.721, 0.0, 11.0, 1.045, -0.664, 0.202,
                             12.0, 1.142, -0.595, 0.0, 13.0, 1.478, -0.048, 0.276, 14.0, 1.478, 0.606, 0.0, 15.0, 0.551,
                             1.554, -0.176, 16.0, 0.453, 1.807, 0.0}

                Case "DHL_START"
                    tmpAr = {1.0, 0.0, 2.265, 0.146, 2.0, 0.23, 1.696, -0.293, 3.0, 0.256, 1.368, 0.0, 4.0, 0.035, 1.131,
                             0.597, 5.0, 0.174, 0.841, 0.0, 6.0, 1.17, 0.841, -0.342, 7.0, 1.358, 0.699, 0.0, 8.0, 1.358,
                             -0.207, -0.663, 9.0, 1.088, -0.286, 0.0, 10.0, 0.708, 0.056, 0.687, 11.0, 0.562, 0.0, 0.0, 12.0,
                             0.562, -0.503, 0.343, 13.0, 0.75, -0.699, 0.0, 14.0, 1.26, -0.699, 0.414, 15.0, 1.732, -0.226,
                             0.0, 16.0, 1.732, 0.679, 0.16, 17.0, 1.523, 1.018, 0.0, 18.0, 0.775, 1.735, -0.193, 19.0,
                             0.374, 2.474, 0.0}

                Case "DHL_END"
                    tmpAr = {1.0, 0.0, -2.077, -0.162, 2.0, 0.331, -1.434, 0.387, 3.0, 0.322, -1.187, -0.196, 4.0, 0.0,
                             -0.699, 0.0, 5.0, 0.0, 0.349, -0.336, 6.0, 0.29, 0.699, 0.0, 7.0, 0.982, 0.699, -0.308, 8.0,
                             1.17, 0.503, 0.0, 9.0, 1.17, 0.0, -0.687, 10.0, 1.024, -0.056, 0.0, 11.0, 0.604, 0.315, 0.468,
                             12.0, 0.374, 0.207, 0.0, 13.0, 0.374, -0.699, 0.335, 14.0, 0.52, -0.841, 0.0, 15.0, 1.185,
                             -0.841, -0.537, 16.0, 1.297, -1.031, 0.0, 17.0, 0.5, -2.146, 0.113, 18.0, 0.374, -2.482, 0.0}

                Case "DH_START"
                    tmpAr = {1.0, 0.0, 1.189, 0.385, 2.0, 0.284, 0.876, 0.0, 3.0, 1.181, 0.786, -0.385, 4.0, 1.358, 0.59,
                             0.0, 5.0, 1.358, -0.207, -0.414, 6.0, 1.24, -0.325, 0.0, 7.0, 1.176, -0.325, -0.213, 8.0,
                             1.088, -0.286, 0.0, 9.0, 0.599, 0.258, 0.687, 10.0, 0.453, 0.202, 0.0, 11.0, 0.453, 0.0, 0.225,
                             12.0, 0.743, -0.61, 0.173, 13.0, 0.991, -0.699, 0.0, 14.0, 1.26, -0.699, 0.414, 15.0, 1.732, -0.226,
                             0.0, 16.0, 1.732, 0.679, 0.385, 17.0, 1.307, 1.149, 0.0, 18.0, 0.658, 1.214, 0.0, 19.0, 0.455,
                             1.316, 0.0}

                Case "DH_END"
                    tmpAr = {1.0, 0.0, 0.226, -0.414, 2.0, 0.472, 0.699, 0.0, 3.0, 0.741, 0.699, -0.173, 4.0, 0.99, 0.61,
                             -0.225, 5.0, 1.28, 0.0, 0.0, 6.0, 1.28, -0.202, -0.687, 7.0, 1.133, -0.258, 0.0, 8.0, 0.644,
                             0.286, 0.213, 9.0, 0.556, 0.325, 0.0, 10.0, 0.492, 0.325, 0.414, 11.0, 0.374, 0.207, 0.0, 12.0,
                             0.374, -0.596, 0.385, 13.0, 0.551, -0.792, 0.0, 14.0, 1.291, -0.866, -0.664, 15.0, 1.355,
                             -1.074, 0.0, 16.0, 0.655, -1.661, 0.0, 17.0, 0.448, -1.932, 0.0}

                Case "BS_START"
                    tmpAr = {1.0, 0.0, 2.203, 0.0, 2.0, 0.0, 1.088, 0.267, 3.0, 0.062, 0.98, 0.0, 4.0, 0.625, 0.653, -0.267,
                             5.0, 0.75, 0.437, 0.0, 6.0, 0.75, 0.352, -0.268, 7.0, 0.625, 0.135, 0.0, 8.0, 0.484, 0.054,
                             0.268, 9.0, 0.453, 0.0, 0.231, 10.0, 0.537, -0.173, 0.344, 11.0, 1.307, -0.173, 0.231, 12.0,
                             1.391, 0.0, 0.339, 13.0, 1.298, 0.121, 0.0, 14.0, 1.242, 0.136, -0.339, 15.0, 1.057, 0.377, 0.0,
                             16.0, 1.057, 0.817, 0.233, 17.0, 0.862, 1.213, -0.233, 18.0, 0.375, 2.203, 0.0}

                Case "BS_END"
                    tmpAr = {1.0, 0.0, -1.962, 0.0, 2.0, 0.0, -1.671, 0.0, 3.0, 0.0, -1.671, -0.1, 4.0, 0.039, -1.477, 0.202,
                             5.0, 0.039, -0.429, -0.1, 6.0, 0.0, -0.235, 0.0, 7.0, 0.0, 0.172, -0.414, 8.0, 0.375, 0.547,
                             0.0, 9.0, 0.485, 0.547, -0.767, 10.0, 0.555, 0.286, 0.0, 11.0, 0.437, 0.218, 0.268, 12.0, 0.343,
                             0.055, 0.0, 13.0, 0.343, -0.016, 0.201, 14.0, 0.501, -0.394, 0.201, 15.0, 0.882, -0.547, 0.032,
                             16.0, 1.187, -0.523, 0.32, 17.0, 1.554, -0.172, 0.32, 18.0, 1.343, 0.29, 0.0, 19.0, 1.254, 0.341,
                             -0.785, 20.0, 1.328, 0.593, -0.408, 21.0, 2.045, -0.174, -0.309, 22.0, 1.408, -1.061, 0.0, 23.0,
                             0.868, -1.257, 0.315, 24.0, 0.375, -1.962, 0.0}

                Case "TFX_START"
                    tmpAr = {1.0, 0.0, 1.069, -0.246, 2.0, -0.117, 0.896, 0.0, 3.0, -0.461, 0.688, 0.435, 4.0, -0.445, 0.483,
                             0.284, 5.0, -0.262, 0.489, 0.0, 6.0, -0.02, 0.71, -0.342, 7.0, 0.361, 0.616, 0.0, 8.0, 0.593,
                             0.273, -0.222, 9.0, 0.588, 0.058, -0.252, 10.0, 0.466, -0.031, 0.0, 11.0, 0.306, -0.003, 0.586,
                             12.0, 0.201, -0.141, 0.0, 13.0, 0.637, -0.628, 0.403, 14.0, 0.841, -0.539, 0.0, 15.0, 0.847,
                             -0.429, -0.498, 16.0, 0.908, -0.379, 0.0, 17.0, 1.053, -0.406, 0.246, 18.0, 1.172, -0.365, 0.0,
                             19.0, 1.349, -0.208, 0.217, 20.0, 1.36, 0.201, 0.0, 21.0, 1.046, 0.549, 0.0, 22.0, 0.637, 0.826,
                             0.0, 23.0, 0.374, 1.108, 0.0}
                    vertOffset = 2

                Case "TFX_END"
                    tmpAr = {1.0, 0.0, -0.913, 0.0, 2.0, -0.359, -0.575, 0.0, 3.0, -0.608, -0.328, -0.345, 4.0, -0.561,
                             0.216, 0.0, 5.0, -0.138, 0.369, 0.0, 6.0, -0.026, 0.482, -0.579, 7.0, 0.237, 0.551, 0.0, 8.0,
                             0.523, 0.188, -0.586, 9.0, 0.418, 0.05, 0.0, 10.0, 0.258, 0.077, 0.297, 11.0, 0.111, 0.01, 0.298,
                             12.0, 0.107, -0.259, 0.0, 13.0, 0.472, -0.687, 0.319, 14.0, 0.737, -0.715, 0.0, 15.0, 0.891,
                             -0.615, -0.492, 16.0, 1.096, -0.611, -0.459, 17.0, 0.974, -0.882, 0.0, 18.0, 0.739, -1.011, 0.0,
                             19.0, 0.374, -1.152, 0.0}
                    vertOffset = 2

                Case "HG_START"
                    tmpAr = {1.0, 0.0, -0.174, 0.391, 2.0, 0.679, -0.8, 0.0, 3.0, 1.077, -0.746, 0.391, 4.0, 1.647, -0.019,
                             0.0, 5.0, 1.57, 0.45, 0.0, 6.0, 1.201, 0.39, 0.0, 7.0, 1.278, -0.079, -0.341, 8.0, 1.014,
                             -0.361, 0.0, 9.0, 0.766, -0.397, -0.426, 10.0, 0.374, 0.0, 0.0, 11.0, 0.374, 1.045, 0.0}
                    vertOffset = 2

                Case "HG_END"
                    tmpAr = {1.0, 0.0, -1.619, -0.287, 2.0, 0.509, -0.987, 0.0, 3.0, 1.457, -0.725, 0.293, 4.0, 1.815, -0.165,
                             0.097, 5.0, 1.686, 0.48, 0.366, 6.0, 1.334, 0.649, 0.358, 7.0, 1.094, 0.365, 0.0, 8.0, 1.174,
                             -0.149, 0.0, 9.0, 0.805, -0.209, 0.0, 10.0, 0.729, 0.255, -0.391, 11.0, 1.299, 0.982, -0.263,
                             12.0, 2.07, 0.624, -0.144, 13.0, 2.264, -0.115, 0.0, 14.0, 2.229, -0.373, -0.252, 15.0, 1.746,
                             -0.98, 0.0, 16.0, 0.683, -1.328, 0.22, 17.0, 0.374, -1.619, 0.0}

                Case "SJ_END"
                    tmpAr = {1.0, 0.0, -0.927, 0.0, 2.0, 0.0, 0.539, -0.391, 3.0, 0.192, 0.759, -0.177, 4.0, 0.523, 0.688,
                             0.0, 5.0, 1.015, 0.349, -0.634, 6.0, 0.985, 0.096, 0.0, 7.0, 0.425, 0.096, 0.384, 8.0, 0.328,
                             0.022, 0.0, 9.0, 0.328, -0.773, 0.423, 10.0, 0.513, -0.963, 0.0, 11.0, 1.152, -0.939, 0.187,
                             12.0, 1.321, -0.863, 0.0, 13.0, 1.843, -0.35, -0.295, 14.0, 1.973, -0.33, 0.0, 15.0, 2.232,
                             -0.479, -0.361, 16.0, 2.245, -0.585, 0.0, 17.0, 1.856, -1.035, 0.0, 18.0, 1.642, -1.234, 0.0,
                             19.0, 0.629, -1.984, 0.147, 20.0, 0.453, -2.265, 0.0}

                Case "SJ_START"
                    tmpAr = {1.0, 0.0, 1.475, 0.228, 2.0, 0.18, 1.122, 0.0, 3.0, 1.276, 0.338, -0.179, 4.0, 1.324, 0.229,
                             0.0, 5.0, 1.324, 0.007, -0.448, 6.0, 1.284, -0.035, 0.0, 7.0, 0.579, -0.035, 0.423, 8.0, 0.478,
                             -0.123, 0.0, 9.0, 0.478, -0.674, 0.408, 10.0, 0.577, -0.781, 0.0, 11.0, 1.018, -0.781, 0.208,
                             12.0, 1.367, -0.592, 0.0, 13.0, 1.748, -0.147, 0.419, 14.0, 1.688, 0.487, 0.0, 15.0, 0.551,
                             1.398, -0.176, 16.0, 0.453, 1.651, 0.0}

                Case "DJ_START"
                    tmpAr = {1.0, 0.0, 1.644, 0.0, 2.0, 0.0, 0.0, 0.165, 3.0, 0.057, -0.113, 0.0, 4.0, 0.741, -0.679, 0.593,
                             5.0, 1.018, -0.601, 0.0, 6.0, 1.018, -0.209, 0.45, 7.0, 0.89, -0.062, 0.0, 8.0, 0.488, -0.062,
                             -0.347, 9.0, 0.437, 0.0, 0.0, 10.0, 0.437, 0.836, -0.516, 11.0, 0.7, 0.971, 0.0, 12.0, 0.928,
                             0.827, 0.0, 13.0, 1.274, 0.45, 0.565, 14.0, 1.442, 0.533, 0.0, 15.0, 1.424, 0.725, 0.135, 16.0,
                             1.382, 0.824, 0.0, 17.0, 1.005, 1.309, 0.0, 18.0, 0.533, 1.802, 0.0, 19.0, 0.453, 1.974, 0.0}

                Case "DJ_END"
                    tmpAr = {1.0, 0.0, -2.81, -0.158, 2.0, 0.055, -2.649, 0.0, 3.0, 0.802, -1.679, 0.331, 4.0, 0.802, -1.509,
                             0.0, 5.0, 0.165, -0.824, -0.135, 6.0, 0.123, -0.725, 0.0, 7.0, 0.105, -0.533, -0.565, 8.0,
                             0.272, -0.45, 0.0, 9.0, 0.619, -0.827, 0.0, 10.0, 0.846, -0.971, 0.516, 11.0, 1.109, -0.836,
                             0.0, 12.0, 1.109, 0.0, 0.347, 13.0, 1.059, 0.062, 0.0, 14.0, 0.657, 0.062, -0.45, 15.0, 0.528,
                             0.209, 0.0, 16.0, 0.528, 0.601, -0.593, 17.0, 0.806, 0.679, 0.0, 18.0, 1.424, 0.138, -0.194,
                             19.0, 1.48, 0.0, 0.0, 20.0, 1.48, -1.281, -0.205, 21.0, 1.395, -1.511, 0.0, 22.0, 0.527,
                             -2.592, 0.171, 23.0, 0.453, -2.803, 0.0}

                Case "DHU_END"
                    tmpAr = {1.0, -0.32, -0.786, -0.364, 2.0, -0.492, -0.6, 0.0, 3.0, -0.492, 0.204, -0.52, 4.0, -0.303,
                             0.285, 0.0, 5.0, 0.229, -0.096, 0.483, 6.0, 0.346, -0.044, 0.0, 7.0, 0.346, 0.413, 0.396, 8.0,
                             0.0, 0.696, 0.0, 9.0, -0.59, 0.696, 0.467, 10.0, -0.866, 0.414, 0.0, 11.0, -0.866, -0.76,
                             0.345, 12.0, -0.492, -1.13, 0.0}

                Case "DHU_START"
                    tmpAr = {1.0, 0.32, 0.786, -0.364, 2.0, 0.492, 0.6, 0.0, 3.0, 0.492, -0.204, -0.52, 4.0, 0.303, -0.285,
                             0.0, 5.0, -0.229, 0.096, 0.483, 6.0, -0.346, 0.044, 0.0, 7.0, -0.346, -0.413, 0.396, 8.0, 0.0,
                             -0.696, 0.0, 9.0, 0.59, -0.696, 0.467, 10.0, 0.866, -0.414, 0.0, 11.0, 0.866, 0.76, 0.345,
                             12.0, 0.492, 1.13, 0.0}

                Case Else

                    ' Unknown interlock names fall back to a default END or START table, chosen
                    ' from the last three letters of the name.
                    If Microsoft.VisualBasic.Strings.Right(type, 3) = "END" Then
                        tmpAr = {1.0, 0.0, 0.226, -0.414, 2.0, 0.472, 0.699, 0.0, 3.0, 0.741, 0.699, -0.173, 4.0, 0.99, 0.61,
                              -0.225, 5.0, 1.28, 0.0, 0.0, 6.0, 1.28, -0.202, -0.687, 7.0, 1.133, -0.258, 0.0, 8.0, 0.644,
                              0.286, 0.213, 9.0, 0.556, 0.325, 0.0, 10.0, 0.492, 0.325, 0.414, 11.0, 0.374, 0.207, 0.0, 12.0,
                              0.374, -0.596, 0.385, 13.0, 0.551, -0.792, 0.0, 14.0, 1.291, -0.866, -0.664, 15.0, 1.355,
                              -1.074, 0.0, 16.0, 0.655, -1.661, 0.0, 17.0, 0.448, -1.932, 0.0}
                    Else
                        tmpAr = {1.0, 0.0, 1.189, 0.385, 2.0, 0.284, 0.876, 0.0, 3.0, 1.181, 0.786, -0.385, 4.0, 1.358, 0.59,
                            0.0, 5.0, 1.358, -0.207, -0.414, 6.0, 1.24, -0.325, 0.0, 7.0, 1.176, -0.325, -0.213, 8.0,
                            1.088, -0.286, 0.0, 9.0, 0.599, 0.258, 0.687, 10.0, 0.453, 0.202, 0.0, 11.0, 0.453, 0.0, 0.225,
                            12.0, 0.743, -0.61, 0.173, 13.0, 0.991, -0.699, 0.0, 14.0, 1.26, -0.699, 0.414, 15.0, 1.732, -0.226,
                            0.0, 16.0, 1.732, 0.679, 0.385, 17.0, 1.307, 1.149, 0.0, 18.0, 0.658, 1.214, 0.0, 19.0, 0.455,
                            1.316, 0.0}
                    End If
            End Select

            Dim expand As Boolean = True
            ' Names starting with DHU are not stretched, so their table is used as drawn.
            If (Microsoft.VisualBasic.Strings.Left(type, 3) = "DHU") Then expand = False

            Dim vertstep As Integer = (tmpAr.Length / 4)

            ' syncro_offset is the x mismatch between the real gap firstPnt.x - lastPnt.x and the
            ' scaled table span. Example: a gap of 1.0, a table span from 0 to 2 and scale 1 give
            ' 1 - (0 - 2) = 3; the trailing rows are shifted by it so the tail meets lastPnt.
            Dim syncro_offset As Double = firstPnt.x - lastPnt.x - (tmpAr(1) - tmpAr((vertstep - 1) * 4 + 1)) * scaleX
            Dim newPline As New sPolylineType
            newPline.addVertex(firstPnt)
            Dim scaleYBulge As Double = 1.0
            ' Mirroring by exactly one negative scale reverses the direction of arcs, so the bulge
            ' sign is flipped to keep the arcs curving the same way on screen.
            If scaleX * scaleY < 0.0 Then scaleYBulge = -1.0

            For i As Integer = 0 To vertstep - 1

                Dim corrector As Double = 0.0
                If expand And (vertstep - i) < vertOffset Then
                    corrector = syncro_offset
                End If

                Dim tmpX As Double = tmpAr(i * 4 + 1) * scaleX - corrector
                Dim tmpY As Double = tmpAr(i * 4 + 2) * scaleY
                Dim newV As New sPolylineVertexType(insPnt.x + tmpX, insPnt.y + tmpY, 0.0)

                newV.bulge = tmpAr(i * 4 + 3) * scaleYBulge
                newPline.addVertex(newV)

            Next

            newPline.addVertex(lastPnt)

            Return newPline

        End Function


        ''' <summary>
        ''' Builds an arc on the circle through two points. Point angles are converted with (720 - a
        ''' - 90) mod 360, which reverses the direction and shifts by a quarter turn. Example: a 30
        ''' gives 600 mod 360 = 240.
        ''' </summary>
        Friend Function arcCenterAndPoints(center As sVertexType, radius As Double, p1 As sVertexType, p2 As sVertexType, keeporder As Boolean) As sArcType
            Dim defaultR As Integer = -90

            Dim Ap1 As Double = (720.0 - center.ThemBproper(p1).getAngleDeg + defaultR) Mod 360.0
            Dim Ap2 As Double = (720.0 - center.ThemBproper(p2).getAngleDeg + defaultR) Mod 360.0

            ' Unless keeporder is set, the angles are sorted so that Ap1 ≤ Ap2.
            If Not keeporder Then
                If Ap2 < Ap1 Then
                    Dim swap As Double = Ap1
                    Ap1 = Ap2
                    Ap2 = swap
                End If
            End If

            ' The arc spans the angular difference starting at Ap2 when that stays within 360.
            ' Example: 100 and 160 give 160 to 220. Otherwise it starts at Ap1 going back: 100 and
            ' 320 give 100 to -120.
            Dim deltaAngle As Double = Math.Abs(Ap1 - Ap2)
            If Ap2 + deltaAngle <= 360.0 Then
                Return New sArcType(center, radius, Ap2, Ap2 + deltaAngle)
            Else
                Return New sArcType(center, radius, Ap1, Ap1 - deltaAngle)
            End If
        End Function



        ''' <summary>
        ''' Retrieves the minimum and maximum pressure values for the wall across specified stages.
        ''' </summary>
        ''' <param name="stageI">The index of the stage to consider for retrieving pressure values.</param>
        ''' <returns>An array containing the minimum and maximum pressure values <br /> Array := [minVal, maxVal]</returns>
        ''' <remarks></remarks>
        Friend Function getPressuresMinMax(stageI As Integer) As Double()
            ' Builds every pressure diagram of the stage (soil, vertical stresses, water,
            ' surcharge, seismic), with the right-side ones flagged by False, and folds all of
            ' their ranges into LeftP.
            Dim LeftP As New wallDiagram(thisWallRes.RES.EL, thisWallRes.SpLI, thisWallRes.SpLJ, stageI)
            Dim rightP As New wallDiagram(thisWallRes.RES.EL, thisWallRes.SpRI, thisWallRes.SpRJ, stageI, False)
            Dim SvTL As New wallDiagram(thisWallRes.RES.EL, thisWallRes.SvTL, Nothing, stageI)
            Dim SvTR As New wallDiagram(thisWallRes.RES.EL, thisWallRes.SvTR, Nothing, stageI, False)
            Dim SvTE As New wallDiagram(thisWallRes.RES.EL, thisWallRes.SvL, Nothing, stageI)
            Dim SvTE2 As New wallDiagram(thisWallRes.RES.EL, thisWallRes.SvR, Nothing, stageI, False)
            Dim WP5 As New wallDiagram(thisWallRes.RES.EL, thisWallRes.WIL, thisWallRes.WJL, stageI)
            Dim Q2 As New wallDiagram(thisWallRes.RES.EL, thisWallRes.QpresI, thisWallRes.QpresJ, stageI)
            Dim synC As New wallDiagram(thisWallRes.RES.EL, thisWallRes.EQI, thisWallRes.EQJ, stageI)
            Dim WP6 As New wallDiagram(thisWallRes.RES.EL, thisWallRes.Wnet, Nothing, stageI, False)
            Dim WP7 As New wallDiagram(thisWallRes.RES.EL, thisWallRes.WpresL, Nothing, stageI)
            Dim WP8 As New wallDiagram(thisWallRes.RES.EL, thisWallRes.WpresR, Nothing, stageI, False)

            ' Each setCommonMinMax call merges one more diagram's range into the shared range, so
            ' the order of the calls does not change the final minimum and maximum.
            LeftP.setCommonMinMax(rightP)
            LeftP.setCommonMinMax(SvTL)
            LeftP.setCommonMinMax(SvTR)
            LeftP.setCommonMinMax(SvTE)
            LeftP.setCommonMinMax(SvTE2)
            LeftP.setCommonMinMax(WP5)
            LeftP.setCommonMinMax(Q2)
            LeftP.setCommonMinMax(synC)
            LeftP.setCommonMinMax(WP6)
            LeftP.setCommonMinMax(WP7)
            LeftP.setCommonMinMax(WP8)

            ' The apparent envelope enters the range only when an envelope array exists and the
            ' stage has PressI. renderDiagrams guards its type 39 case the same way.
            If Not thisWallRes.TotalApparentEnv Is Nothing Then
                If Not thisWallRes.TotalApparentEnv(stageI).PressI Is Nothing Then
                    Dim DiagAPP As New wallDiagram(thisWallRes.RES.EL, thisWallRes.TotalApparentEnv(stageI).PressI, thisWallRes.TotalApparentEnv(stageI).PressJ, stageI, False)
                    LeftP.setCommonMinMax(DiagAPP)
                End If
            End If


            ' The two values come in the order renderDiagrams reads them from its minMax argument:
            ' index 0 minimum, index 1 maximum.
            Return {LeftP.minValue, LeftP.maxValue}
        End Function

        ''' <summary>
        ''' Draws a horizontal measure of the given width centred on insMidPnt: two lines from the
        ''' ends toward a central text gap of three text heights, each with an arrowhead. When the
        ''' width is smaller than the gap, the lines point outward; width 0.1 with txtHt 0.25 runs
        ''' the left line from -0.05 to -0.375.
        ''' </summary>
        Friend Function renderArrowsOutsideHorizontal(insMidPnt As sVertexType, width As Double, txtHt As Double, textOverride As String, layerName As String, flagTextOnLeft As Boolean, flagExtLines As Boolean) As sSimpleBlock
            Dim tmpBlk As New sSimpleBlock(layerName)

            If textOverride Is Nothing Then textOverride = ""
            Dim newTextSpace As Double = txtHt * 3.0

            Dim newSlineLeft As New slineType(insMidPnt.x - width / 2.0, insMidPnt.y, insMidPnt.x - newTextSpace / 2.0, insMidPnt.y, layerName)
            Dim newSlineRight As New slineType(insMidPnt.x + width / 2.0, insMidPnt.y, insMidPnt.x + newTextSpace / 2.0, insMidPnt.y, layerName)
            tmpBlk.addEntity(newSlineLeft)
            tmpBlk.addEntity(newSlineRight)
            tmpBlk.addEntity(newSlineLeft.getArrowHead(txtHt, 30.0, True))
            tmpBlk.addEntity(newSlineRight.getArrowHead(txtHt, 30.0, True))
            ' Optional end ticks, one text height tall, mark the two measured edges.
            If flagExtLines Then
                Dim newSlineLeft2 As New slineType(insMidPnt.x - width / 2.0, insMidPnt.y - txtHt / 2.0, insMidPnt.x - width / 2.0, insMidPnt.y + txtHt / 2.0, layerName)
                Dim newSlineRight2 As New slineType(insMidPnt.x + width / 2.0, insMidPnt.y - txtHt / 2.0, insMidPnt.x + width / 2.0, insMidPnt.y + txtHt / 2.0, layerName)
                tmpBlk.addEntity(newSlineLeft2)
                tmpBlk.addEntity(newSlineRight2)
            End If
            Dim strBig As String
            If textOverride Is Nothing Then
                strBig = String.Format("{0:0.00} ", width)
            Else
                strBig = textOverride
            End If
            ' The label sits at the inner end of the left line, aligned by alignment 11, or at the
            ' inner end of the right line. In both cases it is lowered half a text height to
            ' centre it on the line.
            If flagTextOnLeft Then
                Dim newTxtP As New sTextType(strBig, newSlineLeft.vertex(1).x, newSlineLeft.vertex(1).y - txtHt / 2.0, txtHt, 0, layerName) With {.alignment = 11}
                tmpBlk.addEntity(newTxtP)
            Else
                Dim newTxtP As New sTextType(strBig, newSlineRight.vertex(1).x, newSlineRight.vertex(1).y - txtHt / 2.0, txtHt, 0, layerName)
                tmpBlk.addEntity(newTxtP)
            End If
            Return tmpBlk
        End Function

        ''' <summary>
        ''' Renders decorations for the wall section within the specified graphic objects collection, including outlines and surface features.
        ''' </summary>
        ''' <param name="txtHt">The height of the text for rendering decorations.</param>
        ''' <param name="layerName">The name of the layer where decorations will be rendered.</param>
        ''' <returns>The rendered <see cref="sSimpleBlock"/> object containing the wall section decorations.</returns>
        Friend Function renderDecorations(txtHt As Double, layerName As String) As sSimpleBlock
            ' Hatches soil bands along the ground on both sides and under the wall bottom. It
            ' always uses the instance geometry and expects setSurfaceElevations to have filled
            ' the surface fields, since the next points are read without checks.
            Dim tmpBlk As New sSimpleBlock(layerName)
            Dim currentW, currentL As Double
            Dim insertPoint As sVertexType
            currentW = thisWall.W
            currentL = thisWallInstance.L
            insertPoint = New sVertexType(thisWallInstance.X, thisWallInstance.Top, 0R)

            Dim flagAddSurfacePoints As Boolean = flagUseSurfaceElevations And Not (thisWall.LagType = MOD_Walls.laggingType.NOT_SET)

            ' nullL is 15 percent of the wall length: L 10 gives 1.5. The side bands stop nullL
            ' below the ground, the bottom band reaches nullL up the faces, and the ground bands
            ' extend at most nullL beyond each face.
            Dim nullL As Double = thisWallInstance.L * 0.15
            Dim leftStart As Double = surfaceElevationLeft - nullL
            Dim rightStart As Double = surfaceElevationRight - nullL
            Dim botHorizon As Double = (thisWallInstance.Top - thisWallInstance.L) + nullL

            Dim stPnt_oriTopLeft As New sVertexType(insertPoint.x, surfaceElevationLeft, 0.0)
            Dim stPnt_oriBotLeft As New sVertexType(insertPoint.x, leftStart, 0.0)
            Dim stPnt_shortBotLeft As New sVertexType(insertPoint.x, botHorizon, 0.0)
            Dim stPnt_botLeft As New sVertexType(insertPoint.x, insertPoint.y - currentL, 0.0)

            Dim stPnt_nextTopLeft As sVertexType

            ' A next ground point within nullL of the left face is used directly. Otherwise the
            ' ground line from the face to that point is cut where it crosses a vertical line at X
            ' - nullL; the right side mirrors this.
            If surfacePointNextLeft.x > insertPoint.x - nullL Then
                stPnt_nextTopLeft = surfacePointNextLeft.clone
            Else
                Dim virtualLeftSwitch As New slineType(insertPoint.x - nullL, 10.0, insertPoint.x - nullL, -10.0, "0")
                Dim stressSectionLine As New slineType(insertPoint.x, surfaceElevationLeft, surfacePointNextLeft.x, surfacePointNextLeft.y, "0")
                stPnt_nextTopLeft = stressSectionLine.calcIntersectionWithLine(virtualLeftSwitch)
            End If

            Dim stPnt_oriTopRight As New sVertexType(insertPoint.x + currentW, surfaceElevationRight, 0.0)
            Dim stPnt_oribotRight As New sVertexType(insertPoint.x + currentW, rightStart, 0.0)
            Dim stPnt_shortBotRight2 As New sVertexType(insertPoint.x + currentW, botHorizon, 0.0)
            Dim stPnt_botRight2 As New sVertexType(insertPoint.x + currentW, insertPoint.y - currentL, 0.0)

            Dim stPnt_nextTopRight As sVertexType
            If (surfacePointNextRight.x < insertPoint.x + currentW + nullL) Then
                stPnt_nextTopRight = surfacePointNextRight.clone
            Else
                Dim virtualRightSwitch As New slineType(insertPoint.x + currentW + nullL, 10.0, insertPoint.x + currentW + nullL, -10.0, "0")
                Dim stressSectionLine As New slineType(insertPoint.x + currentW, surfaceElevationRight, surfacePointNextRight.x, surfacePointNextRight.y, "0")
                stPnt_nextTopRight = stressSectionLine.calcIntersectionWithLine(virtualRightSwitch)
            End If

            Dim fieldLines As New List(Of sPolylineType)
            Dim currentField As New sPolylineType

            currentField.addVertex(stPnt_nextTopLeft)
            currentField.addVertex(stPnt_oriTopLeft)
            ' When the upper and lower bands leave a gap on a face (leftStart > botHorizon), the
            ' path is split so that the middle of the face stays unhatched. Example: ground 0, L
            ' 10 gives leftStart -1.5 and botHorizon -8.5, so the face is split; a ground at -9
            ' gives one continuous band.
            If leftStart > botHorizon Then
                currentField.addVertex(stPnt_oriBotLeft)
                fieldLines.Add(currentField)
                currentField = New sPolylineType
                currentField.addVertex(stPnt_shortBotLeft)
            End If

            currentField.addVertex(stPnt_botLeft)
            currentField.addVertex(stPnt_botRight2)

            If rightStart > botHorizon Then
                currentField.addVertex(stPnt_shortBotRight2)
                fieldLines.Add(currentField)
                currentField = New sPolylineType
                currentField.addVertex(stPnt_oribotRight)
            End If
            currentField.addVertex(stPnt_oriTopRight)
            currentField.addVertex(stPnt_nextTopRight)
            fieldLines.Add(currentField)

            ' Each path is offset by 1.9 text heights, reversed and joined back to the original
            ' into a closed band, then hatched twice, at 35 and 87 degrees, on the HATCHES layer.
            For Each tmpPline As sPolylineType In fieldLines
                Dim tmpOffset As sPolylineType = tmpPline.calcOffset(1.9 * txtHt)
                tmpOffset.reverse()
                tmpOffset.addVertexArray(tmpPline.vertex)
                tmpOffset.closed = True
                tmpBlk.importFromSimpleBlock(tmpOffset.renderLineHatch(txtHt, 35.0, "HATCHES"))
                tmpBlk.importFromSimpleBlock(tmpOffset.renderLineHatch(txtHt, 87.0, "HATCHES"))
            Next

            Return tmpBlk

        End Function

        ''' <summary>
        ''' Returns the blocks of one result diagram for the stage, or Nothing when there are no
        ''' element results. A non-Nothing minMax, usually from getPressuresMinMax, fixes the scale
        ''' so several diagrams match; unlisted diagram types return an empty list.
        ''' </summary>
        Friend Function renderDiagrams(diagramType As Integer, ByRef parentDS As encapDesignSection, ByRef insPnt As sVertexType, availableWidth As Double, stageI As Integer, txtHt As Double, ByRef minMax() As Double, flagRenderAxis As Boolean, titleOverride As String) As List(Of sSimpleBlock)
            Dim outList As New List(Of sSimpleBlock)

            Dim flagCommonMinMax As Boolean = False
            If Not minMax Is Nothing Then flagCommonMinMax = True
            If Not thisWallRes.RES.EL Is Nothing Then
                Dim DiagramTitle As String = parentDS.arrayRefs.rDrawResultSettings(diagramType).ShortTitle
                If Not titleOverride Is Nothing Then
                    DiagramTitle = titleOverride
                End If
                ' Title variants append units: stress, moment per length, length per length, force
                ' per length, and length for deflection.
                Dim DiagramTitle_s As String = DiagramTitle & " (" & parentDS.thisSection.ProjectInfo.UnitS & ")"
                Dim DiagramTitle_m As String = DiagramTitle & " (" & parentDS.thisSection.ProjectInfo.UnitM & "/" & parentDS.thisSection.ProjectInfo.UnitL & ")"
                Dim DiagramTitle_fll As String = DiagramTitle & " (" & parentDS.thisSection.ProjectInfo.UnitL & "/" & parentDS.thisSection.ProjectInfo.UnitL & ")"
                Dim DiagramTitle_v As String = DiagramTitle & " (" & parentDS.thisSection.ProjectInfo.UnitF & "/" & parentDS.thisSection.ProjectInfo.UnitL & ")"
                Dim DiagramTitle_d As String = DiagramTitle & " (" & parentDS.thisSection.ProjectInfo.UnitD & ")"

                Dim useArrowLines As Boolean = parentDS.arrayRefs.rDrawResultSettings(diagramType).ShowArrows

                Select Case diagramType
                    Case 0
                        Dim DiagL As New wallDiagram(thisWallRes.RES.EL, thisWallRes.SpLI, thisWallRes.SpLJ, stageI)
                        Dim DiagR As New wallDiagram(thisWallRes.RES.EL, thisWallRes.SpRI, thisWallRes.SpRJ, stageI, False)

                        ' The imported range is applied to the left diagram first; merging with
                        ' the right diagram afterwards can only widen it. The right diagram is
                        ' rendered without axis or title.
                        If flagCommonMinMax Then DiagL.importMinMax(minMax(0), minMax(1))
                        DiagL.setCommonMinMax(DiagR)

                        Dim lpList As List(Of sSimpleBlock) = DiagL.renderDiagram(insPnt, availableWidth, stageI, txtHt, "SOIL_PRESSURE", flagRenderAxis, DiagramTitle_s,
                                                                                  useArrowLines)
                        For Each sb As sSimpleBlock In lpList
                            outList.Add(sb)
                        Next
                        Dim rpList As List(Of sSimpleBlock) = DiagR.renderDiagram(insPnt, availableWidth, stageI, txtHt, "SOIL_PRESSURE", False, "{Not Rendered}",
                                                                                  useArrowLines)
                        For Each sb As sSimpleBlock In rpList
                            outList.Add(sb)
                        Next


                    Case 1
                        Dim DiagL As New wallDiagram(thisWallRes.RES.EL, thisWallRes.SvTL, Nothing, stageI)
                        Dim DiagR As New wallDiagram(thisWallRes.RES.EL, thisWallRes.SvTR, Nothing, stageI, False)
                        If flagCommonMinMax Then DiagL.importMinMax(minMax(0), minMax(1))
                        DiagL.setCommonMinMax(DiagR)
                        Dim lpList As List(Of sSimpleBlock) = DiagL.renderDiagram(insPnt, availableWidth, stageI, txtHt, "STRESS_VERTICAL", flagRenderAxis, DiagramTitle_s,
                                                                                  useArrowLines)
                        For Each sb As sSimpleBlock In lpList
                            outList.Add(sb)
                        Next
                        Dim rpList As List(Of sSimpleBlock) = DiagR.renderDiagram(insPnt, availableWidth, stageI, txtHt, "STRESS_VERTICAL", False, "{Not Rendered}",
                                                                                  useArrowLines)
                        For Each sb As sSimpleBlock In rpList
                            outList.Add(sb)
                        Next

                    Case 2
                        Dim DiagL As New wallDiagram(thisWallRes.RES.EL, thisWallRes.SvL, Nothing, stageI)
                        Dim DiagR As New wallDiagram(thisWallRes.RES.EL, thisWallRes.SvR, Nothing, stageI, False)
                        If flagCommonMinMax Then DiagL.importMinMax(minMax(0), minMax(1))
                        DiagL.setCommonMinMax(DiagR)
                        Dim lpList As List(Of sSimpleBlock) = DiagL.renderDiagram(insPnt, availableWidth, stageI, txtHt, "STRESS_VERT_EFFECTIVE", flagRenderAxis, DiagramTitle_s,
                                                                                  useArrowLines)
                        For Each sb As sSimpleBlock In lpList
                            outList.Add(sb)
                        Next
                        Dim rpList As List(Of sSimpleBlock) = DiagR.renderDiagram(insPnt, availableWidth, stageI, txtHt, "STRESS_VERT_EFFECTIVE", False, "{Not Rendered}",
                                                                                  useArrowLines)
                        For Each sb As sSimpleBlock In rpList
                            outList.Add(sb)
                        Next

                    Case 3
                        Dim DiagramL As New wallDiagram(thisWallRes.RES.EL, thisWallRes.WIL, thisWallRes.WJL, stageI)
                        If flagCommonMinMax Then DiagramL.importMinMax(minMax(0), minMax(1))
                        Dim lpList As List(Of sSimpleBlock) = DiagramL.renderDiagram(insPnt, availableWidth, stageI, txtHt, "PRESS_NET", flagRenderAxis, DiagramTitle_s,
                                                                                     useArrowLines)
                        For Each sb As sSimpleBlock In lpList
                            outList.Add(sb)
                        Next

                    Case 4
                        Dim DiagramR As New wallDiagram(thisWallRes.RES.EL, thisWallRes.Wnet, Nothing, stageI, False)
                        If flagCommonMinMax Then DiagramR.importMinMax(minMax(0), minMax(1))
                        Dim lpList As List(Of sSimpleBlock) = DiagramR.renderDiagram(insPnt, availableWidth, stageI, txtHt, "WATER_NET", flagRenderAxis, DiagramTitle_s, useArrowLines)
                        For Each sb As sSimpleBlock In lpList
                            outList.Add(sb)
                        Next

                    Case 6
                        Dim DiagL As New wallDiagram(thisWallRes.RES.EL, thisWallRes.WpresL, Nothing, stageI)
                        Dim DiagR As New wallDiagram(thisWallRes.RES.EL, thisWallRes.WpresR, Nothing, stageI, False)
                        If flagCommonMinMax Then DiagL.importMinMax(minMax(0), minMax(1))
                        DiagL.setCommonMinMax(DiagR)
                        Dim lpList As List(Of sSimpleBlock) = DiagL.renderDiagram(insPnt, availableWidth, stageI, txtHt, "WATER_PRESS", flagRenderAxis, DiagramTitle_s,
                                                                                  useArrowLines)
                        For Each sb As sSimpleBlock In lpList
                            outList.Add(sb)
                        Next
                        Dim rpList As List(Of sSimpleBlock) = DiagR.renderDiagram(insPnt, availableWidth, stageI, txtHt, "WATER_PRESS", False, "{Not Rendered}",
                                                                                  useArrowLines)
                        For Each sb As sSimpleBlock In rpList
                            outList.Add(sb)
                        Next

                    Case 23
                        Dim DiagramL As New wallDiagram(thisWallRes.RES.EL, thisWallRes.EQI, thisWallRes.EQJ, stageI)
                        If flagCommonMinMax Then DiagramL.importMinMax(minMax(0), minMax(1))
                        Dim lpList As List(Of sSimpleBlock) = DiagramL.renderDiagram(insPnt, availableWidth, stageI, txtHt, "SEISMIC", flagRenderAxis, DiagramTitle_s,
                                                                                     useArrowLines)
                        For Each sb As sSimpleBlock In lpList
                            outList.Add(sb)
                        Next

                    Case 7
                        Dim DiagramL As New wallDiagram(thisWallRes.RES.EL, thisWallRes.QpresI, thisWallRes.QpresJ, stageI)
                        If flagCommonMinMax Then DiagramL.importMinMax(minMax(0), minMax(1))
                        Dim lpList As List(Of sSimpleBlock) = DiagramL.renderDiagram(insPnt, availableWidth, stageI, txtHt, "SURCHARGE", flagRenderAxis, DiagramTitle_s,
                                                                                     useArrowLines)
                        For Each sb As sSimpleBlock In lpList
                            outList.Add(sb)
                        Next

                    Case 8
                        Dim DiagramL As New wallDiagram(thisWallRes.RES.EL, thisWallRes.RES.M, Nothing, stageI)
                        ' Moment, shear and axial results are divided by the wall spacing S so
                        ' that they show per unit width.
                        DiagramL.scaleValues((1 / thisWall.S))
                        Dim lpList As List(Of sSimpleBlock) = DiagramL.renderDiagram(insPnt, availableWidth, stageI, txtHt, "MOMENT", flagRenderAxis, DiagramTitle_m,
                                                                                     useArrowLines, , , True)
                        For Each sb As sSimpleBlock In lpList
                            outList.Add(sb)
                        Next

                    Case 9
                        Dim DiagramR As New wallDiagram(thisWallRes.RES.EL, thisWallRes.RES.VI, thisWallRes.RES.VJ, stageI, False)
                        DiagramR.scaleValues((1 / thisWall.S))
                        Dim lpList As List(Of sSimpleBlock) = DiagramR.renderDiagram(insPnt, availableWidth, stageI, txtHt, "SHEAR", flagRenderAxis, DiagramTitle_v,
                                                                                     useArrowLines)
                        For Each sb As sSimpleBlock In lpList
                            outList.Add(sb)
                        Next

                    Case 28
                        Dim DiagramR As New wallDiagram(thisWallRes.RES.EL, thisWallRes.RES.P, Nothing, stageI, False)
                        DiagramR.scaleValues((1 / thisWall.S))
                        Dim lpList As List(Of sSimpleBlock) = DiagramR.renderDiagram(insPnt, availableWidth, stageI, txtHt, "AXIAL", flagRenderAxis, DiagramTitle_v,
                                                                                     useArrowLines)
                        For Each sb As sSimpleBlock In lpList
                            outList.Add(sb)
                        Next

                    Case 10
                        Dim DiagramR As New wallDiagram(thisWallRes.RES.EL, thisWallRes.dx, Nothing, stageI, False)
                        ' Deflection is scaled by the results object's own S rather than the
                        ' template's spacing.
                        DiagramR.scaleValues((1 / thisWallRes.S))
                        Dim lpList As List(Of sSimpleBlock) = DiagramR.renderDiagram(insPnt, availableWidth, stageI, txtHt, "DEFLECTION", flagRenderAxis, DiagramTitle_d,
                                                                                     useArrowLines)
                        For Each sb As sSimpleBlock In lpList
                            outList.Add(sb)
                        Next

                    Case 29
                        Dim DiagramL As New wallDiagram(thisWallRes.RES.EL, thisWallRes.iHydL, Nothing, stageI)
                        Dim DiagramR As New wallDiagram(thisWallRes.RES.EL, thisWallRes.iHydR, Nothing, stageI, False)
                        ' Gradient diagrams share the left and right range but ignore any range
                        ' passed in through minMax.
                        DiagramL.setCommonMinMax(DiagramR)
                        Dim lpList As List(Of sSimpleBlock) = DiagramL.renderDiagram(insPnt, availableWidth, stageI, txtHt, "WATER_GRADIENT", flagRenderAxis, DiagramTitle_fll,
                                                                                     useArrowLines)
                        For Each sb As sSimpleBlock In lpList
                            outList.Add(sb)
                        Next
                        Dim rpList As List(Of sSimpleBlock) = DiagramR.renderDiagram(insPnt, availableWidth, stageI, txtHt, "WATER_GRADIENT", False, "{Not Rendered}",
                                                                                     useArrowLines)
                        For Each sb As sSimpleBlock In rpList
                            outList.Add(sb)
                        Next

                    Case 39
                        ' The apparent envelope draws nothing without an envelope array or for a stage whose PressI is Nothing.
                        If Not thisWallRes.TotalApparentEnv Is Nothing AndAlso Not thisWallRes.TotalApparentEnv(stageI).PressI Is Nothing Then
                            Dim DiagramL As New wallDiagram(thisWallRes.RES.EL, thisWallRes.TotalApparentEnv(stageI).PressI, thisWallRes.TotalApparentEnv(stageI).PressJ, stageI)
                            If flagCommonMinMax Then DiagramL.importMinMax(minMax(0), minMax(1))
                            Dim lpList As List(Of sSimpleBlock) = DiagramL.renderDiagram(insPnt, availableWidth, stageI, txtHt, "APPARENT_ENVELOPE", flagRenderAxis,
                                                                                         DiagramTitle_s, useArrowLines)
                            For Each sb As sSimpleBlock In lpList
                                outList.Add(sb)
                            Next
                        End If


                End Select

                Return outList

            Else
                Return Nothing
            End If
        End Function

    End Class
End Namespace
