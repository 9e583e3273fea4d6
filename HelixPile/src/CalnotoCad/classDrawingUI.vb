' Drives a picture-box drawing view for a parent classProject. init builds a six-row context menu
' table and routes each chosen command through contextMenuHandler to zooming, the layer panel, a
' CLI command, bitmap or DXF export, or a DXF-polyline-to-clipboard routine. updateStatusBar turns
' mouse positions into drawing coordinates through draw_transform and reads entity counts from the
' same project. contextMenuHandler relies on contextMenuMan, which init creates and initNoMenu
' does not. globalArrayReferenceClass gathers many project arrays and lists into one object, which
' deepXprojectClass then holds.
Imports DeepExLinkCsharp

Imports CalnotoCadAPI

Namespace CalnotoCad
Class classDrawingUI
    Inherits baseclassDrawingUI
    Friend ParentDir As String
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Stores the project and folder before creating the CLI, which receives both the project and
    ''' this drawing UI.
    ''' </summary>
    Public Sub New(pr As classProject, ref_ParentDir As String)
        parentProject = pr
        ParentDir = ref_ParentDir
        CLI = New classCLI(pr, Me)
    End Sub

    'CONTROLLING VARIABLE
    Friend statusLabel As System.Windows.Forms.ToolStripStatusLabel

    Friend Overrides Sub init(picBox As PictureBox)
        MyBase.init(picBox)
        contextMenuMan = New classContextMenuManager

        ' The table is sized to hold exactly the six rows filled below, so adding a menu entry
        ' means raising rowCount or the next index goes out of range.
        Dim rowCount As Integer = 6
        Dim colCount As Integer = 4
        Dim ar = New String(rowCount - 1, colCount - 1) {}

        'label, command name, default, status
        ar(0, 0) = "Zoom to drawing"
        ar(0, 1) = "ZOOM_DXF"
        ar(0, 2) = "ON"
        ar(0, 3) = "ENABLED"

        ar(1, 0) = "Layers"
        ar(1, 1) = "LAYERS"
        ar(1, 2) = "OFF"
        ar(1, 3) = "ENABLED"


        ar(2, 0) = "Set Export Viewport"
        ar(2, 1) = "SET_EXPORT_VP"
        ar(2, 2) = "OFF"
        ar(2, 3) = "ENABLED"

        ar(3, 0) = "Export Image"
        ar(3, 1) = "EXPORT_IMAGE"
        ar(3, 2) = "OFF"
        ar(3, 3) = "ENABLED"

        ar(4, 0) = "Export DXF"
        ar(4, 1) = "EXPORT_DXF"
        ar(4, 2) = "ON"
        ar(4, 3) = "ENABLED"

        ar(5, 0) = "Import DXF poly to clipboard"
        ar(5, 1) = "POLYCLIP"
        ar(5, 2) = "OFF"
        ar(5, 3) = "ENABLED"

        ' The lambda lets the menu manager call back into the overridable handler, which reads the
        ' picked command from contextMenuMan.
        Dim handler As System.Action = Sub() contextMenuHandler()
        contextMenuMan.initContextMenu(handler, ar)

        ' With scale 1 and no offset, a screen pixel equals one drawing unit until the view is
        ' zoomed.
        draw_transform.scale = 1


    End Sub

    ''' <summary>
    ''' Same base setup and scale as init, but this method does not create contextMenuMan or a menu
    ''' table.
    ''' </summary>
    Friend Overloads Sub initNoMenu(picBox As PictureBox)
        MyBase.init(picBox)
        draw_transform.scale = 1
    End Sub
    Friend Overrides Sub contextMenuHandler()
        ' The strings match column 1 of the init table; an unmatched command does nothing.
        Select Case contextMenuMan.getMenuCommand

            Case "ZOOM_DXF"
                ' Fits the view to the project's drawing bounds, then redraws.
                zoomToExtend(getProject.getDrawingBoundBox, 10)
                updateView()

            Case "LAYERS"

                toggleLayerPanel()

            Case "SET_EXPORT_VP"
                ' Hands control to the CLI created in the constructor with command code 1000.
                CLI.initCommand(1000)

            Case "EXPORT_IMAGE"
                Dim saveFileDialog = New SaveFileDialog()
                saveFileDialog.Filter = "PNG (*.png)|*.png|JPG (*.jpg)|*.jpg|All Files (*.*)|*.*"

                If saveFileDialog.ShowDialog(picBoxRef) = DialogResult.OK Then
                    Dim outFile = saveFileDialog.FileName
                    ' The export viewport is looked up by its fixed name in the project.
                    Dim exportViewport = getProject.getViewportByName("exportViewport")

                    'the size in which the file will be exported
                    Dim outputPx_X = 3000
                    ' Output is always 3000 by 2000 pixels, a 3:2 ratio, whatever the on-screen
                    ' size.
                    Dim outputPx_Y = 2000
                    getProject.exportViewportAsBitmap(outFile, exportViewport, outputPx_X, outputPx_Y)
                End If

            Case "EXPORT_DXF"
                'if filename is nothing a savename will be asked for 
                exportDXF()

            Case "POLYCLIP"
                ' Reads a DXF file and turns its polylines into Visual Basic Case blocks of vertex
                ' data placed on the clipboard.
                Dim ofd = New OpenFileDialog()
                ofd.Filter = "DXF (*.dxf)|*.dxf"
                If ofd.ShowDialog(picBoxRef) = DialogResult.OK Then
                    Dim outFile = ofd.FileName
                    Dim polyLinesStr As String = ""
                    If IO.File.Exists(outFile) Then
                        Dim doc = netDxf.DxfDocument.Load(outFile)
                        ' If loading yields Nothing, the clipboard is left unchanged.
                        If doc IsNot Nothing Then
                            Dim io = New netDXF_IO_DX
                            Dim newEntities = New classEntitiesCollection()
                            ' Entities from the Model layout go into a fresh collection, so the
                            ' project's own entities are untouched.
                            io.importEntities(newEntities, doc, "Model")

                            For Each it In newEntities.polylines

                                ' Each polyline opens a Case labelled with its layer name, for
                                ' example Case "WALL" followed by ptArray = {.
                                polyLinesStr += "            Case " & Chr(34) & it.layer & Chr(34) & Environment.NewLine & "                ptArray = {" & Environment.NewLine

                                Dim counterStr = 1

                                For Each v In it.vertex
                                    ' Each vertex becomes index, x, y, bulge to three decimals
                                    ' with a trailing comma; a first vertex at (2, 3.5) with bulge
                                    ' 0 gives "1, 2.000, 3.500, 0.000,". After the loop the last
                                    ' three characters, the final comma and the two-character
                                    ' Windows newline, are cut so the list can close with a brace.
                                    Dim coord = String.Format("{0}, {1:0.000}, {2:0.000}, {3:0.000},", counterStr, v.x, v.y, v.bulge)
                                    polyLinesStr += "                           " & coord & Environment.NewLine

                                    counterStr += 1
                                Next

                                'removing the last comma from the prev entry
                                polyLinesStr = Left(polyLinesStr, polyLinesStr.Length - 3) & Environment.NewLine & "                }" & Environment.NewLine & Environment.NewLine

                            Next

                            'clipboard
                            System.Windows.Forms.Clipboard.SetText(polyLinesStr)
                        End If
                    Else
                        ' A missing file gives a beep, and the clipboard gets the error text
                        ' instead of code.
                        Beep()
                        System.Windows.Forms.Clipboard.SetText("Problem Loading: " & outFile)
                    End If
                End If


        End Select

    End Sub


    Friend Function getProject() As classProject
        Return parentProject
    End Function
    ''' <summary>
    ''' With a file name the dialog and the open prompt are both skipped; with none, the user picks
    ''' the path.
    ''' </summary>
    Friend Sub exportDXF(Optional fname As String = Nothing)
        Dim saveFileDialog = New SaveFileDialog()
        saveFileDialog.Filter = "DXF Files (*.dxf)|*.dxf|All Files (*.*)|*.*"
        saveFileDialog.Title = "Export points to DXF file"
        saveFileDialog.OverwritePrompt = True

        ' A file name given by the caller is written without the save dialog.
        If Not String.IsNullOrEmpty(fname) OrElse saveFileDialog.ShowDialog(picBoxRef) = DialogResult.OK Then
            Dim outFile = If(String.IsNullOrEmpty(fname), saveFileDialog.FileName, fname)
            Dim dxfExport = New netDXF_IO_DX()

            ' Label text height comes from the project's baseTxtHt setting.
            dxfExport.export(getProject, outFile, getProject.settings.baseTxtHt)

            If String.IsNullOrEmpty(fname) AndAlso MsgBox("Do you want to open the exported file?", MsgBoxStyle.YesNo, "Open DXF") = MsgBoxResult.Yes Then
                Try
                    ' Opens the file with the shell's handler; any exception is swallowed, so a
                    ' failed open leaves the written file as it is.
                    System.Diagnostics.Process.Start(outFile)


                Catch ex As Exception

                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Screen to drawing uses x = (e.X - dx) / scale and y = (dy - e.Y) / scale, flipping Y because
    ''' screen Y grows downward; e = (250, 100), dx 50, dy 300, scale 2 gives (100, 100).
    ''' </summary>
    Friend Overrides Sub updateStatusBar(sender As Object, e As MouseEventArgs)
        If Not IsNothing(statusLabel) Then
            statusLabel.Text = e.X.ToString & "  , " & e.Y.ToString & "  , ( " &
                                ((e.X - draw_transform.dx) / draw_transform.scale).ToString & " , " &
                                ((-e.Y + draw_transform.dy) / draw_transform.scale).ToString & " ) scale:" & draw_transform.scale.ToString &
                                " trans->" & draw_transform.dx.ToString & " , " & draw_transform.dy.ToString
            ' This assignment replaces the text set just above, adding the current stage index and
            ' the project's entity counts.
            statusLabel.Text = String.Format("Coords: {0:0.00},{1:0.00} - ", (e.X - draw_transform.dx) / draw_transform.scale, (-e.Y + draw_transform.dy) / draw_transform.scale) &
                               String.Format("[Screen: {0:0.0},{1:0.0}] - ", e.X, e.Y) &
                               String.Format(" Current Stage: {0} - ", getProject.getCurrentSection.currentStageIndex) &
                                String.Format("Lines: {0}, Polylines: {1}, Texts: {2}, Hatches: {3}, Block Refs: {4}", parentProject.entities.lines.Count, parentProject.entities.polylines.Count, parentProject.entities.labels.Count, parentProject.entities.hatches.Count, parentProject.entities.blockRefs.Count)
        End If
    End Sub
    ''' <summary>
    ''' Until this is called statusLabel is Nothing and updateStatusBar writes nothing.
    ''' </summary>
    Friend Overloads Sub setStatusLabel(_statusLabel As System.Windows.Forms.ToolStripStatusLabel)
        statusLabel = _statusLabel
    End Sub



End Class
''' <summary>
''' Bundles project arrays and lists into one object; the fields hold the same instances the caller
''' passes, except borings.
''' </summary>
Class globalArrayReferenceClass
    Friend rTiebacks() As Tieback
    Friend rStruts() As Strut
    Friend rSlabs() As ConcreteSection
    ''' <summary>
    ''' Both initial values are replaced by the constructor's assignments.
    ''' </summary>
    Friend rSprings() As Spring = New Spring(0) {}
    Friend rDesignSections() As DesignSection
    Friend rWaleSections As List(Of WaleSection) = New List(Of WaleSection)

    'Soil
    Friend rWallSections() As Wall
    Friend rTimberLaggingSections() As TimberLagging
    Friend rConcreteLaggingSections() As ConcreteLagging
    Friend rBorings As List(Of Boring) = New List(Of Boring)
    Friend rSoils As List(Of Soil) = New List(Of Soil)
    Friend rHydraulicStruts As List(Of HydraulicStrut)
    Friend rTimberStruts As List(Of TimberSection)
    Friend rDrawResultSettings() As DataSeriesSettings
    Friend rHydraulicWaleSections As List(Of HydraulicWale)
    Friend rDrState As classDrawingUI
    Friend rParentDirectory As String

    ''' <summary>
    ''' ByRef only affects the call itself; the fields keep the objects passed at construction, so a
    ''' caller later reassigning its variable is not seen here.
    ''' </summary>
    Public Sub New(ByRef ref_DrawingUI As classDrawingUI, ByRef ref_DesignSection() As DesignSection, ByRef ref_Tiebacks() As Tieback, ByRef ref_Struts() As Strut, ByRef ref_Slabs() As ConcreteSection, ByRef ref_Springs() As Spring, ByRef ref_WaleSections As List(Of WaleSection), ByRef ref_WallSections() As Wall, ByRef ref_TimberLaggingSections() As TimberLagging, ByRef ref_ConcreteLaggingSections() As ConcreteLagging, ByRef ref_Borings As List(Of Boring), ByRef ref_Soils As List(Of Soil), ByRef ref_HydraulicStruts As List(Of HydraulicStrut), ByRef ref_DrawResultSettings() As DataSeriesSettings, ByRef ref_ParentDirectory As String, ByRef ref_TimberStruts As List(Of TimberSection))
        rDrState = ref_DrawingUI
        rDesignSections = ref_DesignSection
        rTiebacks = ref_Tiebacks
        rStruts = ref_Struts
        rSlabs = ref_Slabs
        rSprings = ref_Springs
        rWaleSections = ref_WaleSections
        rWallSections = ref_WallSections
        rTimberLaggingSections = ref_TimberLaggingSections
        rConcreteLaggingSections = ref_ConcreteLaggingSections
        ' Borings are copied into this object's own list, so later adds or removes in the caller's
        ' list do not show up in rBorings.
        rBorings.AddRange(ref_Borings)
        rSoils = ref_Soils
        rHydraulicStruts = ref_HydraulicStruts
        rDrawResultSettings = ref_DrawResultSettings
        rParentDirectory = ref_ParentDirectory
        rTimberStruts = ref_TimberStruts
    End Sub

End Class
''' <summary>
''' Holds a reference bundle so one object carries access to all the project arrays.
''' </summary>
Class deepXprojectClass
    Friend refs As globalArrayReferenceClass

    Public Sub New(ByRef paramArrays As globalArrayReferenceClass)
        refs = paramArrays

    End Sub

End Class

End Namespace
