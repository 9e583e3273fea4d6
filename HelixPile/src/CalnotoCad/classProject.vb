' Builds CAD drawings of the current section for four view types (side, top, profile, pressure)
' and lays them out for DXF export. render is the main path: it replaces the entity collection,
' reapplies font and text settings, loads or restores layers, works out column spacing and row
' height from the section extents and an optional DXF template, then draws one stage or every
' stage in a grid. Layout viewports are added last. The settings object is the shared state that
' render, applySettings, setDefaultFont and getWallsToDraw all read.
Imports HelixPile.CalnotoCad
Imports HelixToolsRDR
Namespace CalnotoCad
Friend Class classProject
    Inherits baseClassProject





    ''' <summary>
    ''' Values compared against viewType and the setViewType argument of render.
    ''' </summary>
    Friend Const VIEW_TYPE_SIDE As Integer = 0
    Friend Const VIEW_TYPE_TOP As Integer = 1
    Friend Const VIEW_TYPE_PROFILE As Integer = 2
    Friend Const VIEW_TYPE_PRESSURE As Integer = 3

    ''' <summary>
    ''' Set by importDeepXproject; getParentDirectory reads through it, so the import must happen
    ''' first.
    ''' </summary>
    Friend deepXlink As deepXprojectClass
    Friend currentSectionIndex As Integer

    Friend settings As New classProjectSettings
    ''' <summary>
    ''' Read by render for pressure views: any width beyond settingCutOffDistance becomes the extra
    ''' column spacing shiftH.
    ''' </summary>
    Friend renderedDiagramsWidth As Double = 0
    ''' <summary>
    ''' Holds the view type of the last render call, assigned partway through render.
    ''' </summary>
    Friend viewType As Integer = 0

    ''' <summary>
    ''' Every project starts with one viewport named "exportViewport", filled and with color 6.
    ''' </summary>
    Sub New(_name As String)
        MyBase.New
        name = _name
        Dim defExportVP = New sViewport("exportViewport")
        defExportVP.color = 6
        defExportVP.displayFilled = True
        addViewport(defExportVP)
    End Sub


    ''' <summary>
    ''' The parameter shadows the settings field; callers in this file pass the field itself. Must
    ''' run after entities is replaced, because a new collection starts with its own defaults.
    ''' </summary>
    Friend Sub applySettings(ByRef settings As classProjectSettings)
        entities.settingDimensionTextInline = settings.settingDimensionTextInline
        entities.settingVertTextAlwaysHorizontal = settings.settingVertTextAlwaysHorizontal
        entities.settingVertTextAutoRotate = settings.settingVertTextAutoRotate
    End Sub

    Friend Function getCurrentSection()

        Return Nothing

    End Function

    ''' <summary>
    ''' Always returns 0.
    ''' </summary>
    Friend Function getMaxSectionIndex() As Integer

        Return 0


    End Function


    ''' <summary>
    ''' Each call creates a new object and replaces deepXlink.
    ''' </summary>
    Friend Function importDeepXproject(ByRef globalArrays As globalArrayReferenceClass) As deepXprojectClass

        deepXlink = New deepXprojectClass(globalArrays)
        Return deepXlink

    End Function

    ''' <summary>
    ''' Selects the section, then reapplies that section's own stored stage index through
    ''' setCurrentSectionStage.
    ''' </summary>
    Friend Function setCurrentSection(index As Integer) As Boolean
        currentSectionIndex = index
        Me.setCurrentSectionStage(getCurrentSection.currentStageIndex)
    End Function

    Friend Function setCurrentSectionStage(index As Integer) As Boolean
        getCurrentSection.currentStageIndex = index
    End Function


    Friend Function getParentDirectory() As String
        Return deepXlink.refs.rParentDirectory
    End Function


    ''' <summary>
    ''' Keeps settings and the entity collection on the same font; render calls it after creating a
    ''' new collection.
    ''' </summary>
    Friend Function setDefaultFont(fontFamilyName As String)
        settings.settingDefaultFontFamily = fontFamilyName
        entities.defaultFontFamily = fontFamilyName
    End Function


    ''' <summary>
    ''' Returns 2 only when both walls are flagged and 1 when only the right wall is. A left wall on
    ''' its own gives 0, the same as no walls.
    ''' </summary>
    Friend Function getWallsToDraw() As Integer

        If settings.flagProfileRenderLeftWall And settings.flagProfileRenderRightWall Then
            Return 2
        ElseIf settings.flagProfileRenderRightWall Then
            Return 1
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Returns the sentinel "\\not found\\" when the file is missing; render passes its result to
    ''' File.Exists, which is false for that text.
    ''' </summary>
    Friend Function getFilenameInFolder(ByVal name As String, ByVal specialfolderName As String, ByVal extension As String) As String

        Dim filename As String = " " & TemporaryFilesDirectory & specialfolderName & "\" & name & extension

        If System.IO.File.Exists(filename) Then
            Return filename
        End If

        Return "\\not found\\"

    End Function

    ''' <summary>
    ''' Only "dxftemplates" (matched case-insensitively) is handled; any other folder name returns
    ''' an empty list.
    ''' </summary>
    Friend Function getDirList(folderName As String, onlySetupItems As Boolean) As List(Of String)

        Dim rDir As String = " "

        Dim res As New List(Of String)

        Select Case folderName.ToLower

            Case Is = "dxftemplates"

                'Build file list

                Dim fDir As String = rDir & TemporaryFilesDirectory & "DXFtemplates"

                ' Creates the folder if it is missing, so GetFiles has a directory to read on
                ' first use.
                System.IO.Directory.CreateDirectory(fDir)

                Dim files() As String = System.IO.Directory.GetFiles(fDir, "*.dxf")

                For i As Integer = 0 To files.Length - 1

                    If onlySetupItems Then

                        If System.IO.File.Exists(files(i) & ".xml") Then
                            res.Add(files(i))
                        End If

                    Else

                        res.Add(files(i))

                    End If

                Next

        End Select

        Return res

    End Function

    ''' <summary>
    ''' Order matters: the base drawing goes first, then blocks, linear dimensions and angular
    ''' dimensions, each painted over the previous.
    ''' </summary>
    Public Overrides Sub draw(ByRef surf As System.Drawing.Graphics)
        MyBase.draw(surf)
        entities.drawSimpleBlocks(surf, prState)
        entities.drawLinearDimensions(surf, prState)
        entities.drawAngularDimensions(surf, prState)

    End Sub

    Friend Function render(setViewType As Integer, keepLayers As Boolean) As Boolean


        ' The test uses setViewType, since viewType still holds the previous call's value until it
        ' is assigned further down.
        If setViewType = 3 Then
            ' Runs before the entity collection is replaced, so anything it adds to entities is
            ' discarded by the new collection created below.
            getCurrentSection.renderPressuresView(Me, 0)
        End If

        ' Kept before entities is replaced so keepLayers can put the old layer table back.
        Dim savedLayers As Microsoft.VisualBasic.Collection = entities.layers


        entities = New classEntitiesCollection
        applySettings(settings)

        If settings.settingFlagUseCustomFont Then
            entities.addPrivateFont(ParentDirectory & "TXTdata\DxfRes\ARCHITEC.ttf")
        Else
            setDefaultFont(settings.settingDefaultFontFamily)
        End If

        blockDefinitions.Clear()

        If keepLayers Then
            entities.layers = savedLayers
        Else

            ' Layer definitions are chosen by the project name; any unlisted name uses the default
            ' file.
            Select Case name
                Case Is = "dxfViewTop"
                    initLayersFromFile(entities, ParentDirectory & "TXTdata\DxfRes\LAYERDEF\LAYERDEF_TOP.txt")
                Case Is = "dxfViewProfile"
                    initLayersFromFile(entities, ParentDirectory & "TXTdata\DxfRes\LAYERDEF\LAYERDEF_PROFILE.txt")
                Case Is = "dxfViewPressure"
                    initLayersFromFile(entities, ParentDirectory & "TXTdata\DxfRes\LAYERDEF\LAYERDEF_PRESSURES.txt")
                Case Else
                    initLayersFromFile(entities, ParentDirectory & "TXTdata\DxfRes\LAYERDEF\LAYERDEF_default.txt")
            End Select


        End If

        viewType = setViewType

        Dim x1 As Double = getCurrentSection.thisSection.ProjectInfo.Top + 1.5
        Dim baseTxtHt As Double = settings.baseTxtHt
        Dim y1 As Double = getCurrentSection.thisSection.ProjectInfo.Bottom - x1
        Dim x2 As Double = getCurrentSection.thisSection.ProjectInfo.Right - getCurrentSection.thisSection.ProjectInfo.Left
        Dim y2 As Double = y1 * 1.1
        ' Default column spacing. For the side view it is overwritten below with the section width
        ' plus 40 text heights.
        Dim cutOffDist As Double = settings.settingCutOffDistance * 2 + 3 * baseTxtHt * 5 + baseTxtHt * 5 + baseTxtHt * 20
        Dim useTemplate As Boolean = settings.settingUseTemplate

        resetViewports()

        Dim templateWidth As Double
        Dim templateHeight As Double

        Dim tmpTemplateSettings As New templateSettings

        If settings.settingUseTemplate Then

            ' Template settings live in "<name>.dxf.xml" next to the DXF, as getDirList expects.
            Dim templateABS As String = getFilenameInFolder(settings.settingTemplateName, "DXFtemplates", ".dxf.xml")

            Dim tmpTemplate As New templateSettings


            'Hay que pasar todos los valores a las unidades del proyecto
            'El proyecto siempre dibuja en mm. para la exportación a DXF se transformT
            'La transformación se hace por el factor

            Dim factor As Double = 1

            If System.IO.File.Exists(templateABS) Then

                tmpTemplateSettings = tmpTemplate.importFromXML(templateABS)

                'Buscamo los parámetros de trasnformación

                Dim txHt As Double = settings.baseTxtHt
                Dim sc As Double = settings.scaleToBaseTextHtFactor

                ' Example: baseTxtHt 2.5 and scaleToBaseTextHtFactor 2.5 give 1000, so a metric
                ' template viewport 0.4 wide becomes 0.4 / 1000 * 1000 = 0.4 drawing units.
                Dim factorEscala As Double = settings.baseTxtHt * 1000 / settings.scaleToBaseTextHtFactor

                Select Case tmpTemplateSettings.creationUnits
                    Case Is = units.metric
                        factor = 1000
                        If GeneralInfo.UnitSystem = 1 Then factor *= ft_m 'project in Us units

                    Case Is = units.imperial
                        factor = 12
                        If GeneralInfo.UnitSystem = 2 Then factor *= 3.2808399 'project in metric units

                End Select

                templateWidth = tmpTemplateSettings.viewportWidth / factor * factorEscala
                templateHeight = tmpTemplateSettings.viewportHeight / factor * factorEscala

            Else

                ' Only this local copy is cleared. It is used later solely to decide the
                ' per-layout vertical shift.
                useTemplate = False

            End If

        End If

        Dim renderAllStages As Boolean
        Dim numColumns As Integer
        Dim shiftH As Double
        Dim numRows As Integer
        Dim shiftV As Double


        Select Case viewType

            Case Is = VIEW_TYPE_SIDE
                renderAllStages = settings.settingDsRenderAllStages
                numColumns = settings.settingDsColumns

                cutOffDist = getCurrentSection.thisSection.ProjectInfo.Right - getCurrentSection.thisSection.ProjectInfo.Left + baseTxtHt * 40

            Case Is = VIEW_TYPE_TOP
                renderAllStages = False

            Case Is = VIEW_TYPE_PROFILE
                renderAllStages = settings.settingProfileRenderAllStages
                numColumns = settings.settingProfileColumns

            Case Is = VIEW_TYPE_PRESSURE
                renderAllStages = settings.settingPressureRenderAllStages
                numColumns = settings.settingPressureColumns

                ' Pressure columns grow by the diagram width beyond the cut-off distance, never by
                ' a negative amount.
                shiftH = Math.Max(renderedDiagramsWidth - settings.settingCutOffDistance, 0)

        End Select

        Dim nCols As Integer

        If settings.settingUseTemplate Then
            ' For a single image or a single viewport, the cell is enlarged to at least the
            ' template size, and the columns come from the settings.
            If settings.settingSingleViewport Or renderAllStages = False Then

                y2 = Math.Min(y2, -templateHeight)
                cutOffDist = Math.Max(cutOffDist, templateWidth)
                nCols = numColumns

            Else

                ' -y2 is used as the row height, so y2 is a negative step. Example: templateHeight
                ' 500 and y2 -120 give 4 rows, and shiftV = 500 - 480 = 20 of leftover space.
                numRows = templateHeight \ -y2

                shiftV = templateHeight - numRows * Math.Abs(y2)

                If numRows = 0 Then numRows = 1


                ' Example: templateWidth 800 and a cell 250 wide give 3 columns. A template
                ' narrower than one cell still gets 1 column.
                numColumns = templateWidth \ (cutOffDist + shiftH)

                If numColumns = 0 Then numColumns = 1

                nCols = 1


            End If
        End If

        ' With a single stage, only the current stage is drawn, at its natural position, and the
        ' grid loop is skipped.
        If renderAllStages = False Then

            Select Case viewType

                Case Is = VIEW_TYPE_SIDE
                    Me.getCurrentSection.render(Me, getCurrentSection.currentStageIndex)

                Case Is = VIEW_TYPE_TOP
                    Me.getCurrentSection.renderTopView(Me, Me.getCurrentSection, settings.settingNumElementsWallView)

                Case Is = VIEW_TYPE_PROFILE
                    Me.getCurrentSection.renderProfile(Me, getCurrentSection.currentStageIndex)

                Case Is = VIEW_TYPE_PRESSURE
                    Me.getCurrentSection.renderPressuresView(Me, getCurrentSection.currentStageIndex)

            End Select
            GoTo skipLayouts

        End If

        'draw a header label
        Dim nCol As Integer = numColumns - (getCurrentSection.thisSection.GetNumberOfStages + 1) Mod numColumns

        Dim numPlantsToDraw As Integer = getCurrentSection.thisSection.GetNumberOfStages

        Dim plantsByRow As Integer = numPlantsToDraw \ numColumns

        Dim plantsByLayoutViewport = numColumns * numRows


        For ct As Integer = numPlantsToDraw To 0 Step -1


            Dim hFactor As Integer
            Dim vFactor As Integer

            If nCol < numColumns Then
                hFactor = 1

                vFactor = 0

            Else

                hFactor = -(numColumns - 1)
                vFactor = 1
                nCol = 0

                If Not settings.settingSingleViewport And useTemplate Then
                    ' When a layout's worth of drawings has been placed, the existing drawings are
                    ' also lowered by the leftover template height, so each block of rows lines up
                    ' with a template.
                    If (ct + 1) Mod plantsByLayoutViewport = 0 Then
                        entities.moveAll(0, -shiftV, 0)
                    End If
                End If

            End If

            'base point
            Dim px As Double
            Dim py As Double

            Select Case viewType

                Case Is = VIEW_TYPE_SIDE
                    entities.moveAll(cutOffDist * hFactor, y2 * vFactor, 0)
                    getCurrentSection.render(Me, ct)
                    px = getCurrentSection.thisSection.ProjectInfo.Left
                    py = getCurrentSection.thisSection.ProjectInfo.Top

                Case Is = VIEW_TYPE_PROFILE
                    entities.moveAll(cutOffDist * hFactor, y2 * vFactor, 0)
                    getCurrentSection.renderProfile(Me, ct)
                    ' The profile and pressure base points start at minus the cut-off distance and
                    ' move to the right wall's X when that wall is drawn.
                    px = -settings.settingCutOffDistance
                    If settings.flagProfileRenderRightWall Then px = px + getCurrentSection.thisSection.MyWall(1).X
                    py = getCurrentSection.thisSection.ProjectInfo.Top

                Case Is = VIEW_TYPE_PRESSURE
                    entities.moveAll((cutOffDist + shiftH) * hFactor, y2 * vFactor, 0)
                    getCurrentSection.renderPressuresView(Me, ct)
                    px = -settings.settingCutOffDistance
                    If settings.flagProfileRenderRightWall Then px = px + getCurrentSection.thisSection.MyWall(1).X
                    py = getCurrentSection.thisSection.ProjectInfo.Top

            End Select

            Dim stgName As String = getCurrentSection.thisSection.Stages(ct).Name

            ' The label is added before the next shift, so it moves with its drawing and sits at
            ' the section's top-left.
            Dim headerLabel As New sTextType(stgName, px, py, baseTxtHt * 4, 0, "0", "ByLayer")

            entities.addLabel(headerLabel)

            nCol += 1

        Next

skipLayouts:

        If settings.settingDrawViewports And settings.settingUseTemplate Then

            Dim xShift As Double

            Dim yShift As Double

            Select Case viewType

                Case Is = VIEW_TYPE_SIDE
                    ' Centers the section width x2 inside a cell cutOffDist wide, and the section
                    ' height inside -y2.
                    xShift = getCurrentSection.thisSection.ProjectInfo.Left - (cutOffDist - x2) / 2
                    yShift = x1 - (-y2 - y1) / 2

                Case Is = VIEW_TYPE_PROFILE
                    xShift = -settings.settingCutOffDistance - (cutOffDist - settings.settingCutOffDistance * 2) / 2
                    If settings.flagProfileRenderRightWall Then
                        xShift = xShift + getCurrentSection.thisSection.MyWall(1).X
                    End If
                    yShift = x1 - (-y2 - y1) / 2


                Case Is = VIEW_TYPE_PRESSURE
                    xShift = -settings.settingCutOffDistance + shiftH - (cutOffDist + shiftH - settings.settingCutOffDistance * 2) / 2
                    If settings.flagProfileRenderRightWall Then
                        xShift = xShift + (getCurrentSection.thisSection.MyWall(1).X + shiftH)
                    End If
                    yShift = x1 - (-y2 - y1) / 2
            End Select

            Dim vpCol As Integer = 0
            Dim nRow As Integer = 0
            Dim vHeight As Double = 0


            Dim nvp As Integer = 1
            ' Row step for viewports: y2 or the negative template height, whichever is lower.
            Dim maxRef As Double = Math.Min(y2, -templateHeight)

            Dim totPlants As Integer = getCurrentSection.thisSection.GetNumberOfStages

            Dim oPyLayout As Double

            If Not settings.settingSingleViewport Then
                ' The first viewport starts at the bottom row of a layout block, offset by half
                ' the leftover height.
                oPyLayout = (numRows - 1) * y2 - shiftV / 2
                If numRows <> 0 Then

                    ' Example: 11 stages with 3 columns and 4 rows gives 0, so the loop below adds
                    ' one viewport before exiting.
                    totPlants = totPlants \ (numColumns * numRows)

                Else

                    totPlants = 1

                End If

            End If

            If renderAllStages Then

                For ct As Integer = getCurrentSection.thisSection.GetNumberOfStages To 0 Step -1
                    Dim vp1 As New sViewport("layout_" & nvp)

                    If viewType = VIEW_TYPE_PRESSURE And Not settings.settingSingleViewport Then

                        If settings.flagProfileRenderRightWall Then

                            vp1.setViewportByPointAndSize(New sVertexType(xShift + shiftH * (vpCol + 0.5) - cutOffDist, oPyLayout + vHeight + yShift, 0), templateWidth, templateHeight)

                        Else

                            vp1.setViewportByPointAndSize(New sVertexType(-cutOffDist + xShift + shiftH * (vpCol + 1) + (cutOffDist * numColumns - templateWidth) / 2, oPyLayout + vHeight + yShift, 0), templateWidth, templateHeight)

                        End If

                    Else

                        vp1.setViewportByPointAndSize(New sVertexType(cutOffDist * vpCol + xShift + shiftH * (vpCol - 1), oPyLayout + vHeight + yShift, 0), templateWidth, templateHeight)

                    End If




                    vp1.color = 6
                    vp1.displayFilled = True
                    vp1.exportableAsLayout = True
                    vp1.displayName = True

                    viewports.Add(vp1.name, vp1)

                    vpCol += 1
                    ' In the multi-layout template case nCols is 1, so each new viewport drops one
                    ' maxRef step.
                    If vpCol >= nCols Then
                        vpCol = 0
                        nRow += 1
                        vHeight = maxRef * nRow
                    End If


                    ' The loop stops once totPlants + 1 viewports exist, even when stages remain.
                    If nvp > totPlants Then Exit For

                    nvp += 1

                Next

            Else

                Dim vp1 As New sViewport("layout_" & nvp)
                ' Without a template grid, a single viewport covers one cell of size cutOffDist by
                ' -y2, centered on the section the same way as the side view.
                vp1.setViewportByPointAndSize(New sVertexType(cutOffDist * vpCol + getCurrentSection.thisSection.ProjectInfo.Left - (cutOffDist - x2) / 2, y2 * nRow + x1 - (-y2 - y1) / 2, 0), cutOffDist, -y2)
                vp1.color = 6
                vp1.displayFilled = True
                vp1.exportableAsLayout = True
                vp1.displayName = True
                viewports.Add(vp1.name, vp1)

            End If

        End If


    End Function



End Class

End Namespace
