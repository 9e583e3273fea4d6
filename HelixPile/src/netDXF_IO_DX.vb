''' <summary>
''' Exports a project to a DXF file, optionally dressing it with a title-block template before the
''' model geometry is written. When the settings ask for a template and its XML description is
''' found, the template's blocks are copied in. One paper layout is then built or reused for each
''' viewport marked exportable, and each gets a paper viewport onto the model, optional scale and
''' sheet-counter labels, and copies of the template's paper-space entities. Finally exportToDoc
''' writes the model geometry, the model view is centred on the project bounding box, and the file
''' is saved, with any save error shown in a message box.
''' </summary>
Class netDXF_IO_DX : Inherits CalnotoCad.netDXF_IO

    Sub New()

    End Sub

    Public Overrides Sub export(ByVal pr As CalnotoCad.classProject, ByVal fname As String, ByVal baseTxtHt As Double)

        Dim dxf As New netDxf.DxfDocument()
        dxf.Viewport.ShowGrid = False

        ' Project geometry is written into this layout by exportToDoc, after any template layouts
        ' have been built.
        Dim modelLayoutName As String = "Model"

        ' Example: settings.baseTxtHt 0.25 and scaleToBaseTextHtFactor 5 give 1000 * 0.25 / 5 =
        ' 50. The value comes from pr.settings, not from the baseTxtHt argument, which only
        ' reaches exportToDoc.
        Dim SCALE_FACTOR As Double = 1000 * pr.settings.baseTxtHt / pr.settings.scaleToBaseTextHtFactor  'if 50 then textsize 5 = 5mm at 1:50 

        ' se utilizzato template
        If pr.settings.settingUseTemplate Then
            ' The drawing and its description share the template name and folder and differ only
            ' in extension. Only the description's lookup is tested below, so the .dxf must sit
            ' beside it for Load to succeed.
            Dim tempFile As String = pr.getFilenameInFolder(pr.settings.settingTemplateName, "DXFtemplates", ".dxf")
            Dim templFileInfo As String = pr.getFilenameInFolder(pr.settings.settingTemplateName, "DXFtemplates", ".dxf.xml")
            ' se trovato template info
            If templFileInfo <> "\\not found\\" Then
                Dim dxfTempl As netDxf.DxfDocument = netDxf.DxfDocument.Load(tempFile)
                Dim ts As HelixPile.CalnotoCad.templateSettings = (New HelixPile.CalnotoCad.templateSettings()).importFromXML(templFileInfo)
                ' A description with an empty name counts as unusable, and the whole template step
                ' is skipped.
                If ts.name <> "" Then
                    Dim tempLayoutNAME = ts.layoutUsed

                    Try
                        ' If the layout named in the description is absent, the error is swallowed
                        ' and the template keeps its current active layout, whose entities are the
                        ' ones copied below.
                        dxfTempl.ActiveLayout = tempLayoutNAME
                    Catch ex As Exception
                    End Try

                    Dim attrib As netDxf.Entities.AttributeDefinition
                    For Each attrib In dxfTempl.AttributeDefinitions
                    Next

                    ' import all blocks
                    For Each bl As netDxf.Blocks.Block In dxfTempl.Blocks
                        ' Names starting with "*" are reserved or anonymous DXF blocks, such as
                        ' the model and paper space blocks, so only named blocks are cloned. A
                        ' clone or add that throws is ignored.
                        If Left(bl.Name, 1) <> "*" Then
                            Try
                                Dim blDest As netDxf.Blocks.Block = bl.Clone
                                dxf.Blocks.Add(blDest)
                            Catch ex As Exception

                            End Try

                        End If
                    Next

                    ' Snapshot of the objects in the template's active layout; these are replayed
                    ' into every exported layout further down.
                    Dim layoutEntityCAD As List(Of netDxf.DxfObject) = dxfTempl.Layouts.GetReferences(dxfTempl.ActiveLayout)

                    Dim rescale As Double = ts.paperToRealRatio
                    ' Worked numbers: cm templates give 1000; inch templates give 12, or CInt(12 *
                    ' 3.2808399) = CInt(39.37) = 39 when the project is SI. Any other unit leaves
                    ' 1.
                    Dim dxfUnitFactor As Integer = 1
                    If ts.creationUnits = CalnotoCad.unitSets.cm Then
                        dxfUnitFactor = 1000
                        If MOD_3D_Project.GeneralInfo.UnitSystem = UnitsSystemTypes.imperial Then
                            dxfUnitFactor = CInt(dxfUnitFactor * ft_m)
                        End If
                    ElseIf ts.creationUnits = CalnotoCad.unitSets.inch Then
                        dxfUnitFactor = 12
                        If MOD_3D_Project.GeneralInfo.UnitSystem = UnitsSystemTypes.SI Then
                            dxfUnitFactor = CInt(dxfUnitFactor * 3.2808399)
                        End If
                    End If

                    ' Template use to set plot settings : get viewport sizes
                    ' from template - devide by unitScale = 1000 or 12 (inches)
                    Dim vpWidth As Double = ts.viewportWidth / dxfUnitFactor * SCALE_FACTOR
                    ' Example: a viewport of 500 template units in a cm template with SCALE_FACTOR
                    ' 50 gives 500 / 1000 * 50 = 25 model units seen through each paper viewport.
                    Dim vpHeight As Double = ts.viewportHeight / dxfUnitFactor * SCALE_FACTOR

                    'paper settings from templ
                    Dim paperWidth As Double
                    Dim paperHeight As Double
                    Dim marginX As Double
                    Dim marginY As Double
                    Dim pUnits As Integer
                    ' Inch templates have paper size and margins multiplied by 25.4 and paper
                    ' units set to inches. Other templates pass the values through unchanged and
                    ' use millimetres.
                    If ts.creationUnits = CalnotoCad.unitSets.inch Then
                        paperWidth = ts.paperWidth * 25.4
                        paperHeight = ts.paperHeight * 25.4
                        marginX = ts.paperMarginX * 25.4
                        marginY = ts.paperMarginY * 25.4
                        pUnits = netDxf.Objects.PlotPaperUnits.Inches
                    Else
                        paperWidth = ts.paperWidth
                        paperHeight = ts.paperHeight
                        marginX = ts.paperMarginX
                        marginY = ts.paperMarginY
                        pUnits = netDxf.Objects.PlotPaperUnits.Millimeters
                    End If

                    ' do layouts
                    Dim plotS As New netDxf.Objects.PlotSettings() ' create plot settings

                    ' One PlotSettings instance is built here and assigned to every layout created
                    ' in the loop below. The paper vector takes the height first and the width
                    ' second.
                    plotS.PaperSize = New netDxf.Vector2(paperHeight, paperWidth)
                    plotS.LeftMargin = marginX
                    plotS.RightMargin = marginX
                    plotS.BottomMargin = marginY
                    plotS.TopMargin = marginY
                    plotS.PaperUnits = pUnits
                    plotS.PaperSizeName = "BRIRELOR_Custom"
                    ' A first pass counts the exportable viewports so the page counter can print
                    ' the total. layoutNr is incremented before each exported sheet, so numbering
                    ' starts at 1.
                    Dim layoutNr As Integer = 0
                    Dim layoutTotal As Integer = 0
                    For Each layCount As KeyValuePair(Of String, CalnotoCad.sViewport) In pr.viewports
                        If layCount.Value.exportableAsLayout Then layoutTotal = layoutTotal + 1
                    Next
                    For Each lay As KeyValuePair(Of String, CalnotoCad.sViewport) In pr.viewports

                        Dim vp As CalnotoCad.sViewport = lay.Value

                        If vp.exportableAsLayout Then
                            layoutNr = layoutNr + 1

                            Try

                                ' Reuses a layout already named after the viewport. When
                                ' activation throws, the catch creates the layout with the
                                ' template plot settings and activates it, so every entity added
                                ' afterwards lands in that layout.
                                dxf.ActiveLayout = vp.name
                            Catch ex As Exception
                                ' build layout whit size from template

                                Dim layout = New netDxf.Objects.Layout(vp.name)
                                layout.PlotSettings = plotS
                                ' set the view port paper size as in template file
                                layout.Viewport.ViewHeight = ts.paperHeight
                                layout.Viewport.ViewCenter = New netDxf.Vector2(ts.paperWidth / 2, ts.paperHeight / 2)
                                dxf.Layouts.Add(layout)
                                dxf.ActiveLayout = layout.Name

                            End Try
                            'paper viewport
                            Dim vpp As New netDxf.Entities.Viewport()

                            Dim viewpHeight As Double = vpHeight / rescale
                            Dim viewpWidth As Double = vpWidth / rescale ' cm vppwidth = 50 / 0.5 (rescalor = 2) =100 cm = 1m = 39"
                            ' The paper-side size stays in template units, divided only by
                            ' rescale. The box is placed by its lower-left corner from the
                            ' description, hence the half-size offsets to get its centre.
                            vpp.Width = ts.viewportWidth / rescale ' inches
                            vpp.Height = ts.viewportHeight / rescale ' inches
                            vpp.Center = New netDxf.Vector3(ts.viewportLeft + (vpp.Width / 2), ts.viewportBottom + (vpp.Height / 2), 0)
                            ' The model view is anchored so its lower-left corner falls on
                            ' vp.origin and it extends by the scaled width and height.
                            vpp.ViewCenter = New netDxf.Vector2(vp.origin.x + viewpWidth / 2, vp.origin.y + viewpHeight / 2)
                            vpp.ViewHeight = viewpHeight * 1 ' inches
                            dxf.AddEntity(vpp)

                            If ts.labelScaleUse Then  '  costant type label scale xls 1:2

                                Dim valpha1 As New netDxf.Vector2(ts.labelScalePosX, ts.labelScalePosY)
                                ' SCALE_FACTOR is formatted with no decimals, so 50 prints "Scale
                                ' 1:50" and 49.6 rounds up to the same text.
                                Dim labelVal As String = String.Format("Scale 1:{0:0}", SCALE_FACTOR)
                                ' The label position is taken straight from the description, while
                                ' the font size is divided by rescale like the viewport sizes.
                                Dim txtalpha1 As New netDxf.Entities.Text(labelVal, valpha1, ts.labelScaleFontSize / rescale)
                                dxf.AddEntity(txtalpha1)
                            End If


                            If ts.labelPageCounterUse Then

                                Dim valpha1 As New netDxf.Vector2(ts.labelPageCounterPosX, ts.labelPageCounterPosY)
                                ' Example: with 4 exportable viewports the third exported sheet
                                ' reads "Sheet 3 of 4".
                                Dim labelVal As String = String.Format("Sheet {0:0} of {1:0}", layoutNr, layoutTotal)
                                Dim txtalpha1 As New netDxf.Entities.Text(labelVal, valpha1, ts.labelPageCounterFontSize / rescale)
                                dxf.AddEntity(txtalpha1)
                            End If

                            ' add template EE in layouts  -------------------------
                            For Each ee As netDxf.DxfObject In layoutEntityCAD



                                ' Block references are rebuilt against the block of the same name
                                ' cloned into the output earlier, and only the insertion point is
                                ' carried over. References whose block was not copied are dropped.
                                If TypeOf (ee) Is netDxf.Entities.Insert Then

                                    Dim blRef As netDxf.Entities.Insert = ee
                                    Dim bcCAD As netDxf.Blocks.Block = dxf.Blocks(blRef.Block.Name)

                                    If Not bcCAD Is Nothing Then
                                        ' Create the block position
                                        Dim pointvInserted As New netDxf.Vector3(blRef.Position.X, blRef.Position.Y, blRef.Position.Z)
                                        ' Create the insert entity
                                        Dim insertCAD As New netDxf.Entities.Insert(bcCAD, pointvInserted)
                                        ' Add the insert entity to the lyaout
                                        dxf.AddEntity(insertCAD)
                                    End If

                                ElseIf Not TypeOf (ee) Is netDxf.Entities.Viewport Then
                                    ' altri generici tipi....

                                    Try
                                        ' Template viewports are skipped because each layout
                                        ' already got its own above. Anything else is cloned, and
                                        ' entities that fail to cast or clone are silently left
                                        ' out.
                                        Dim eeClone As netDxf.Entities.EntityObject = CType(ee, netDxf.Entities.EntityObject).Clone

                                        dxf.AddEntity(eeClone)
                                    Catch ex As Exception

                                    End Try

                                End If ' not a VP


                            Next  '   layoutEntityCAD
                        End If
                    Next

                End If
            End If
        End If

        ' Model geometry is written only after the layouts exist, and the baseTxtHt argument is
        ' used only here.
        exportToDoc(pr, dxf, modelLayoutName, baseTxtHt)

        ' Centre of the project bounding box: Left plus half the Width and Top plus half the
        ' Height give the middle whichever way the Y axis runs.
        Dim br As RectangleF = pr.entities.getBoundBox
        Dim centX As Double = br.Left + br.Width / 2
        Dim centY As Double = br.Top + br.Height / 2

        ' The model-space view is zoomed so the full bounding-box height fits.
        dxf.Viewport.ViewHeight = pr.entities.getBoundBox.Height
        dxf.Viewport.ViewCenter = New netDxf.Vector2(centX, centY)


        Try
            ' Save errors are reported in a message box and not rethrown, so callers are not told
            ' whether the file was written.
            dxf.Save(fname, False)
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation, "Problem exporting")
        End Try

    End Sub

End Class
