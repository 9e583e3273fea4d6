' Draws one design section into a project's drawing entities for a chosen stage index. The drawn
' parts are the retaining walls, soil surfaces, ground strata, water lines, supports, dimension
' chains, elevation markers and pressure diagrams. The constructor wraps each support of the
' section in an encapSupport and takes the bottom elevation from the project info. The entry
' points render, renderProfile and renderPressuresView each call renderSurface first, because the
' polyline list it returns is indexed by renderWalls, renderWaterLevels and renderElevations.
' supportsList, baseY and the layer names are shared across every drawing method, while
' renderTopView follows a separate path over all wall sections in the global arrays.
Namespace CalnotoCad

''' <summary>
''' Keeps references to one DesignSection and to the global lookup arrays. Every render method reads
''' geometry from thisSection and writes entities into the classProject it is given, and the stage
''' is passed in as indx, so one instance can draw any stage.
''' </summary>
Friend Class encapDesignSection
    '' This class is needed for the DesignSection Model, since it cannot call directly
    '' the objects of .dxf files, that are written exported in BLOCKS
    '' a list of encapSupport is here used to collect the wrapped supports

#Region "PROPERTIES"
    ''' <summary>
    ''' Lookup tables, indexed in this class by WallProperty, BoringIndex and soil LayerIndx. They
    ''' also give the parent directory through rDrState.
    ''' </summary>
    Friend arrayRefs As globalArrayReferenceClass
    ''' <summary>
    ''' The section being drawn. Its Staging(0) and Staging(1) give the left and right wall
    ''' instances, and Stages and StagesR give the surfaces for each stage.
    ''' </summary>
    Friend thisSection As MOD_DesignSection.DesignSection

    ''' <summary>
    ''' Written only by setCurrentStageIndex. The render methods in this class take the stage as
    ''' their indx argument instead of reading this field.
    ''' </summary>
    Friend currentStageIndex As Integer
    ''' <summary>
    ''' Filled once from the section's supports, in the same order. renderSupports names each
    ''' support block by its position in this list.
    ''' </summary>
    Friend supportsList As New List(Of encapSupport)

    '' Painting Options
    Dim baseY As Double = -80.0F
    Dim baseRadius As Double = 0.3

#Region "LAYERS"
    ''' <summary>
    ''' Layer names handed to lines, hatches, dimensions and blocks, so that the exported drawing
    ''' groups entities by their role.
    ''' </summary>
    Friend layerName_Walls As String = "WALL"
    Friend layerName_Surfaces As String = "SURFACES"
    Friend layerName_Surface_circles As String = "SURFACE_CIRCLES"
    Friend layerName_Ground As String = "SOIL"
    Friend layerName_SupportActive As String = "SUPPORT_ACTIVE"
    ''' <summary>
    ''' Used instead of the active layer for a support that is active in the current stage but was
    ''' not active in the previous one, when the setting for this is on.
    ''' </summary>
    Friend layerName_JustActive As String = "SUPPORT_ACTIVATED"
    Friend layerName_SupportInactive As String = "SUPPORT_INACTIVE"
    Friend layerName_Dimensions As String = "DIMENSIONS"
    Friend layerName_Reactions As String = "SUPPORT_REACTIONS"

    Friend layerName_Water As String = "WATER"

#End Region

    '' Elevation marker styles
    Friend Const ELEVMARKERSTYLE_WATER_TEXTRIGHT As Integer = 0
    ''' <summary>
    ''' The values match the Case branches of renderElevationMarker. Odd styles flip the marker so
    ''' that its text sits to the left, styles 0 and 1 add the filled triangle and the water lines,
    ''' and styles 4 and 5 replace the triangle with a short vertical tick. Callers in this class
    ''' pass the raw integers.
    ''' </summary>
    Friend Const ELEVMARKERSTYLE_WATER_TEXTLEFT As Integer = 1
    Friend Const ELEVMARKERSTYLE_SIMPLE_TEXTRIGHT As Integer = 2
    Friend Const ELEVMARKERSTYLE_SIMPLE_TEXTLEFT As Integer = 3
    Friend Const ELEVMARKERSTYLE_NOTRIANGLE_TEXTRIGHT As Integer = 4
    Friend Const ELEVMARKERSTYLE_NOTRIANGLE_TEXTLEFT As Integer = 5

#End Region

  ''' <summary>
  ''' Stores both references as given, then builds the support wrappers. It also replaces the
  ''' default baseY with the project bottom.
  ''' </summary>
  Public Sub New(ByRef ds As MOD_DesignSection.DesignSection, ByRef paramArrays As globalArrayReferenceClass)

    thisSection = ds
    arrayRefs = paramArrays

    ' A section with no support list is allowed and leaves supportsList empty.
    If thisSection.Supports IsNot Nothing Then
      initSupportsList(ds.Supports)
    End If

    ' From here on baseY is the lower limit for the ground hatch, the boring column, the last
    ' boring layer thickness and the elevation axis.
    baseY = ds.ProjectInfo.Bottom

  End Sub

  ''' <summary>
  ''' Appends one encapSupport per support, in input order. The list is not cleared first, so a
  ''' second call adds the same supports again. An empty input adds nothing.
  ''' </summary>
  Friend Sub initSupportsList(ByRef supportArray As List(Of MOD_Supports.Support))

    Dim i As Integer = 0

    If supportArray.Count = 0 Then
    Else
      For Each sup As MOD_Supports.Support In supportArray
        supportsList.Add(New encapSupport(sup))
        i = i + 1
      Next

    End If

  End Sub

  ''' <summary>
  ''' Turns an angle into -90 minus that angle. For example, 30 gives -120 and -90 gives 0.
  ''' </summary>
  Friend Function convertAngle(ang As Double) As Double
    convertAngle = -90 - ang
  End Function

  ''' <summary>
  ''' Reads the parent directory from the drawing state held in the global arrays.
  ''' </summary>
  Friend Function getParentDirectory() As String
    getParentDirectory = arrayRefs.rDrState.ParentDir
  End Function

#Region "DRAWING Functions: Render"

  ''' <summary>
  ''' Draws the full section for stage indx. It draws both walls without diagrams, and it optionally
  ''' draws water, ground, boring, elevation axes and dimensions. The value -1 is passed as the
  ''' cut-off distance to supports, dimensions and elevations, while renderProfile passes the
  ''' configured cut-off instead.
  ''' </summary>
  Friend Sub render(prj As classProject, indx As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)

#Region "Initialize Viewport"

    ' Adds the surface polylines to the entities and returns them. Later steps read the first and
    ' last entries and at least two surfaces are expected.
    Dim mySurfaces As List(Of sPolylineType) = renderSurface(prj, indx)

#End Region

#Region "Render Soil & Wall"

    Dim txtHeight As Double = prj.settings.baseTxtHt
    ' Water lines are drawn before the ground and walls, so they come first in the entity
    ' collection.
    renderWaterLevels(prj.entities, mySurfaces, indx, txtHeight)

    ' botV is the first vertex of the first surface and topV is the last vertex of the last
    ' surface. These are the horizontal extremes used to place the two elevation axes 10 text
    ' heights outside the drawing.
    Dim botV As sVertexType = mySurfaces(0).vertex(0)
    Dim topV As sVertexType = mySurfaces(mySurfaces.Count - 1).vertex(mySurfaces(mySurfaces.Count - 1).vertex.Count - 1)

    If prj.settings.flagRenderSoil = True Then
      renderGround(prj.entities, indx)
    End If

    If prj.settings.settingsShowElevationAxes Then
      ' Style 0 is the left-hand ruler with ticks pointing right, and style 1 is the mirrored
      ' ruler on the right side.
      renderElevationAxis(prj.entities, New sVertexType(botV.x - 10 * txtHeight, 0, 0), txtHeight, layerName_Dimensions, 0)
      renderElevationAxis(prj.entities, New sVertexType(topV.x + 10 * txtHeight, 0, 0), txtHeight, layerName_Dimensions, 1)
    End If

    If prj.settings.settingRenderBoring Then
      renderBoring(prj.entities, botV, txtHeight, indx)
    End If

    ' The value 2 requests both walls and False suppresses pressure diagrams. The returned diagram
    ' width is not needed here.
    renderWalls(prj, indx, mySurfaces, 2, False, P3)

    Dim lWallX As Double
    Dim rWallX As Double

    ' Wall elements are drawn after the wall bodies and before the supports, so supports come
    ' later in the entity order.
    renderWallElements(prj, indx)

    '' VARIABLES TO SET FOR RENDER SUPPORT:
    lWallX = thisSection.Staging(0).MyWall.X + thisSection.Staging(0).MyWall.W

    ' Without a right wall rWallX keeps its default of 0. renderSupports only uses it when the
    ' right side alone is shown.
    If thisSection.UseRightWall Then
      rWallX = thisSection.Staging(1).MyWall.X
    End If

    ' The support blocks are created here with the -1 cut-off. Each support is named after its
    ' index in supportsList.
    renderSupports(prj, indx, -1, lWallX, rWallX, P3)

    If prj.settings.flagRenderDimensions Then
      renderDimensions(prj, prj.entities, indx, -1, P3)
    End If

    renderElevations(prj, prj.entities, indx, -1, mySurfaces)

#End Region

  End Sub


  ''' <summary>
  ''' Places elevation markers in three groups. The first group is active supports of types 1 and 3.
  ''' The second is the surface levels on both sides of each wall. The third is wall and
  ''' wall-element tops and toes. surfList must hold at least two polylines, and a third one turns
  ''' on the markers for the right wall's outer surface.
  ''' </summary>
  Friend Sub renderElevations(prj As classProject, blck As classEntitiesCollection, indx As Integer, cutOffDist As Double, ByRef surfList As List(Of sPolylineType))

    Dim txtHeight As Double = prj.settings.baseTxtHt
    Dim elevSmllTxtHt As Double = txtHeight * 0.6
    Dim dimOffsetY As Double = txtHeight * 8

    If prj.settings.settingDimsShowSupportElevations Then
      For Each supp In supportsList

        ' Only active supports of Type 1 or 3 get a marker. Other support types are skipped here.
        If supp.isActive(indx) AndAlso (supp.thisSupport.Type = 1 Or supp.thisSupport.Type = 3) Then

          Dim markerStyle As Integer

          ' The horizontal offset and the style depend on which walls are shown. With both walls
          ' shown the marker sits at half the free length, so Lfree = 6 puts it 3 units from the
          ' support point. Type 3 then uses style 2 with a triangle, and other types use style 4
          ' with a tick.
          If prj.settings.flagProfileRenderLeftWall And prj.settings.flagProfileRenderRightWall Then
            dimOffsetY = supp.thisSupport.Lfree / 2
            If supp.thisSupport.Type = 3 Then
              markerStyle = 2
            Else
              markerStyle = 4
            End If
          ElseIf prj.settings.flagProfileRenderLeftWall Then
            ' With only the left wall shown, a support at plus or minus 180 degrees is marked to
            ' the right, at cut-off plus 4 text heights. Any other angle is marked to the left
            ' with the flipped style 3.
            If (Math.Abs(supp.thisSupport.Angle) = 180.0F) Then
              dimOffsetY = cutOffDist + txtHeight * 4
              markerStyle = 2
            Else
              dimOffsetY = -cutOffDist - txtHeight * 6.5
              markerStyle = 3
            End If
          Else
            dimOffsetY = -txtHeight * 2.5
            markerStyle = 3
          End If

          Dim supPos As New sVertexType(supp.thisSupport.X, supp.thisSupport.Z, 0)
          ' When the left wall is hidden, the reference point moves to the far end of the support,
          ' less the cut-off. For example, X = 2, Lfree = 10 and cut-off 3 give x = 9.
          If (Not prj.settings.flagProfileRenderLeftWall) Then
            supPos.x = supPos.x + supp.thisSupport.Lfree - cutOffDist
          End If

          ' For Type 3 the marker is raised by half the support height, so it labels the top of
          ' the member rather than its axis.
          Dim suppHeight As Double = supp.getSupportHeight(Me) / 2
          Dim marerP As sVertexType
          If supp.thisSupport.Type = 3 Then
            marerP = New sVertexType(supPos.x + dimOffsetY, supPos.y + suppHeight, 0)
          Else
            marerP = New sVertexType(supPos.x + dimOffsetY, supPos.y, 0)
          End If
          renderElevationMarker(blck, marerP, elevSmllTxtHt, markerStyle, layerName_Dimensions)

        End If

      Next

    End If

    '' Render SURFACES ELEVATIONS MARKERS
    Dim topLVert As sVertexType = surfList(0).getLastVertex.clone()
    ' The end of the first surface and the start of the second are the ground levels at either
    ' side of the first wall. They are pushed 4 text heights apart so the markers clear the wall.
    Dim topRVert As sVertexType = surfList(1).vertex(0).clone()
    topLVert.x += -txtHeight * 4
    topRVert.x += txtHeight * 4

    ' Records topRVert before the cut-off shift below. It is used as the right-wall fallback point
    ' when there is no third surface.
    Dim botRVert As New sVertexType(topRVert.x, topRVert.y, 0)

    ' getWallsToDraw of 0 moves the right marker out by the cut-off, and 1 moves the left marker
    ' in by the cut-off less 1.5 text heights.
    If prj.getWallsToDraw = 0 Then
      topRVert.x += +cutOffDist
    ElseIf prj.getWallsToDraw = 1 Then
      topLVert.x += -cutOffDist + txtHeight * 1.5
    End If

    '' Flag for drawing Surface label for Right surface or not:
    Dim drawR As Boolean = True
    Dim drawL As Boolean = True

    ' When both sides are at the same elevation, only one label is kept: the left one if the left
    ' wall is shown, otherwise the right one.
    If topLVert.y = topRVert.y Then
      If prj.settings.flagProfileRenderLeftWall Then
        drawR = False
      Else
        drawL = False
      End If
    End If

    If drawL Then
      renderElevationMarker(blck, topLVert, elevSmllTxtHt, 3, layerName_Surfaces)
    End If

    If drawR Then
      renderElevationMarker(blck, topRVert, elevSmllTxtHt, 2, layerName_Surfaces)
    End If

    Dim botLVert2 As sVertexType
    Dim topRVert2 As sVertexType

    ' A third surface exists only when the right wall is used and shown. Its markers sit at the
    ' end of the middle surface and the start of the third.
    If surfList.Count = 3 Then
      botLVert2 = surfList(1).getLastVertex().clone()
      topRVert2 = surfList(2).vertex(0).clone()

      botLVert2.x += -txtHeight * 4
      topRVert2.x += txtHeight * 4

      ' The left marker of the right wall is skipped when its level equals the right one, to avoid
      ' two identical labels.
      If botLVert2.y <> topRVert2.y Then
        renderElevationMarker(blck, botLVert2, elevSmllTxtHt, 3, layerName_Surfaces)
      End If
      renderElevationMarker(blck, topRVert2, elevSmllTxtHt, 2, layerName_Surfaces)
    Else
      botLVert2 = topLVert.clone()
      topRVert2 = botRVert.clone()
    End If

    ' Each shown wall gets a marker at its top and one at its toe (Top - L). Left-wall markers use
    ' style 2, 4 text heights right of the wall face, and right-wall markers use style 3, 3.5 text
    ' heights left of the wall.
    If prj.settings.settingDimsShowWallElevations Then

      If prj.settings.flagProfileRenderLeftWall Then
        Dim wInst = thisSection.Staging(0).MyWall

        Dim offsX As Double = txtHeight * 4
        Dim lMarkP1 As New sVertexType(wInst.X + wInst.W + offsX, wInst.Top, 0)
        Dim lMarkP2 As New sVertexType(wInst.X + wInst.W + offsX, wInst.Top - wInst.L, 0)
        ' The top marker is omitted when the wall top equals either surface marker level already
        ' drawn. The toe marker is always drawn.
        If Not (wInst.Top = topRVert.y) And Not (wInst.Top = topLVert.y) Then
          renderElevationMarker(blck, lMarkP1, elevSmllTxtHt, 2, layerName_Dimensions)
        End If
        renderElevationMarker(blck, lMarkP2, elevSmllTxtHt, 2, layerName_Dimensions)
      End If

      If thisSection.UseRightWall And prj.settings.flagProfileRenderRightWall Then
        Dim wInst = thisSection.Staging(1).MyWall

        Dim offsX As Double = -txtHeight * 3.5
        Dim lMarkP1 As New sVertexType(wInst.X + offsX, wInst.Top, 0)
        Dim lMarkP2 As New sVertexType(wInst.X + offsX, wInst.Top - wInst.L, 0)
        If Not (wInst.Top = botLVert2.y) And Not (wInst.Top = topRVert2.y) Then
          renderElevationMarker(blck, lMarkP1, elevSmllTxtHt, 3, layerName_Dimensions)
        End If
        renderElevationMarker(blck, lMarkP2, elevSmllTxtHt, 3, layerName_Dimensions)
      End If

    End If

    ' Wall elements get top and bottom markers at their own X plus the wall width, only while
    ' active at this stage.
    If prj.settings.settingDimsShowWallElementsElevations Then
      If thisSection.WallElements IsNot Nothing Then

        For Each welem As MOD_WallElements.WallElement In thisSection.WallElements
          ' The wrapper is built from the element's wall property for this stage and the result of
          ' the wall it belongs to, before the active test.
          Dim eCodedWall As New encapWall(arrayRefs.rWallSections(welem.WallProperty(indx)), arrayRefs, welem.WallProperty(indx), welem, thisSection.MyWall(welem.WallIndex), thisSection.WallResult(welem.WallIndex))

          Dim dimX As Double
          Dim markP1 As sVertexType
          Dim markP2 As sVertexType
          Dim markStyle As Integer

          If welem.IsActive(indx) Then

            ' A left-wall element is marked 2 text heights right with style 2, and a right-wall
            ' element is marked 4 text heights left with style 3.
            If welem.WallIndex = 0 And prj.settings.flagProfileRenderLeftWall Then

              dimX = txtHeight * 2
              markP1 = New sVertexType(eCodedWall.thisElement.X + eCodedWall.thisWall.W + dimX, eCodedWall.thisElement.Top, 0)
              markP2 = New sVertexType(eCodedWall.thisElement.X + eCodedWall.thisWall.W + dimX, eCodedWall.thisElement.Top - eCodedWall.thisElement.L, 0)
              markStyle = 2

            ElseIf welem.WallIndex = 1 And prj.settings.flagProfileRenderRightWall Then

              dimX = -txtHeight * 4
              markP1 = New sVertexType(eCodedWall.thisElement.X + eCodedWall.thisWall.W + dimX, eCodedWall.thisElement.Top, 0)
              markP2 = New sVertexType(eCodedWall.thisElement.X + eCodedWall.thisWall.W + dimX, eCodedWall.thisElement.Top - eCodedWall.thisElement.L, 0)
              markStyle = 3

            End If

            If markP1 IsNot Nothing Then
              renderElevationMarker(blck, markP1, elevSmllTxtHt, markStyle, layerName_Dimensions)
              renderElevationMarker(blck, markP2, elevSmllTxtHt, markStyle, layerName_Dimensions)
            End If
          End If

        Next
      End If
    End If
  End Sub

  ''' <summary>
  ''' Builds the dimension set for a stage. It covers the distance between walls, wall element
  ''' lengths, a base chain and a split wall-length chain, support angles, tieback total and partial
  ''' lengths, and vertical support spacing chains. Chains are laid at offsets of 2 to 5 times
  ''' dimSpacing from lfaceX, and dimSpacingDir mirrors them when only the right wall is drawn.
  ''' </summary>
  Friend Sub renderDimensions(prj As classProject, blck As classEntitiesCollection, indx As Integer, cutOffDist As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)

    Dim WallStatics() As Double = New Double(1) {}
    Dim lcodedWall As encapWall
    Dim rcodedWall As encapWall
    Dim lWallTopSta As Double
    Dim rWallTopSta As Double
    Dim txtHt As Double
    Dim staxs As Double
    Dim rightBotEdge As sVertexType
    Dim rightTopEdge As sVertexType
    Dim rightSurfEdge As sVertexType
    Dim midlW As Double
    Dim lfaceX As Double
    Dim layerDim As String = layerName_Dimensions
    Dim cutX As Double
    Dim cutAng As Double
    Dim flagInterferresWithLoadsCut As Boolean

    '' _________ EXTRAPOLATE VALUES from WALL SECTIONS for use in computations:
    Dim thisWall As MOD_Walls.Wall = thisSection.GetWallSection(0, P3)
    ' The left wall wrapper is always built, and the right one only when the section uses a right
    ' wall. Both top stations start at the left wall top, and the right one is overwritten when a
    ' right wall exists.
    lcodedWall = New encapWall(thisWall, arrayRefs, thisSection.MyWallIndex(0), Nothing, thisSection.Staging(0).MyWall, thisSection.Staging(0).Wres)
    WallStatics(0) = thisSection.Staging(0).MyWall.W
    lWallTopSta = lcodedWall.thisWallInstance.Top
    rWallTopSta = lcodedWall.thisWallInstance.Top
    txtHt = prj.settings.baseTxtHt

    If thisSection.UseRightWall = True Then
      thisWall = thisSection.GetWallSection(1, P3)
      rcodedWall = New encapWall(thisWall, arrayRefs, thisSection.MyWallIndex(1), Nothing, thisSection.Staging(1).MyWall, thisSection.Staging(1).Wres)
      WallStatics(1) = thisSection.Staging(1).MyWall.W
      rWallTopSta = rcodedWall.thisWallInstance.Top
    End If

    Dim rightSurface As MODgraphs.Dpoint
    ' The first point of the right-hand surface at this stage is the ground level used to split
    ' the wall-length dimension.
    rightSurface = thisSection.Stages(indx).SurfaceR(0)

    rightSurfEdge = New sVertexType(rightSurface.X, rightSurface.Y, 0)

    ' Chain offsets are multiples of 3 text heights. With txtHt = 0.25 the step is 0.75, so
    ' chain02 = lfaceX + 1.5 and chain05 = lfaceX + 3.75.
    Dim dimSpacing As Double = 3 * txtHt
    Dim dimSpacingDir As Double = 1

    ' With the left wall shown, the chains start past the cut-off (at least 0) plus the converted
    ' wall width. rightBotEdge is taken at the wall top and rightTopEdge at the wall toe.
    If prj.settings.flagProfileRenderLeftWall Then
      '' Define X coords for start dimension lines:
      lfaceX = Math.Max(0, cutOffDist) + convDXtoBig(lcodedWall.thisWall.W)
      '' Define TOP-BOT edges of vert elevation dimension lines:
      rightBotEdge = New sVertexType(lcodedWall.thisWallInstance.X + lcodedWall.thisWall.W, lcodedWall.thisWallInstance.Top, 0)
      rightTopEdge = New sVertexType(lcodedWall.thisWallInstance.X + lcodedWall.thisWall.W, lcodedWall.thisWallInstance.Top - lcodedWall.thisWallInstance.L, 0)
    Else
      ' With only the right wall shown, the same edges are taken on the right wall's X, and the
      ' surface edge is moved onto that X. dimSpacingDir = -1 places every chain on the opposite
      ' side.
      lfaceX = cutOffDist + convDXtoBig(rcodedWall.thisWall.W)
      '' Define TOP-BOT edges of vert elevation dimension lines:
      rightBotEdge = New sVertexType(rcodedWall.thisWallInstance.X, rcodedWall.thisWallInstance.Top, 0)
      rightTopEdge = New sVertexType(rcodedWall.thisWallInstance.X, rcodedWall.thisWallInstance.Top - rcodedWall.thisWallInstance.L, 0)
      rightSurfEdge.x = rcodedWall.thisWallInstance.X
      '' In this case, the dimensions get reversed
      dimSpacingDir = -1
    End If

    '' Define X coords for TOTAL dimension chains:
    Dim chain02 As Double = lfaceX + dimSpacing * 2
    Dim chain03 As Double = lfaceX + dimSpacing * 3
    Dim chain04 As Double = lfaceX + dimSpacing * 4
    Dim chain05 As Double = lfaceX + dimSpacing * 5

    If prj.settings.settingDimsShowDistanceBetweenWalls Then
      ' The horizontal clear distance runs from the left wall's inner face at its top to the right
      ' wall's X at its top. It is drawn only when both walls exist and both are shown.
      If thisSection.UseRightWall = True And prj.settings.flagProfileRenderLeftWall And prj.settings.flagProfileRenderRightWall Then

        Dim p1 As sVertexType = New sVertexType(lcodedWall.thisWallInstance.X + lcodedWall.thisWall.W, lcodedWall.thisWallInstance.Top, 0)
        Dim p2 As sVertexType = New sVertexType(rcodedWall.thisWallInstance.X, rcodedWall.thisWallInstance.Top, 0)
        blck.addLinearDimension(New sLinearDimension(p2, p1, 2, -chain02, txtHt, layerDim, "ByLayer"))
      End If
    End If

    If prj.settings.settingDimsShowWallElementsLenghts Then
      If thisSection.WallElements IsNot Nothing Then
        For Each welem As MOD_WallElements.WallElement In thisSection.WallElements

          ' Each active wall element gets a vertical length dimension from its top down by L.
          ' Left-wall elements sit at chain02, and right-wall elements at -chain02 shifted by the
          ' element wall width.
          Dim eCodedWall As New encapWall(arrayRefs.rWallSections(welem.WallProperty(indx)), arrayRefs, welem.WallProperty(indx), welem, thisSection.MyWall(welem.WallIndex), thisSection.WallResult(welem.WallIndex))
          If welem.IsActive(indx) Then
            Dim p1 As New sVertexType(eCodedWall.thisElement.X, eCodedWall.thisElement.Top, 0)
            Dim p2 As New sVertexType(eCodedWall.thisElement.X, eCodedWall.thisElement.Top - eCodedWall.thisElement.L, 0)

            If welem.WallIndex = 0 And prj.settings.flagProfileRenderLeftWall Then
              blck.addLinearDimension(New sLinearDimension(p1, p2, 1, chain02, txtHt, layerDim, "ByLayer"))
            ElseIf welem.WallIndex = 1 And prj.settings.flagProfileRenderRightWall Then
              blck.addLinearDimension(New sLinearDimension(p1, p2, 1, -chain02 + eCodedWall.thisWall.W, txtHt, layerDim, "ByLayer"))
            End If
          End If
        Next
      End If
    End If

    '' ___________ CHAIN Dims
    '' 04. BASE dimension:
    blck.addLinearDimension(New sLinearDimension(rightTopEdge, rightBotEdge, 1, chain05 * dimSpacingDir, txtHt, layerDim, "ByLayer"))

    '' 03. WALL dimension:
    If prj.settings.settingDimsShowWallLenghts Then
      ' The wall-length chain is split at the ground level beside the wall, giving top to surface
      ' and surface to toe. It is drawn only when the wall top and the surface differ, since
      ' otherwise the first part would have zero length.
      If ( _
         rightBotEdge.y - rightSurfEdge.y) <> 0 Then

        blck.addLinearDimension(New sLinearDimension(rightBotEdge, rightSurfEdge, 1, chain04 * dimSpacingDir, txtHt, layerDim, "ByLayer"))
        blck.addLinearDimension(New sLinearDimension(rightSurfEdge, rightTopEdge, 1, chain04 * dimSpacingDir, txtHt, layerDim, "ByLayer"))

      End If
    End If

    '' ___________ CHAIN Dims
    Dim rwallSections As New List(Of Double)
    ' rwallSections collects elevations on wall 0 and lwallSections those on wall 1. Each starts
    ' with its wall top, and support elevations are added in the loop below.
    Dim lwallSections As New List(Of Double)

    rwallSections.Add(lWallTopSta)
    lwallSections.Add(rWallTopSta)

    staxs = lcodedWall.thisWallInstance.X

    If thisSection.UseRightWall = True Then
      midlW = (lcodedWall.thisWallInstance.X + rcodedWall.thisWallInstance.X) / 2
    End If

    '' ___________ DISCONTINUITY Dims & Depth BEARING SUPPORTS Dims
    For Each item As encapSupport In supportsList
      ' Active supports add their elevation to the list of every wall they touch. A strut with
      ' WallIndex 0 and WallIndexEnd 1 is added to both.
      If item.isActive(indx) Then
        If item.thisSupport.WallIndex = 0 Or item.thisSupport.WallIndexEnd = 0 Then
          rwallSections.Add(item.getPosition.y)
        End If
        If item.thisSupport.WallIndex = 1 Or item.thisSupport.WallIndexEnd = 1 Then
          lwallSections.Add(item.getPosition.y)
        End If

        ' And binds tighter than Or, so this reads (wall 0 and left shown) or (wall 1 and right
        ' shown).
        If item.thisSupport.WallIndex = 0 And prj.settings.flagProfileRenderLeftWall Or item.thisSupport.WallIndex = 1 And prj.settings.flagProfileRenderRightWall Then
          ' /////// RENDER FND ANGLE in plan view:
          Dim fndDimH As Double = 6 * txtHt
          Dim supAngle As Double = item.getAngle
          ' Angles in (0, 90] are measured from the 270-degree reference point, and angles in (90,
          ' 180) from the 90-degree one, with the two points passed in the other order. Zero, 180
          ' and negative angles get no angular dimension.
          If supAngle > 0 And supAngle <= 90 Then

            Dim fndP As sVertexType = item.getPosition
            Dim fndP3 As sVertexType = fndP.themA_deg(270, 3)
            Dim fndP4 As sVertexType = fndP.themA_deg(270 - supAngle, 3)

            Dim fndAng As New sAngularDimension(fndP, fndP4, fndP3, 0, fndDimH, "0", "ByLayer")
            fndAng.textHeight = txtHt * 0.6
            fndAng.layer = layerDim
            blck.addAngularDimension(fndAng)

          ElseIf supAngle > 90 And supAngle < 180 Then

            Dim fndP As sVertexType = item.getPosition
            Dim fndP3 As sVertexType = fndP.themA_deg(90, 3)
            Dim fndP4 As sVertexType = fndP.themA_deg(270 - supAngle, 3)

            Dim fndAng As New sAngularDimension(fndP, fndP3, fndP4, 0, fndDimH, "0", "ByLayer")
            fndAng.textHeight = txtHt * 0.6
            fndAng.layer = layerDim
            blck.addAngularDimension(fndAng)

          End If

          '' Render TIE-BACK partials: only for tiebacks:
          If item.thisSupport.Type = 0 Then

            ' Only tiebacks (Type 0) get length dimensions. totLine is the full length, Lfree +
            ' Lfix.
            Dim exLdef As Boolean = False
            Dim totLine As Double = item.thisSupport.Lfree + item.thisSupport.Lfix
            Dim partialLineR As Double
            Dim partialLineL As Double

            '' Calc Length of tie-back TOTAL when it cuts below wall base:
            Try
              ' This is the length along the tieback to the cut-off line. For cut-off 3 at 60
              ' degrees, 3 / 0.5 = 6. Near 90 degrees the cosine is near zero and the quotient
              ' grows very large, so the test below keeps the full length.
              partialLineR = cutOffDist / Math.Abs(Math.Cos(Math.PI * supAngle / 180))
            Catch ex As Exception
              partialLineR = cutOffDist
            End Try

            ' If the cut falls inside the tieback, only that much is drawn and flagged. For Lfree
            ' 8 and Lfix 6 (total 14) with a cut at 6, the drawn length is 6. A negative cut-off
            ' such as -1 keeps the full 14.
            If partialLineR > 0 And partialLineR < totLine Then
              exLdef = True
              partialLineL = partialLineR
            Else
              partialLineL = totLine
            End If

            Dim leftP01 As sVertexType = item.getPosition()
            Dim rightP03 As sVertexType = leftP01.themA_deg(270 - supAngle, partialLineL)

            Dim cut02 As Boolean = False
            Dim cut03 As Boolean = False
            ' Fills cutX, cutAng, the interference flag and the cut02 and cut03 flags through its
            ' ByRef arguments. midP02 is then the point at cutX along the tieback direction.
            item.calcTiebackCutLength(partialLineR, cutX, cutAng, flagInterferresWithLoadsCut, cut02, cut03)
            Dim midP02 As sVertexType = leftP01.themA_deg(270 - supAngle, cutX)

            '' Add-on for Lfix and Lfree partials:
            Dim chain01 As Double = txtHt * 1.7
            ' Partial dimensions sit one step (1.7 text heights) from the tieback, and the total
            ' sits two steps out. When partials are shown as text, the total moves in to one step.
            Dim dimOffsetTextY As Double = txtHt * 0.6
            Dim vertOffsType As Integer = 2

            If prj.settings.settingDimsTiebacksPartialAsText Then
              vertOffsType = 1
            End If

            Dim totalDL As sLinearDimension
            Dim partDL01 As sLinearDimension
            Dim partDL02 As sLinearDimension

            ' Tiebacks under 90 degrees take negative offsets and steeper ones positive offsets,
            ' so the dimensions stay on the same visual side of the member.
            If supAngle < 90 Then
              totalDL = New sLinearDimension(leftP01, rightP03, 0, -chain01 * vertOffsType, dimOffsetTextY, layerDim, "ByLayer")
              partDL01 = New sLinearDimension(leftP01, midP02, 0, -chain01, dimOffsetTextY, layerDim, "ByLayer")
              partDL02 = New sLinearDimension(midP02, rightP03, 0, -chain01, dimOffsetTextY, layerDim, "ByLayer")
            Else
              totalDL = New sLinearDimension(leftP01, rightP03, 0, chain01 * vertOffsType, dimOffsetTextY, layerDim, "ByLayer")
              partDL01 = New sLinearDimension(leftP01, midP02, 0, chain01, dimOffsetTextY, layerDim, "ByLayer")
              partDL02 = New sLinearDimension(midP02, rightP03, 0, chain01, dimOffsetTextY, layerDim, "ByLayer")
            End If

            ' When the drawn line is shortened, the labels are overridden with the true total,
            ' Lfree and Lfix values, each rounded to textDecimals and printed with two decimals.
            ' useJagLine is set on each overridden dimension.
            If exLdef = True Then
              totalDL.textOverride = String.Format("{0:0.00}", Math.Round(totLine, totalDL.textDecimals))
              totalDL.useJagLine = True
              If cut02 Then
                partDL01.textOverride = String.Format("{0:0.00}", Math.Round(item.thisSupport.Lfree, totalDL.textDecimals))
                partDL01.useJagLine = True
              End If
              If cut03 Then
                partDL02.textOverride = String.Format("{0:0.00}", Math.Round(item.thisSupport.Lfix, totalDL.textDecimals))
                partDL02.useJagLine = True
              End If

            End If

            ' Zero-length totals are not added. The partial dimensions are only added when they
            ' are not being shown as text.
            If totalDL.length > 0 Then
              blck.addLinearDimension(totalDL)

              If prj.settings.settingDimsTiebacksPartialAsText Then
                totalDL.textOverride = String.Format("{0:0.00} (Lfix={2:0.00}, Lfree={3:0.00})", totLine, totalDL.textDecimals, item.thisSupport.Lfix, item.thisSupport.Lfree)
              Else
                blck.addLinearDimension(partDL01)
                blck.addLinearDimension(partDL02)
              End If

            End If
          End If

        End If
      End If
    Next

    ' Sorting then reversing gives descending elevations, from top to bottom. For example, [-2, 0,
    ' -5] becomes [0, -2, -5], so consecutive pairs are adjacent levels.
    rwallSections.Sort()
    rwallSections.Reverse()
    lwallSections.Sort()
    lwallSections.Reverse()

    Dim useSmooth As Boolean = False
    ' If both walls have the same sorted levels and the left wall is shown, useSmooth skips the
    ' right spacing chain, which would repeat the left one.
    If rwallSections.Count = lwallSections.Count And prj.settings.flagProfileRenderLeftWall Then
      useSmooth = True
      For i As Integer = 0 To rwallSections.Count - 1
        If Not (rwallSections(i) = lwallSections(i)) Then
          useSmooth = False
        End If
      Next
    End If

    If prj.settings.settingDimsShowVerticalSupportSpacing Then
      '' RENDER LEFT VERT DIMS:
      staxs = rightBotEdge.x + convDXtoBig(lcodedWall.thisWall.W)
      If prj.settings.flagProfileRenderLeftWall Then
        ' Each consecutive pair of levels gives one vertical dimension on chain03, without
        ' extension lines. Pairs at equal elevation, such as two supports at one level, have zero
        ' length and are skipped.
        For i As Integer = 1 To rwallSections.Count - 1

          Dim topV As New sVertexType(staxs, rwallSections(i - 1), 0)
          Dim botV As New sVertexType(staxs, rwallSections(i), 0)
          Dim LVERTotDim As New sLinearDimension(topV, botV, 1, chain03, txtHt, layerDim, "ByLayer")
          LVERTotDim.useExtLines = False
          If LVERTotDim.length > 0 Then
            blck.addLinearDimension(LVERTotDim)
          End If

        Next
      End If

      ' The right chain mirrors the left one at -chain03 from the right wall's outer face. It is
      ' drawn only when the right wall exists and is shown, and only when its levels differ from
      ' the left.
      If thisSection.UseRightWall = True And prj.settings.flagProfileRenderRightWall And (useSmooth = False) Then
        '' RENDER RIGHT VERT DIMS:
        Dim rightTopEdge02 As New sVertexType(rcodedWall.thisWallInstance.X + convDXtoBig(rcodedWall.thisWall.W), rcodedWall.thisWallInstance.Top, 0)
        staxs = rightTopEdge02.x
        For i As Integer = 1 To lwallSections.Count - 1

          Dim topV As New sVertexType(staxs, lwallSections(i - 1), 0)
          Dim botV As New sVertexType(staxs, lwallSections(i), 0)
          Dim RVERTotDim As New sLinearDimension(topV, botV, 1, -chain03, txtHt, layerDim, "ByLayer")
          RVERTotDim.useExtLines = False
          If RVERTotDim.length > 0 Then
            blck.addLinearDimension(RVERTotDim)
          End If
        Next
      End If
    End If

  End Sub


  ''' <summary>
  ''' Draws a plan view of every wall section in the global array, side by side. Each section is
  ''' drawn as numElements stacked members with a name label below, alternating hatch highlighting
  ''' and dimensions on the first and last member. A blank wall instance and no result are passed,
  ''' since this view does not depend on a stage.
  ''' </summary>
  Friend Sub renderTopView(prj As classProject, ByRef parentDS As encapDesignSection, numElements As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
    ' GetUpperBound gives the last index, so the loop below covers every section, including the
    ' last one.
    Dim u As Integer = arrayRefs.rWallSections.GetUpperBound(0)
    Dim txHt As Double = prj.settings.baseTxtHt

    Dim dotsCalcSpacing As Double = 8
    Dim dummyWallInst As New MOD_WallResults.WallInstance

    For i As Integer = 0 To u
      Dim curCodedWall As New encapWall(arrayRefs.rWallSections(i), arrayRefs, i, Nothing, dummyWallInst, Nothing)
      Dim ShtThck As Double
      ' WallType 1 takes its stacking pitch from the converted sheet value b, and other types take
      ' it from S.
      If curCodedWall.thisWall.WallType = 1 Then
        ShtThck = convDXtoBig(curCodedWall.thisWall.Sheet.b)
      Else
        ShtThck = curCodedWall.thisWall.S
      End If

      ' Sections are spaced by 40 text heights, but never less than 8. txHt = 0.25 gives 10, and
      ' txHt = 0.1 gives 8.
      Dim elemSpacing As Double = Math.Max(8, 40 * txHt)

      '' Set insertion point
      Dim deltaX As Double = i * elemSpacing
      Dim insPnt As New sVertexType(deltaX, 0, 0)
      ' The name label sits dotsCalcSpacing (8) text heights below the section row.
      Dim WallNameIns As New sVertexType(deltaX, -txHt * dotsCalcSpacing, 0)

      curCodedWall.renderNameProkat(prj, Me, txHt, 0, WallNameIns, True, 0, P3)

      For k As Integer = 0 To numElements - 1
        '' SET FLAGS
        Dim thckToAdd As Double = 0
        ' The member insertion point is lifted by half the width for types 0, 2 and 3. Type 8 is
        ' lifted by the full width when it uses a double channel and by half otherwise, and any
        ' other type is not lifted.
        Select Case curCodedWall.thisWall.WallType
          Case 0, 2, 3
            thckToAdd = curCodedWall.thisWall.W / 2
          Case 8

            If curCodedWall.thisWall.UseDoubleChannel = True Then
              thckToAdd = curCodedWall.thisWall.W
            Else
              thckToAdd = curCodedWall.thisWall.W / 2
            End If
        End Select
        ' Members are stacked at k times the pitch. With a pitch of 0.5, W = 0.4 and type 0,
        ' member k = 2 sits at y = 1.0 + 0.2 = 1.2.
        Dim secInsP As New sVertexType(insPnt.x, insPnt.y + k * ShtThck + thckToAdd, 0)

        ' Odd members are highlighted, and only the last member is marked as the last section.
        Dim hatchHl As Boolean = (k Mod 2 = 1)
        Dim isLSection As Boolean = (k = numElements - 1)
        curCodedWall.renderSection(prj.entities, parentDS, secInsP, hatchHl, isLSection, -1)

        '' ___ RENDER DIMENSION
        If prj.settings.settingWallViewDims = True AndAlso (k = 0 Or k = numElements - 1) Then
          curCodedWall.renderSectionDimensions(prj, Me, secInsP, txHt, layerName_Dimensions, hatchHl, isLSection, -1)
        End If

      Next

    Next

  End Sub

  ''' <summary>
  ''' Draws a cut profile for one side. It uses getWallsToDraw, applies the configured cut-off to
  ''' supports, dimensions and elevations, and always adds dimensions. Water, ground and boring are
  ''' not drawn here.
  ''' </summary>
  Friend Sub renderProfile(prj As classProject, indx As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)

#Region "Initialize Viewport"

    Dim mySurfaces As List(Of sPolylineType) = renderSurface(prj, indx)

#End Region

#Region "Render Soil & Wall"

    Dim txtHeight As Double = prj.settings.baseTxtHt

    ' Reads the second surface, so renderSurface must return at least two polylines.
    Dim botV As sVertexType = mySurfaces(1).vertex(0)
    Dim topV As sVertexType = mySurfaces(mySurfaces.Count - 1).vertex(mySurfaces(mySurfaces.Count - 1).vertex.Count - 1)

    Dim botR As sVertexType = mySurfaces(mySurfaces.Count - 1).vertex(0)

    If prj.settings.settingsShowElevationAxes Then
      ' The axis is placed 10 text heights plus the cut-off outside the shown wall's surface: on
      ' the left for the left wall, otherwise on the right.
      If prj.settings.flagProfileRenderLeftWall Then
        renderElevationAxis(prj.entities, New sVertexType(botV.x - 10 * txtHeight - prj.settings.settingCutOffDistance, 0, 0), txtHeight, layerName_Dimensions, 0)
      Else
        renderElevationAxis(prj.entities, New sVertexType(botR.x + 10 * txtHeight + prj.settings.settingCutOffDistance, 0, 0), txtHeight, layerName_Dimensions, 1)
      End If
    End If


    renderWalls(prj, indx, mySurfaces, prj.getWallsToDraw(), False, P3)

    Dim lWallX As Double
    Dim rWallX As Double

    renderWallElements(prj, indx)

    '' VARIABLES TO SET FOR RENDER SUPPORT:
    lWallX = thisSection.Staging(0).MyWall.X + thisSection.Staging(0).MyWall.W

    If thisSection.UseRightWall Then
      rWallX = thisSection.Staging(1).MyWall.X
    End If

    renderSupports(prj, indx, prj.settings.settingCutOffDistance, lWallX, rWallX, P3)

    renderDimensions(prj, prj.entities, indx, prj.settings.settingCutOffDistance, P3)

    renderElevations(prj, prj.entities, indx, prj.settings.settingCutOffDistance, mySurfaces)

#End Region

  End Sub

  ''' <summary>
  ''' Same sequence as renderProfile, but renderWalls also draws pressure diagrams. Their width is
  ''' stored on the project and used to push the elevation axis beyond the diagrams.
  ''' </summary>
  Friend Sub renderPressuresView(prj As classProject, indx As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)

#Region "Initialize Viewport"

    Dim mySurfaces As List(Of sPolylineType) = renderSurface(prj, indx)

#End Region

#Region "Render Soil & Wall"

    Dim txtHeight As Double = prj.settings.baseTxtHt

    Dim botV As sVertexType = mySurfaces(1).vertex(0)
    Dim topV As sVertexType = mySurfaces(mySurfaces.Count - 1).vertex(mySurfaces(mySurfaces.Count - 1).vertex.Count - 1)

    Dim botR As sVertexType = mySurfaces(mySurfaces.Count - 1).vertex(0)

    Dim wallAddOffset As Double = renderWalls(prj, indx, mySurfaces, prj.getWallsToDraw(), True, P3)

    prj.renderedDiagramsWidth = wallAddOffset

    Dim lWallX As Double
    Dim rWallX As Double

    Dim xInsertDiagram As Double
    Dim xInsert As Double

    If prj.settings.flagProfileRenderLeftWall Then
      Dim tmWall As MOD_Walls.Wall = thisSection.GetWallSection(0, P3)
      xInsert = (New encapWall(tmWall, arrayRefs, thisSection.MyWallIndex(0), Nothing, thisSection.Staging(0).MyWall, thisSection.Staging(0).Wres)).thisWallInstance.X - wallAddOffset
      ' The axis takes whichever x lies farther out: the usual surface-based position or the wall
      ' X minus the diagram width. For example, -5.5 against 2 - 10 = -8 gives -8.
      xInsertDiagram = Math.Min(botV.x - 10 * txtHeight - prj.settings.settingCutOffDistance, xInsert)
      If prj.settings.settingsShowElevationAxes Then
        renderElevationAxis(prj.entities, New sVertexType(xInsertDiagram, 0, 0), txtHeight, layerName_Dimensions, 0)
      End If
    Else
      Dim tmWall As MOD_Walls.Wall = thisSection.GetWallSection(1, P3)
      Dim trWall As New encapWall(tmWall, arrayRefs, thisSection.MyWallIndex(1), Nothing, thisSection.Staging(1).MyWall, thisSection.Staging(1).Wres)
      Dim xInsertRoot As Double = trWall.thisWallInstance.X + trWall.thisWall.W + wallAddOffset
      ' The right-side position mirrors the left one: the larger of the surface-based x and the
      ' wall's outer face plus the diagram width.
      xInsertDiagram = Math.Max(botR.x + 10 * txtHeight + prj.settings.settingCutOffDistance, xInsertRoot)
      If prj.settings.settingsShowElevationAxes Then
        renderElevationAxis(prj.entities, New sVertexType(xInsertDiagram, 0, 0), txtHeight, layerName_Dimensions, 1)
      End If
    End If

    renderWallElements(prj, indx)

    '' VARIABLES TO SET FOR RENDER SUPPORT:
    lWallX = thisSection.Staging(0).MyWall.X + thisSection.Staging(0).MyWall.W

    If thisSection.UseRightWall Then
      rWallX = thisSection.Staging(1).MyWall.X
    End If

    renderSupports(prj, indx, prj.settings.settingCutOffDistance, lWallX, rWallX, P3)

    renderDimensions(prj, prj.entities, indx, prj.settings.settingCutOffDistance, P3)

    renderElevations(prj, prj.entities, indx, prj.settings.settingCutOffDistance, mySurfaces)

#End Region

  End Sub

  ''' <summary>
  ''' Lays out the enabled diagrams for one wall in slots of a quarter of the available width. The
  ''' simple diagrams come first in a fixed order, followed by the complex load diagrams and then
  ''' the support reactions. Each drawn diagram's blocks are imported into the project. The return
  ''' value is the width the slots occupy.
  ''' </summary>
  Friend Function renderPressures(ByRef prj As classProject, rWall As encapWall, ByRef insPnt As sVertexType, availableWidth As Double, indx As Integer, isRightWall As Boolean) As Double

    ' Each slot is a quarter of the available width, and a diagram's length after the cut-off is
    ' 0.8 of a slot.
    Dim minWidth As Double = availableWidth / 4
    Dim LafterCutoff As Double = 0.8 * minWidth

    ' These arrays fix which setting indices are drawn and in what slot order. Changing their
    ' order moves the diagrams.
    Dim simpleOrderFlags As Integer() = New Integer() {3, 0, 7, 23, 4, 6, 39, 1, 2}
    Dim complexLoadsOrderFlags As Integer() = New Integer() {8, 9, 28, 10, 29}

    Dim consolidateP As Boolean = prj.settings.settingDiagramConsolidatePressures
    ' Consolidating pressures forces a common scale, so that the overlaid diagrams are comparable.
    Dim useCommonScale As Boolean = prj.settings.settingDiagramUniformPressureScale Or consolidateP
    Dim flagFirstSketch As Boolean = True
    Dim flagDiagLabelDrawn As Boolean = False
    Dim commonDescriptor As String = Nothing

    Dim diagramExtendedX As Integer = 0

    For Each indxFlag As Integer In simpleOrderFlags
      If prj.settings.settingDiagramEnabled(indxFlag) Then

        Dim thisP As sVertexType

        If isRightWall Then
          ' For the right wall insPnt is at the outer face, so slot n starts at that face plus n
          ' slots, because four slots equal the available width. For the left wall, slot n lies n
          ' + 1 slots left of the wall face.
          thisP = New sVertexType(insPnt.x - availableWidth + minWidth * (diagramExtendedX + 4), rWall.thisWallInstance.Top, 0)
        Else
          thisP = New sVertexType(insPnt.x + availableWidth - minWidth * (diagramExtendedX + 1), rWall.thisWallInstance.Top, 0)
        End If

        Dim earthScale As Double() = Nothing
        If useCommonScale Then
          ' With a common scale, each diagram receives the wall's pressure minimum and maximum for
          ' this stage instead of its own.
          earthScale = rWall.getPressuresMinMax(indx)
        End If
        If consolidateP = True Then
          commonDescriptor = "Pressures"
        End If

        Dim ssbL As List(Of sSimpleBlock) = rWall.renderDiagrams(indxFlag, Me, thisP, LafterCutoff, indx, prj.settings.baseTxtHt, earthScale, flagFirstSketch, commonDescriptor)

        If Not ssbL Is Nothing Then

          '' Add blocks containing diagrams to main
          prj.entities.importSimpleblocksFromList(ssbL)

          ' When consolidating, every simple diagram is drawn into the same slot, and only the
          ' first is flagged as the first sketch. Otherwise each diagram that returns blocks
          ' advances to the next slot.
          If consolidateP = True Then
            flagFirstSketch = False
          Else
            diagramExtendedX += 1
          End If

          flagDiagLabelDrawn = True

        End If

      End If
    Next

    ' The shared consolidated slot is counted once, after all the simple diagrams.
    If consolidateP And flagDiagLabelDrawn Then
      diagramExtendedX += 1
    End If

    For Each indxFlag As Integer In complexLoadsOrderFlags
      If prj.settings.settingDiagramEnabled(indxFlag) Then

        Dim thisP As sVertexType

        If isRightWall Then
          thisP = New sVertexType(insPnt.x - availableWidth + minWidth * (diagramExtendedX + 4), rWall.thisWallInstance.Top, 0)
        Else
          thisP = New sVertexType(insPnt.x + availableWidth - minWidth * (diagramExtendedX + 1), rWall.thisWallInstance.Top, 0)
        End If

        ' Complex diagrams always use their own scale and are drawn as a first sketch with no
        ' shared descriptor.
        Dim ssbL As List(Of sSimpleBlock) = rWall.renderDiagrams(indxFlag, Me, thisP, LafterCutoff, indx, prj.settings.baseTxtHt, Nothing, True, Nothing)

        If Not ssbL Is Nothing Then

          '' Add blocks containing diagrams to main
          prj.entities.importSimpleblocksFromList(ssbL)

          diagramExtendedX += 1

        End If

      End If
    Next

    '' R E A C T I O N S
    If prj.settings.settingDiagramEnabled(13) Then
      ' Each support's reaction block is placed at the cut-off line beside the drawn wall: the
      ' left wall face plus the cut-off, or the right wall X minus the cut-off.
      For Each supp As encapSupport In supportsList
        Dim posL As Double
        Dim indxwall As Integer = prj.getWallsToDraw()

        If indxwall = 0 Then
          posL = rWall.thisWallInstance.X + rWall.thisWall.W + prj.settings.settingCutOffDistance
        ElseIf indxwall = 1 Then
          posL = rWall.thisWallInstance.X - prj.settings.settingCutOffDistance
        End If

        prj.entities.addSimpleBlock(supp.renderSupportReactions(prj, Me, indx, False, posL, False))
      Next
    End If

    '' DATA
    If isRightWall Then
      ' The width used is the slot count plus half a slot. Three slots of width 5 give 17.5.
      renderPressures = Math.Max((diagramExtendedX + 0.5) * minWidth, 0)
    Else
      renderPressures = (diagramExtendedX + 0.5) * minWidth
    End If

  End Function

#Region "DRAW Functions: RDR"
  ''' <summary>
  ''' Draws the left wall, the right wall or both (renderWall 0, 1 or 2). Each wall gets its surface
  ''' levels, an optional decoration block, its body, a name label below the toe and, when the
  ''' section is calculated and requested, pressure diagrams. The absolute diagram width is
  ''' returned, and with both walls the right wall's value replaces the left one.
  ''' </summary>
  Friend Function renderWalls(ByRef prj As classProject, ByRef indx As Integer, ByRef surflist As List(Of sPolylineType), renderWall As Integer, flagRenderDiagrams As Boolean, ByRef p3 As MOD_3D_Project.Project3D_Deep) As Double

    Dim wallBlock As New classEntitiesCollection

    renderWalls = 0

    '' RENDER LEFT wall
    If renderWall = 0 Or renderWall = 2 Then
      '' S T A R T   WITH   L E F T    W A L L      -------------------------------------------------
      Dim tmWall As MOD_Walls.Wall = thisSection.GetWallSection(0, p3)
      Dim lcodedWall As New encapWall(tmWall, arrayRefs, thisSection.MyWallIndex(0), Nothing, thisSection.Staging(0).MyWall, thisSection.Staging(0).Wres)

      ' The left wall takes the last two vertices of the first surface and the first two of the
      ' second as its neighbouring ground. maxVertex is used across this class as the last vertex
      ' index.
      Dim topExcavElev As sVertexType = surflist(0).getLastVertex()
      Dim topExcavElevPrev As sVertexType = surflist(0).vertex(surflist(0).maxVertex - 1)

      Dim topWallElev As sVertexType = surflist(1).vertex(0)
      Dim topWallElevNext As sVertexType = surflist(1).vertex(1)

      ' Passes the excavation level and the retained level, with one neighbouring point each, to
      ' the wall before it draws.
      lcodedWall.setSurfaceElevations(topExcavElev.y, topWallElev.y, topExcavElevPrev, topWallElevNext)
      If prj.settings.flagRenderWallDecorations Then
        wallBlock.addSimpleBlock(lcodedWall.renderDecorations(prj.settings.baseTxtHt, "GROUND_HATCH"))
      End If

      lcodedWall.render(prj.entities, Me, True, False)

      '' I N S E R T    B L O C K S   for COMPOUND
      thisSection.MyWallIndex(0)

      '' R E N D E R    Name Prokat
      Dim insP As New sVertexType(lcodedWall.thisWallInstance.X + lcodedWall.thisWall.W / 2, lcodedWall.thisWallInstance.Top - lcodedWall.thisWallInstance.L - prj.settings.baseTxtHt * 3, 0)
      ' The name label is centred on the wall, 3 text heights below its toe.
      lcodedWall.renderNameProkat(prj, Me, prj.settings.baseTxtHt, 0, insP, True, 0, p3)

      '' R E N D E R    D I A G R A M S  ----------------------------------------------------------
      '' Flag for Wall on left or wall on right
      If thisSection.IsCalculated And flagRenderDiagrams Then

        ' Diagrams may use the space between the project's left edge and the wall. For X = 30 and
        ' Left = 0 that is 30, giving slots of 7.5.
        Dim diagMaxLength As Double = lcodedWall.thisWallInstance.X - thisSection.ProjectInfo.Left
        Dim diagramOffset As Double = 0

        If prj.settings.settingDiagramRenderAfterCutoff Then
          diagramOffset = prj.settings.settingCutOffDistance
        End If

        ' The diagrams start left of the wall, shifted further by the cut-off when they are drawn
        ' after it. The reported width includes that shift.
        renderWalls = renderPressures(prj, lcodedWall, New sVertexType(lcodedWall.thisWallInstance.X - diagMaxLength - diagramOffset, lcodedWall.thisWallInstance.Top, 0), diagMaxLength, indx, False) + diagramOffset
      End If

    End If

    '' RENDER RIGHT wAlL
    If thisSection.UseRightWall And (renderWall = 1 Or renderWall = 2) Then
      '' S T A R T   WITH   R I G H T    W A L L      -------------------------------------------------

      Dim tmWall As MOD_Walls.Wall = thisSection.GetWallSection(1, p3)
      Dim rcodedWall As New encapWall(tmWall, arrayRefs, thisSection.MyWallIndex(1), Nothing, thisSection.Staging(1).MyWall, thisSection.Staging(1).Wres)

      ' The right wall takes its ground levels from the last two surfaces: the end of the
      ' second-last and the start of the last.
      Dim botExcavElev As sVertexType = surflist(surflist.Count - 2).getLastVertex()
      Dim botExcavElevPrev As sVertexType = surflist(surflist.Count - 2).vertex(surflist(surflist.Count - 2).maxVertex - 1)

      Dim topWallElev As sVertexType = surflist(surflist.Count - 1).vertex(0)
      Dim topWallElevNext As sVertexType = surflist(surflist.Count - 1).vertex(1)

      rcodedWall.setSurfaceElevations(botExcavElev.y, topWallElev.y, botExcavElevPrev, topWallElevNext)
      If prj.settings.flagRenderWallDecorations Then
        wallBlock.addSimpleBlock(rcodedWall.renderDecorations(prj.settings.baseTxtHt, "GROUND_HATCH"))
      End If

      rcodedWall.render(prj.entities, Me, True, False)

      '' I N S E R T    B L O C K S   for COMPOUND
      Dim insP As New sVertexType(rcodedWall.thisWallInstance.X + rcodedWall.thisWall.W / 2, rcodedWall.thisWallInstance.Top - rcodedWall.thisWallInstance.L - prj.settings.baseTxtHt * 3, 0)
      rcodedWall.renderNameProkat(prj, Me, prj.settings.baseTxtHt, 0, insP, True, 1, p3)

      '' R E N D E R    D I A G R A M S  ----------------------------------------------------------
      '' Flag for Wall on left or wall on right
      If thisSection.IsCalculated And flagRenderDiagrams Then

        Dim diagramOffset As Double = 0
        ' Diagrams for the right wall may use the space from the wall X to the project's right
        ' edge.
        Dim diagMaxLength As Double = thisSection.ProjectInfo.Right - rcodedWall.thisWallInstance.X

        If prj.settings.settingDiagramRenderAfterCutoff Then
          diagramOffset = prj.settings.settingCutOffDistance
        End If

        renderWalls = renderPressures(prj, rcodedWall, New sVertexType(rcodedWall.thisWallInstance.X + rcodedWall.thisWall.W + diagramOffset, rcodedWall.thisWallInstance.Top, 0), diagMaxLength, indx, True) + diagramOffset

      End If


    End If

    ' Decorations for both walls are gathered into one block definition named per stage and
    ' inserted once on the hatch layer. Drawing the same stage twice reuses that name.
    If prj.settings.flagRenderWallDecorations Then
      Dim bname As String = "walldecor_" & indx.ToString()
      prj.addBlockDefinition(bname, wallBlock)
      Dim bref As New sBlockReference
      bref.blockName = bname
      bref.layer = "GROUND_HATCH"
      prj.entities.addBlockRef(bref)
    End If

    ' Diagram widths are returned as a positive distance.
    Return Math.Abs(renderWalls)

  End Function

#End Region

#Region "DRAW Functions: Surfaces"

  ''' <summary>
  ''' Adds horizontal dimensions between consecutive points of the left surface. Each one is
  ''' projected onto the left wall top elevation and offset 3 text heights below it.
  ''' </summary>
  Friend Function renderSlopes(prj As classProject, indx As Integer)

    Dim blck As classEntitiesCollection = prj.entities

    Dim txtHt As Double = prj.settings.baseTxtHt
    Dim dimOffset As Double = 3 * txtHt

    Dim surfL As New sPolylineType(layerName_Surfaces, "ByLayer")

    For Each sta As MODgraphs.Dpoint In thisSection.Stages(indx).SurfaceL
      surfL.addVertex(New sVertexType(sta.X, sta.Y, 0))
    Next
    Dim ElevLevel As Double = thisSection.Staging(0).MyWall.Top

    ' The loop runs to maxVertex - 1 and reads s + 1, so every adjacent vertex pair gets one
    ' dimension. Four vertices give three dimensions.
    For s As Integer = 0 To surfL.maxVertex - 1
      Dim p1 As New sVertexType(surfL.vertex(s + 1).x, ElevLevel, 0)
      Dim p2 As New sVertexType(surfL.vertex(s).x, ElevLevel, 0)

      blck.addLinearDimension(New sLinearDimension(p1, p2, 2, -(dimOffset), txtHt, layerName_Dimensions, "ByLayer"))
    Next

  End Function

  ''' <summary>
  ''' Builds the surface polylines in order: the left surface if the left wall is shown, the right
  ''' surface, and the right wall's outer surface if that wall exists and is shown. With the cut-off
  ''' on, the first two are trimmed and only those two are returned. The returned surfaces are also
  ''' added to the entities.
  ''' </summary>
  Friend Function renderSurface(prj As classProject, indx As Integer) As List(Of sPolylineType)

    Dim blck As classEntitiesCollection = prj.entities

    Dim outputSurfList As New List(Of sPolylineType)

    Dim surfL As New sPolylineType(layerName_Surfaces, "ByLayer")

    For Each sta As MODgraphs.Dpoint In thisSection.Stages(indx).SurfaceL
      surfL.addVertex(New sVertexType(sta.X, sta.Y, 0))
    Next

    Dim surfR As New sPolylineType(layerName_Surfaces, "ByLayer")

    For Each sta As MODgraphs.Dpoint In thisSection.Stages(indx).SurfaceR
      surfR.addVertex(New sVertexType(sta.X, sta.Y, 0))
    Next

    ' When the left wall is hidden, index 0 holds the right surface, so callers that read fixed
    ' indexes see the surfaces shifted.
    If prj.settings.flagProfileRenderLeftWall Then
      outputSurfList.Add(surfL)
    End If

    outputSurfList.Add(surfR)

    If thisSection.UseRightWall And prj.settings.flagProfileRenderRightWall Then
      Dim SurfR2 As New sPolylineType(layerName_Surfaces, "ByLayer")

      For Each sta As MODgraphs.Dpoint In thisSection.StagesR(indx).SurfaceR
        SurfR2.addVertex(New sVertexType(sta.X, sta.Y, 0))
      Next
      outputSurfList.Add(SurfR2)
    End If

    '' CALCULATE CUT-OFF RANGE for the viewport:
    Dim CutOffDist As Double = prj.settings.settingCutOffDistance
    Dim flagCutOffUsed As Boolean = prj.settings.flagCutOff
    Dim cutPline2add As New List(Of sPolylineType)

    '' A P P L Y    C U T T E R
    If flagCutOffUsed Then

      ' Only the first two surfaces are cut. After this block the result holds exactly those two
      ' trimmed polylines.
      For i As Integer = 0 To 1

        Dim surfCodedObj As sPolylineType = outputSurfList(i)
        Dim lstX As Double = surfCodedObj.vertex(surfCodedObj.vertex.Count - 1).x
        Dim cutVertX As Double

        If i = 0 Then
          ' The first surface is cut at its end minus the cut-off and keeps the last piece. The
          ' second is cut at its start plus the cut-off and keeps the first piece. A left surface
          ' ending at x = 10 with a cut-off of 3 keeps x from 7 to 10.
          cutVertX = lstX - CutOffDist
        Else
          cutVertX = surfCodedObj.vertex(0).x + CutOffDist
        End If

        ' The cutting line is vertical from y = -100 to 100. Surfaces outside that range are not
        ' crossed by it.
        Dim cutLine As New slineType(cutVertX, -100, cutVertX, 100, "0", "ByLayer")
        Dim splinePs As List(Of sPolylineType) = surfCodedObj.splitByLine(cutLine)

        Dim needPline As sPolylineType
        If i = 0 Then
          needPline = splinePs(splinePs.Count - 1)
        Else
          needPline = splinePs(0)
        End If

        needPline.maxVertex()
        cutPline2add.Add(needPline)

      Next

      outputSurfList = cutPline2add

    End If

    '' ASSIGN CUT SURF LINES TO DEFAULT ONES
    If flagCutOffUsed Then
      outputSurfList = cutPline2add
    End If

    '' E N D     O F    C U T T E R

    '' ____________________________
    '' B U I L D    BLOCK SURFACES
    '' ____________________________

    Dim offsetRADIUS As Double = prj.settings.baseTxtHt / 5

    ' Each returned polyline is also added to the project entities, so the caller does not add
    ' them again.
    For Each srf In outputSurfList
      blck.addPolyline(srf)
    Next

    Return outputSurfList

  End Function

#End Region

#Region "DRAW Functions: Static Layers"


  ''' <summary>
  ''' Draws a water line across each surface at the stage's water level, each with a water marker
  ''' (style 0) at its midpoint. The first surface uses the left level. The second uses wall 1's
  ''' level when the section has more than zero walls, otherwise the excavation-side level of wall
  ''' 0. A third surface reuses the left level.
  ''' </summary>
  Friend Function renderWaterLevels(blck As classEntitiesCollection, surfaces As List(Of sPolylineType), indx As Integer, textSize As Double) As List(Of sPolylineType)

    Dim tinyTextSize As Double = textSize * 0.6

    '' 1) Get info from thisSection:
    Dim waterL As Double = thisSection.Water(0, indx).Z
    Dim waterLexc As Double = thisSection.Water(0, indx).Zexc
    Dim waterR As Double
    Dim renderR As Boolean = False
    ' renderR only switches the second line from the excavation level to wall 1's level. Both
    ' cases draw a line.
    If thisSection.GetNumberOfWalls > 0 Then
      waterR = thisSection.Water(1, indx).Z
      renderR = True
    End If

    '' B A S E    L     S U R F A C E    W A T E R

    Dim xlstart As Double = surfaces(0).vertex(0).x
    Dim xlend As Double = surfaces(0).vertex(surfaces(0).maxVertex).x

    Dim slineL As New slineType(xlstart, waterL, xlend, waterL, layerName_Water, "ByLayer")
    blck.addLine(slineL)
    renderElevationMarker(blck, slineL.getMidPoint, tinyTextSize, 0, layerName_Water)

    '' R I G H T   W A T E R L E V E L
    Dim xrstart As Double = surfaces(1).vertex(0).x
    Dim xrend As Double = surfaces(1).vertex(surfaces(1).maxVertex).x

    If renderR = True Then
      Dim slineR1 As New slineType(xrstart, waterR, xrend, waterR, layerName_Water, "ByLayer")
      blck.addLine(slineR1)
      renderElevationMarker(blck, slineR1.getMidPoint, tinyTextSize, 0, layerName_Water)
    Else
      Dim slineR1 As New slineType(xrstart, waterLexc, xrend, waterLexc, layerName_Water, "ByLayer")
      blck.addLine(slineR1)
      renderElevationMarker(blck, slineR1.getMidPoint, tinyTextSize, 0, layerName_Water)
    End If

    '' R I G H T   W A L L
    If surfaces.Count = 3 Then
      Dim xLstart02 As Double = surfaces(2).vertex(0).x
      Dim xLend02 As Double = surfaces(2).vertex(surfaces(2).maxVertex).x

      Dim slineR2 As New slineType(xLstart02, waterL, xLend02, waterL, layerName_Water, "ByLayer")
      blck.addLine(slineR2)
      renderElevationMarker(blck, slineR2.getMidPoint, tinyTextSize, 0, layerName_Water)
    End If

  End Function
  ''' <summary>
  ''' Draws the boring as a column 17 text heights wide at insertPnt.x. Each layer is a solid
  ''' rectangle in its soil colour with the soil name in a borderless table. The boring name is
  ''' placed just above baseY, and layers are read from index 1 to Nlayers.
  ''' </summary>
  Friend Function renderBoring(blck As classEntitiesCollection, ByRef insertPnt As sVertexType, baseTxtHt As Double, indx As Integer) As sHatchType

    Dim B As MOD_BoringClass.Boring = arrayRefs.rBorings(thisSection.BoringIndex)

    Dim width As Double = 17 * baseTxtHt
    Dim pntX As sVertexType = New sVertexType(insertPnt.x, B.Z, 0)
    Dim result As Double = pntX.y

    '' Material heights
    Dim dH(B.Nlayers() + 1) As Double
    ' dH(i) is the thickness of layer i, its top minus the next top, and the last layer runs down
    ' to baseY. For tops 0, -3 and -7 with baseY -20 the thicknesses are 3, 4 and 13. The
    ' rectangles are drawn downward with height -dH.
    For i As Integer = 1 To B.Nlayers() - 1
      dH(i) = B.MyLayers(i).EL - B.MyLayers(i + 1).EL
    Next
    dH(B.Nlayers()) = B.MyLayers(B.Nlayers()).EL - baseY

    '' I T E R A T I O N S   for stratigraphy colors
    For i As Integer = 1 To B.Nlayers()

      Dim rect As sHatchType = blck.addFilledRectangle(pntX.x, B.MyLayers(i).EL, width, -dH(i), layerName_Walls)
      rect.isSolid = True
      rect.drawBoundary = True
      rect.textureScale = 0.7
      ' The soil RGB colour is matched to the nearest DXF colour index.
      rect.fillColor = getClosestDXFcolorByRGB(arrayRefs.rSoils(B.MyLayers(i).LayerIndx).Color)

      Dim T As New sTable(New sVertexType(pntX.x, B.MyLayers(i).EL, 0), baseTxtHt, width, 1, arrayRefs.rSoils(B.MyLayers(i).LayerIndx).Name, layerName_Dimensions, 7)
      T.drawLines = False
      T.clearBack = False

      blck.addTable(T)

    Next

    Dim LT As New sTextType(B.Name, pntX.x + width / 2, baseY + 1, baseTxtHt * 2, 0, "0", "ByLayer")
    LT.alignment = 10
    blck.addLabel(LT)

  End Function

#End Region

#Region "DRAW Functions: N O T A T I O N S & T A B L E S"

  ''' <summary>
  ''' Builds a two-column table with fixed label and value rows, adds it to blck and returns it so
  ''' the caller can move or style it.
  ''' </summary>
  Friend Function renderInfoTable(blck As classEntitiesCollection, ByRef insertPnt As sVertexType, txtHt As Double, totalWidth As Integer) As sTable
    '' 1) create new table
    Dim txtTable As New sTable(insertPnt, txtHt, totalWidth, 2, Nothing, layerName_Dimensions, 7)
    txtTable.backColor = 2
    txtTable.backAlpha = 150

    txtTable.addRow("Concrete code:", "EC2-German Annex/1.5")
    txtTable.addRow("Steel Code", "German Kati")
    txtTable.addRow("Non Linear", "Assumption: ESP")
    txtTable.addRow("Lorem Ipsum", "Test Values")
    txtTable.addRow("Some value", "11.2 km/h")
    txtTable.addRow("Warp Speed", "2.3")
    txtTable.addRow("Phasers", "Stun")

    '' 2) add geometrical entity to new table
    blck.addTable(txtTable)


    Return txtTable

  End Function

  ''' <summary>
  ''' Draws a vertical elevation ruler at insPnt.x from the section top + 1 down to baseY. It has a
  ''' tick at every whole elevation, longer ticks with labels every 5 units, and a rotated title at
  ''' mid-height. Any style outside 0 and 1 is treated as 0.
  ''' </summary>
  Friend Function renderElevationAxis(ByRef blck As classEntitiesCollection, ByRef insPnt As sVertexType, txtHt As Double, layerName As String, style As Integer)

    If style < 0 Or style > 1 Then
      style = 0
    End If
    Dim txtOffX As Double

    Dim beginY As Double = thisSection.ProjectInfo.Top + 1
    Dim finalY As Double = baseY

    Dim vertAxP As New sVertexType(insPnt.x, beginY, 0)
    Dim vertAxPF As New sVertexType(vertAxP.x, finalY, 0)
    Dim ln As New slineType(vertAxP, vertAxPF, layerName, "ByLayer")

    Dim elevAxW As Double = 2 * txtHt

    '' Create text 'Elevation'
    Dim Elevstring As String
    ' Unit system 1 labels the axis in feet, 2 in meters, and any other value gives the plain
    ' label.
    Select Case getUnitSystem()
      Case 1
        Elevstring = "Elevation (feet)"
      Case 2
        Elevstring = "Elevation (meters)"
      Case Else
        Elevstring = "Elevation"
    End Select

    Dim textLabel As sTextType

    Select Case style
      Case 0

        '' V E R T I C A L    L E F T E L E V A T I O N    R U L E R   S T Y L E   CASE  0
        txtOffX = -elevAxW * 0.15
        Dim offsAxL As slineType
        offsAxL = ln.calcOffset(txtOffX)

        blck.addLine(offsAxL)

        ' CInt rounds the end elevations to whole numbers and the loop walks downward. A top of
        ' 3.4 (start 4.4) and baseY -20.6 give ticks from 4 to -21. Multiples of 5, including
        ' negatives such as -5, get the long tick.
        For d As Integer = CInt(vertAxP.y) To CInt(vertAxPF.y) Step -1

          Dim lTick As Double
          If d Mod 5 = 0 Then
            '' IF MULTIPLE OF 5
            lTick = elevAxW
            ' Str adds a leading space to positive numbers. The label is placed half a text height
            ' left of the axis with alignment 11.
            Dim elText As New sTextType(Str(d), vertAxP.x - txtHt * 0.5, d - txtHt / 2, txtHt, 0, layerName, "ByLayer")
            elText.alignment = 11
            blck.addLabel(elText)
          Else
            lTick = elevAxW / 2
          End If

          Dim tick As New slineType(vertAxP.x, d, vertAxP.x + lTick, d, layerName, "ByLayer")
          blck.addLine(tick)

        Next

        '' L  A B  E  L      F O R        E L E V A T I O N
        textLabel = New sTextType(Elevstring, vertAxP.x - txtHt * 4, vertAxP.y + (baseY - beginY) / 2, txtHt, 90, layerName, "ByLayer")
        ' The title is rotated 90 degrees and centred between the top of the axis and baseY.
        textLabel.alignment = 10
        blck.addLabel(textLabel)

      Case 1

        '' V E R T I C A L    R I G H T E L E V A T I O N    R U L E R   S T Y L E   CASE  1
        txtOffX = elevAxW * 0.15

        Dim offsAxL As slineType
        offsAxL = ln.calcOffset(txtOffX)

        blck.addLine(offsAxL)

        For d As Integer = CInt(vertAxP.y) To CInt(vertAxPF.y) Step -1

          Dim lTick As Double
          If d Mod 5 = 0 Then
            '' IF MULTIPLE OF 5
            lTick = elevAxW
            Dim elText As New sTextType(Str(d), vertAxP.x + txtHt * 0.5, d - txtHt / 2, txtHt, 0, layerName, "ByLayer")
            blck.addLabel(elText)
          Else
            lTick = elevAxW / 2
          End If

          Dim tick As New slineType(vertAxP.x, d, vertAxP.x - lTick, d, layerName, "ByLayer")
          blck.addLine(tick)

        Next

        '' L  A B  E  L      F O R        E L E V A T I O N
        textLabel = New sTextType(Elevstring, vertAxP.x + txtHt * 4.5, vertAxP.y + (baseY - beginY) / 2, txtHt, 270, layerName, "ByLayer")
        textLabel.alignment = 10
        blck.addLabel(textLabel)

    End Select

  End Function

#End Region

#Region "DRAW Functions: G R O U N D"
  ''' <summary>
  ''' Builds one closed solid outline of all the soil. It goes up from baseY at the left, along the
  ''' left surface, across the left wall toe and along the right surface. Then it crosses the right
  ''' wall toe and follows the outer right surface when there is a right wall, and drops back to
  ''' baseY. It then cuts the outline at each layer boundary and adds one coloured hatch per piece.
  ''' </summary>
  Friend Function renderGround(blck As classEntitiesCollection, indx As Integer) As sHatchType

    '' C O O R D S   VERTICAL POINT @ depth
    Dim solidGround As New sHatchType(layerName_Ground, "ByLayer")
    solidGround.addVertex(New sVertexType(thisSection.Stages(indx).SurfaceL(0).X, baseY, 0))
    For Each sta As MODgraphs.Dpoint In thisSection.Stages(indx).SurfaceL
      solidGround.addVertex(New sVertexType(sta.X, sta.Y, 0))
    Next

    '' Advance to wall node and extend to WALL plane:
    solidGround.addVertex(New sVertexType(thisSection.Staging(0).MyWall.X, thisSection.Staging(0).MyWall.Top - thisSection.Staging(0).MyWall.L, 0))
    solidGround.addVertex(New sVertexType(thisSection.Staging(0).MyWall.X + thisSection.Staging(0).MyWall.W, thisSection.Staging(0).MyWall.Top - thisSection.Staging(0).MyWall.L, 0))

    For Each sta As MODgraphs.Dpoint In thisSection.Stages(indx).SurfaceR
      solidGround.addVertex(New sVertexType(sta.X, sta.Y, 0))
    Next

    If thisSection.UseRightWall Then

      solidGround.addVertex(New sVertexType(thisSection.Staging(1).MyWall.X, thisSection.Staging(1).MyWall.Top - thisSection.Staging(1).MyWall.L, 0))
      solidGround.addVertex(New sVertexType(thisSection.Staging(1).MyWall.X + thisSection.Staging(1).MyWall.W, thisSection.Staging(1).MyWall.Top - thisSection.Staging(1).MyWall.L, 0))

      '' RIGHT
      For Each sta As MODgraphs.Dpoint In thisSection.StagesR(indx).SurfaceR
        solidGround.addVertex(New sVertexType(sta.X, sta.Y, 0))
      Next
      solidGround.addVertex(New sVertexType(thisSection.StagesR(indx).SurfaceR(thisSection.StagesR(indx).SurfaceR.Length - 1).X, baseY, 0))
    Else
      ' Without a right wall the outline closes straight down from the end of the right surface to
      ' baseY.
      solidGround.addVertex(New sVertexType(thisSection.Stages(indx).SurfaceR(thisSection.Stages(indx).SurfaceR.Length - 1).X, baseY, 0))
    End If

    solidGround.closed = True
    solidGround.drawBoundary = False
    solidGround.isSolid = True

    Dim B As MOD_BoringClass.Boring = arrayRefs.rBorings(thisSection.BoringIndex)
    ' The whole outline starts in the colour of boring layer 0, and that colour is kept when there
    ' is only one layer.
    solidGround.fillColor = getClosestDXFcolorByRGB(arrayRefs.rSoils(B.MyLayers(0).LayerIndx).Color)
    solidGround.color = solidGround.fillColor


    '' I T E R A T I O N S   for stratigraphy colors
    Dim dxfList As New List(Of sPolylineType)
    dxfList.Add(solidGround)
    ' Each pass splits dxfList(0), the part below the last cut, with a horizontal line at the top
    ' of layer i + 1. The upper pieces get layer i's colour and are output at the start of the
    ' next pass, while piece 0 takes layer i + 1's colour and is split again.
    For i As Integer = 1 To B.Nlayers - 1
      For d As Integer = 1 To dxfList.Count - 1
        Dim Temp As sHatchType = New sHatchType(dxfList(d))
        Temp.fillColor = dxfList(d).color
        Temp.closed = True
        blck.addHatch(Temp)
      Next

      ' The split line runs only from x = -100 to 100.
      Dim line01 As New slineType(-100, B.MyLayers(i + 1).EL, 100, B.MyLayers(i + 1).EL, "0", "ByLayer")
      Dim basePline As sPolylineType = dxfList(0)
      dxfList.Clear()
      dxfList = basePline.splitByLine(line01)

      For d As Integer = 1 To dxfList.Count - 1
        dxfList(d).color = getClosestDXFcolorByRGB(arrayRefs.rSoils(B.MyLayers(i).LayerIndx).Color)
      Next
      dxfList(0).color = getClosestDXFcolorByRGB(arrayRefs.rSoils(B.MyLayers(i + 1).LayerIndx).Color)
    Next


    ' Outputs what remains after the last split: the lowest piece and any pieces from the final
    ' cut.
    For d As Integer = 0 To dxfList.Count - 1
      Dim Temp As sHatchType = New sHatchType(dxfList(d))
      Temp.fillColor = dxfList(d).color
      Temp.closed = True
      blck.addHatch(Temp)
    Next

    Return solidGround

  End Function

#End Region

#Region "DRAW Functions: Dimension Extra Components (Wall & Supports & Locks)"
  ''' <summary>
  ''' Draws each wall element whose side is shown, if it is active at this stage or inactive
  ''' elements are requested. Elements that became active in this stage are flagged so they can be
  ''' drawn differently.
  ''' </summary>
  Friend Function renderWallElements(prj As classProject, indx As Integer)

    If thisSection.WallElements IsNot Nothing Then
      For Each welem As MOD_WallElements.WallElement In thisSection.WallElements

        '' Only render element if side is activated:
        If (welem.WallIndex = 0 And prj.settings.flagProfileRenderLeftWall) Or (welem.WallIndex = 1 And prj.settings.flagProfileRenderRightWall) Then
          '' Only runs when IsActive is set to TRUE or user chooses to show inactives:
          If welem.IsActive(indx) Or prj.settings.flagRenderInactiveSupports Then

            Dim flagRJ As Boolean = False
            '' Flag elements activated in this stage:
            If indx > 0 AndAlso (welem.IsActive(indx - 1) = False And prj.settings.flagRenderJustActivated) Then
              flagRJ = True
            End If

            ' The wrapper uses this stage's wall property for the element together with the wall
            ' instance and result it belongs to.
            Dim eCodedWall As New encapWall(arrayRefs.rWallSections(welem.WallProperty(indx)), arrayRefs, welem.WallProperty(indx), welem, thisSection.MyWall(welem.WallIndex), thisSection.WallResult(welem.WallIndex))
            eCodedWall.render(prj.entities, Me, welem.IsActive(indx), flagRJ)

          End If
        End If
      Next
    End If

  End Function

  ''' <summary>
  ''' Gives each visible support its own block definition and block reference, and optionally a text
  ''' label. Blocks are named Support_ plus the list index, with _j added when just activated, and
  ''' placed on the active, inactive or just-activated layer. slSx advances for every support, shown
  ''' or not, so the name always matches the list position.
  ''' </summary>
  Friend Function renderSupports(prj As classProject, indx As Integer, ByVal cutOffDist As Double, LwallX As Double, RwallX As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
    Dim slSx As Integer = 0
    Dim txtHt As Double = prj.settings.baseTxtHt
    Dim wallRef As Integer
    Dim cutX As Double
    Dim cutAng As Double
    Dim flagInterferresWithLoadsCut As Boolean

    For Each cSup In supportsList

      Dim supPos As New sVertexType(cSup.thisSupport.X, cSup.thisSupport.Z, 0)

      '' Only runs when IsActive is set to TRUE or user chooses to show inactives:
      If prj.settings.flagRenderInactiveSupports Or cSup.isActive(indx) Then

        Dim flagJustActivated As Boolean = False
        If indx > 0 And Not cSup.isActive(indx - 1) And prj.settings.flagRenderJustActivated Then
          flagJustActivated = True
        End If

        '' Only render support if side is activated:
        If cSup.thisSupport.WallIndex = 0 And prj.settings.flagProfileRenderLeftWall Or (cSup.thisSupport.WallIndex = 1 And prj.settings.flagProfileRenderRightWall) Or cSup.thisSupport.WallIndex + cSup.thisSupport.WallIndexEnd = 1 Then

          Dim dimWalloffX As Double = 0
          Dim renderSSPD As Boolean = False
          ' wallRef is 2 when both walls are shown, 0 for the left wall only and 1 for the right
          ' only.
          wallRef = If(prj.settings.flagProfileRenderLeftWall And prj.settings.flagProfileRenderRightWall, 2, If(prj.settings.flagProfileRenderLeftWall, 0, 1))

          If cSup.thisSupport.Type = 1 Or cSup.thisSupport.Type = 3 Then

            If wallRef <> 2 Then
              If prj.settings.flagProfileRenderLeftWall Then
                ' For a single shown wall, dimWalloffX is the gap between the wall face and the
                ' start of the strut. It is subtracted from the cut-off passed to render, so the
                ' cut is measured from the wall. For example, a cut-off of 3 with a 0.5 gap gives
                ' 2.5.
                dimWalloffX = cSup.thisSupport.X - LwallX
              ElseIf prj.settings.flagProfileRenderRightWall Then
                dimWalloffX = RwallX - cSup.thisSupport.Lfree - cSup.thisSupport.X
              End If

              ' A spanning strut that belongs to the hidden wall is drawn with renderSSPD set.
              If cSup.thisSupport.WallIndex <> wallRef And cSup.thisSupport.WallIndex + cSup.thisSupport.WallIndexEnd = 1 Then
                renderSSPD = True
              End If
            End If

          End If

          Dim blck As New classEntitiesCollection
          Dim blckCsuf As String = ""

          '' Create Block for SUPPORT
          If flagJustActivated Then
            blckCsuf = "_j"
            blck.blockLayer = layerName_JustActive
          Else
            blckCsuf = ""
            If cSup.isActive(indx) Then
              blck.blockLayer = layerName_SupportActive
            Else
              blck.blockLayer = layerName_SupportInactive
            End If
          End If

          '' RENDER ACTUAL SUPPORT
          Dim blockName As String = "Support_" & slSx.ToString & blckCsuf
          ' render draws into blck and returns the reference to insert. If it returns Nothing,
          ' neither the block nor the label is added.
          Dim blkref As sBlockReference = cSup.render(blck, Me, indx, prj.settings.flagRenderJustActivated, cutOffDist - dimWalloffX, renderSSPD, P3)
          If blkref IsNot Nothing Then
            blkref.blockName = blockName
            prj.addBlockDefinition(blockName, blck)
            prj.entities.addBlockRef(blkref)


            '' ADD DESCRIPTIONS
            Dim supTextHt As Double = txtHt * 0.7
            Dim fontHt As Double = supTextHt * 2
            Dim labelRotation As Double = 0

            Dim suppHh As Double = cSup.getSupportHeight(Me) / 2

            '' Set label rotation on SUPPORT KIND:
            Dim anchorTest As Boolean = False

            '' Set DESCRIPTION STRING
            Dim dispanvalue As Double = cSup.thisSupport.S

            Dim labelTxt As String
            ' Type 3 supports, and supports with S = 1, are labelled by name only. Others append S
            ' with up to two decimals, so S = 2.5 gives "name/2.5".
            If dispanvalue = 1 Or cSup.thisSupport.Type = 3 Then
              labelTxt = cSup.getName(Me)
            Else
              labelTxt = String.Format(cSup.getName(Me) & "/{0:0.##}", dispanvalue)
            End If

            Dim locationX As sVertexType

            If cSup.thisSupport.Type = 0 Then

              Dim exLdef As Boolean = False
              Dim exLint As Boolean = False

              '' Set relative position of text if is below or above terrain:
              locationX = supPos.themA_deg(-cSup.thisSupport.Angle + 270, cSup.calcTiebackCutLength(cutOffDist, cutX, cutAng, flagInterferresWithLoadsCut, exLdef, exLint))

              ' For tiebacks the offset is flipped and lowered by two label heights, so the text
              ' goes to the other side of the line.
              suppHh = -suppHh - supTextHt * 2
              If dispanvalue = 1 Then
                labelTxt = cSup.getName(Me)
              Else
                labelTxt = String.Format(cSup.getName(Me) & "/{0:0.##}", dispanvalue)
              End If

              If cSup.thisSupport.Angle > 90 Then
                labelRotation = cSup.thisSupport.Angle - 180
                anchorTest = True
              Else
                labelRotation = cSup.thisSupport.Angle
              End If

            ElseIf cSup.thisSupport.Type = 2 Then

              If cSup.thisSupport.WallIndex = 1 Then
                anchorTest = True
              End If

              ' A Type 2 label goes at the cut-off distance measured along the member, capped at
              ' Lfree. A cut-off of 3 at 0 degrees gives 3, and an Lfree of 2 caps it at 2.
              Dim uselen = Math.Min(Math.Abs(cutOffDist / Math.Cos(Math.PI * cSup.thisSupport.Angle / 180)), cSup.thisSupport.Lfree)
              locationX = supPos.themA_deg(-cSup.thisSupport.Angle + 270, uselen)

              If cSup.thisSupport.Angle > 90 Then
                labelRotation = cSup.thisSupport.Angle + 180
                ' The half-height is divided by the absolute cosine of the angle, so the offset
                ' grows with inclination: at 60 degrees it doubles.
                suppHh = suppHh / Math.Abs(Math.Cos(Math.PI * cSup.thisSupport.Angle / 180))

                If wallRef <> 2 Then
                  anchorTest = True
                End If
              Else
                labelRotation = cSup.thisSupport.Angle
                suppHh = suppHh / Math.Abs(Math.Cos(Math.PI * cSup.thisSupport.Angle / 180))

                If wallRef <> 2 Then
                  anchorTest = False
                End If

              End If

            ElseIf cSup.thisSupport.Type = 1 Or cSup.thisSupport.Type = 3 Then

              ' Type 1 and 3 labels sit on the support's level: at the cut line, capped at Lfree,
              ' from the shown wall face, or at the support position plus twice the label height
              ' when both walls are shown.
              If wallRef = 0 Then
                anchorTest = True
                locationX = New sVertexType(LwallX + Math.Min(cutOffDist, cSup.thisSupport.Lfree), supPos.y, 0)
              ElseIf wallRef = 1 Then
                locationX = New sVertexType(RwallX - Math.Min(cutOffDist, cSup.thisSupport.Lfree), supPos.y, 0)
              Else
                locationX = New sVertexType(supPos.x + fontHt, supPos.y, 0)
              End If

            Else
              If cSup.thisSupport.WallIndex = 1 Then
                anchorTest = True
              End If

              ' Other support types are labelled at the support position, right-aligned when they
              ' belong to wall 1.
              locationX = supPos.clone

            End If

            ' The label is lifted by half the support height plus half its own height.
            Dim labelOffsetX As Double = suppHh + supTextHt / 2

            If prj.settings.settingShowSupportLabels Then
              Dim L As New sTextType(labelTxt, locationX.x, locationX.y + labelOffsetX, supTextHt, labelRotation, layerName_SupportActive, "ByLayer")
              If anchorTest = True Then
                L.alignment = 11
              End If
              prj.entities.addLabel(L)
            End If

          End If

        End If
      End If
      slSx = slSx + 1

    Next

  End Function

  ''' <summary>
  ''' Adds one elevation marker as two simple blocks. The first holds the horizontal line, a
  ''' triangle or a tick, and the signed level text. The second holds the water symbol lines, or
  ''' nothing for non-water styles. The style number selects colour, water symbol, flip and triangle
  ''' as listed in the ELEVMARKERSTYLE constants.
  ''' </summary>
  Friend Function renderElevationMarker(ByRef blck As classEntitiesCollection, insertionPnt As sVertexType, txtHt As Double, style As Integer, layerName As String)

    Dim useColor As Boolean = False
    Dim useWaterSymbol As Boolean = False
    Dim useFlipMkr As Boolean = False
    Dim useTriang As Boolean = True

    Select Case style
      Case 1
        useColor = True
        useWaterSymbol = True
        useFlipMkr = True

      Case 0
        useColor = True
        useWaterSymbol = True

      Case 3
        useFlipMkr = True

      Case 5
        useFlipMkr = True
        useTriang = False
      Case 4
        useTriang = False

    End Select

    Dim BlockEMK As New sSimpleBlock(layerName, "ByLayer")

    ' All marker parts scale with the text height. The legs are 2.5 text heights long.
    Dim legH As Double = txtHt * 2.5

    Dim ipnt As New sVertexType(insertionPnt.x, insertionPnt.y, 0)
    ' The two lower triangle corners are taken with themA_deg at -45 and 45 degrees and the leg
    ' length from the insertion point.
    Dim botR As sVertexType = ipnt.themA_deg(-45, legH)
    Dim botL As sVertexType = ipnt.themA_deg(45, legH)

    '' Create horizontal line
    Dim HterisLine As slineType
    ' The horizontal line extends 3.5 text heights past the triangle on the side where the text
    ' goes.
    If useFlipMkr Then
      HterisLine = New slineType(botR.x - txtHt * 3.5, insertionPnt.y, botL.x, insertionPnt.y, "0", "ByLayer")
    Else
      HterisLine = New slineType(botR.x, insertionPnt.y, botL.x + txtHt * 3.5, insertionPnt.y, "0", "ByLayer")
    End If

    BlockEMK.addEntity(HterisLine, False)

    '' Create vertical RTS line
    If useTriang = False Then
      Dim VrtsLine = New slineType(insertionPnt.x, insertionPnt.y - txtHt / 2, insertionPnt.x, insertionPnt.y + txtHt / 2, "0", "ByLayer")
      BlockEMK.addEntity(VrtsLine, False)
    End If

    '' Define triang
    If useTriang = True Then
      Dim trtriang As New sPolylineType()
      trtriang.addVertex(ipnt)
      trtriang.addVertex(botR)
      trtriang.addVertex(botL)
      trtriang.closed = True

      If useColor Then

        ' The triangle is hatched only for coloured styles, and the water styles set fill colour
        ' 4. The outline polyline is added in every triangle style.
        Dim HatchTringl As New sHatchType(trtriang)
        If useWaterSymbol Then
          HatchTringl.fillColor = 4
        End If

        HatchTringl.drawBoundary = True
        BlockEMK.addEntity(HatchTringl, False)
      End If

      BlockEMK.addEntity(trtriang, False)

    End If

    ' The level is rounded to two decimals and always signed. -3.456 gives " -3.46", 2 gives "
    ' +2.00", and zero uses the positive section, giving " +0.00".
    Dim textL As New sTextType(String.Format(" {0:'+'0.00;'-'0.00}", Math.Round(insertionPnt.y, 2)), ipnt.x + txtHt, ipnt.y + txtHt * 0.3, txtHt, 0, "0", "ByLayer")

    If useFlipMkr Then
      ' Flipped markers move the text 1.5 text heights left of the point with alignment 11.
      textL.insertP.x = ipnt.x - txtHt * 1.5
      textL.alignment = 11
    End If

    BlockEMK.addEntity(textL, False)

    blck.addSimpleBlock(BlockEMK)

    '' NOW ADD SIMPLE BLOCK
    Dim BlockSymbolEMK As New sSimpleBlock(layerName, "ByLayer")

    ' The water symbol is three shrinking lines below the point, at a third, two thirds and the
    ' full leg height. Their half-widths are 0.7, 0.46 and 0.23 of the leg, so text height 1 gives
    ' half-widths of 1.75, 1.16 and 0.58.
    If useWaterSymbol Then

      Dim multiplier As Double = legH * 0.7

      BlockSymbolEMK.addEntity(New slineType(ipnt.x - multiplier, ipnt.y - legH * 0.33, ipnt.x + multiplier, ipnt.y - legH * 0.33, "0", "ByLayer"), False)
      BlockSymbolEMK.addEntity(New slineType(ipnt.x - multiplier * 0.66, ipnt.y - legH * 0.66, ipnt.x + multiplier * 0.66, ipnt.y - legH * 0.66, "0", "ByLayer"), False)
      BlockSymbolEMK.addEntity(New slineType(ipnt.x - multiplier * 0.33, ipnt.y - legH, ipnt.x + multiplier * 0.33, ipnt.y - legH, "0", "ByLayer"), False)

    End If

    ' The symbol block is added for every style, even when it holds no lines.
    blck.addSimpleBlock(BlockSymbolEMK)


  End Function

  Friend Function getMaxIndex() As Integer
    ' Returns the section's Nstages value.
    getMaxIndex = thisSection.Nstages
  End Function

  Friend Function setCurrentStageIndex(index As Integer) As Boolean
    ' Stores the index and reports True. No range check is made.
    currentStageIndex = index
    setCurrentStageIndex = True
  End Function

  Friend Function convDX() As Double
    Return thisSection.ProjectInfo.ConvDX
  End Function

  Friend Function convDXtoBig(m As Double) As Double
    ' Scales a value by the project's ConvDX. With ConvDX = 1000, 0.6 becomes 600, and
    ' convDXtoSmall reverses it.
    Return m * thisSection.ProjectInfo.ConvDX
  End Function

  Friend Function convDXtoSmall(m As Double) As Double
    Return m / thisSection.ProjectInfo.ConvDX
  End Function

  Friend Function getUnitSystem() As Integer
    ' The codes read by renderElevationAxis: 1 labels in feet and 2 in meters.
    Return thisSection.ProjectInfo.UnitSystem
  End Function

#End Region

#End Region

End Class

End Namespace
