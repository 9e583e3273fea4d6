' Resolves which drawn object of a design section lies under the mouse, writes a description of it
' to status bar panel 4, and reacts to the current click flags by opening an editor form or a
' context menu. Detection runs as a fixed cascade: surface points first, then piles, load groups
' and trapezoid loads, footings, line loads, surcharges, and finally layer lines, slope surfaces,
' pore pressure lines, water and borings. Later matches overwrite the status text of earlier ones,
' and a GoTo to ENDOBJ ends the cascade early after some edits and menus. The shared flags
' UserDoubleClick, ButtonIsLeft and ButtonIsRight are read throughout and cleared at the end,
' while UpdateGenTreeNow collects edits so the parent form is repainted once.
Imports Clipper2Lib
Imports DeepEx
Imports DeepEx.Combinatorics
Imports DeepEx.Combinatorics.Variations
Imports DeepEx.Windows.Forms
Imports DevExpress.XtraRpt.Commands
Imports GMap.NET
Imports GMap.NET.Internals
Imports GMap.NET.WindowsForms
Imports HelixPile.FRM_SLS
Imports MathNet.Numerics.RootFinding
Imports netDxf.Header
Imports SoftFORMS.VB.Security
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Linq.Expressions
Imports System.Math
Imports System.Runtime.InteropServices.ComTypes
Imports System.Text.Json.Nodes
Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Button
Imports Triangle.Primitives

Partial Public Class FormMainNew
    Inherits UserControl

    ''' <summary>
    ''' Both parameters are ByRef; nDESmodel is only read here, and SelectedItemChanged is handed to
    ''' each detection call. The design section whose objects are hit-tested (Par) can differ from
    ''' nDESmodel, but the stage index always comes from nDESmodel.
    ''' </summary>
    Public Sub DetectMouseIsOver(ByRef nDESmodel As Integer, ByRef SelectedItemChanged As Boolean)
        ' Status text built by the detection cascade; each later match overwrites it, so the last
        ' object matched is what the status bar shows.
        Dim Text As String = ""
        'Get Stage to check
        Dim nstage As Integer
        Dim Li As Integer
        Dim MyDes As Integer = nDESmodel
        ' Objects are tested on the parent design section. Example: section 3 whose parent is 1
        ' and which is not calculated tests section 1; a negative parent, or a calculated section
        ' 3, tests section 3 itself.
        Dim Par As Integer = MOD_DesignSection.GetMyDSparent(Project3D.DesignSections, MyDes)
        ' Line and point indices are filled by DetectSurfaceLineAndPointPixel and read only after
        ' it returns True; element 0 names the line, and a negative point entry means the line
        ' itself was hit rather than one of its vertices.
        Dim LIL() As Integer
        Dim PIL() As Integer
        If Par < 0 Then
            Par = nDESmodel
        End If

        If Project3D.DesignSections(nDESmodel).IsCalculated = True Then
            Par = nDESmodel
        End If
        Dim ntype As Integer
        nstage = Project3D.DesignSections(nDESmodel).StageCur
        ' Passed unchanged, as False, to the pile editor opened on a pile double click.
        Dim OPPM As Boolean = False
        ' A pending click reset clears the stored click index and redraws before hit testing
        ' starts.
        If ResetClicks = True Then
            ClickIs = -1
            ResetClicks = False
            DrawBuffered()
        End If
        Try
            ' While zooming nothing is hit-tested, and the status panel is set to the empty text.
            If UserIsZooming = False Then
                ' A surface point has priority: when one is hit, every other check in this method
                ' is skipped.
                ntype = MOD_NewDrawingFunctions.DetectStagePointLpixel(Project3D.DesignSections(Par).Stages(nstage), MouseCur.X, MouseCur.Y, SelectedItemChanged)
                If ntype >= 0 Then 'Is over the surface
                    Text = "Surface point L:" & ntype
                Else
                    ' Pile supports are tested next; the returned index selects the support in
                    ' PileSupports.
                    ntype = MOD_NewDrawingFunctions.DetectHelicalSupportPixel(Project3D.DesignSections(Par).PileSupports, MouseCur.X, MouseCur.Y, SelectedItemChanged)
                    If ntype >= 0 Then 'Is over a helical plie
                        If Project3D.DesignSections(Par).PileSupports(ntype).IsHelical Then
                            ' Helical piles show the name of their anchor, looked up in
                            ' HelicalAnchors by the pile's own index.
                            Text = HelicalAnchors(Project3D.DesignSections(Par).PileSupports(ntype).MyPile.Index).Name
                            Text = "Helical pile " & ntype & ": " & Text
                        Else
                            Text = "Pile " & ntype
                        End If
                        Try
                            ' Adds the stage's reaction and the reaction per unit S. Example in
                            ' unit system 1: Fx = 12.36 and S = 4 give "R= 12.4 k = 3.09 klf".
                            ' Other unit systems add nothing, and any failure here leaves the text
                            ' without the reaction part.
                            Select Case Project3D.DesignSections(Par).MyInfo.UnitSystem
                                Case 1
                                    Text &= " R= " & Round(Project3D.DesignSections(Par).PileSupports(ntype).MyRes.Fx(nstage), 1) & " k = " & Round(Project3D.DesignSections(Par).PileSupports(ntype).MyRes.Fx(nstage) / Project3D.DesignSections(Par).PileSupports(ntype).MyPile.S, 2) & " klf"
                                Case 2
                                    Text &= " R= " & Round(Project3D.DesignSections(Par).PileSupports(ntype).MyRes.Fx(nstage), 1) & " kN = " & Round(Project3D.DesignSections(Par).PileSupports(ntype).MyRes.Fx(nstage) / Project3D.DesignSections(Par).PileSupports(ntype).MyPile.S, 2) & " kN/m"
                            End Select
                        Catch ex As Exception

                        End Try
                        ' A right click stores the pile index for the support menu before showing
                        ' it at the cursor.
                        If ButtonIsRight = True Then
                            CurrentSupport = ntype
                            SupportMenu.Show(Me, MouseCur)
                        End If
                        ' Clearing UserDoubleClick consumes the double click, so the footing, line
                        ' load and surcharge checks that still run afterwards do not also open
                        ' their editors for the same click.
                        If UserDoubleClick = True And ButtonIsLeft = True Then
                            Dim frm As FRM_HelicalPileSupport = New FRM_HelicalPileSupport(ntype, Project3D.DesignSections(Par).StageCur, Par, OPPM)
                            UpdateGenTreeNow = True
                            UserDoubleClick = False
                        End If
                    Else
                        'get load compression
                        Try
                            ' Only reached when no pile was hit. A hit shows the stage's total
                            ' compression of that support's load group; -1 and other negative
                            ' results leave the text as it was.
                            ntype = MOD_NewDrawingFunctions.DetectLoadGroupPixel(Project3D.DesignSections(Par).PileSupports, MouseCur.X, MouseCur.Y, SelectedItemChanged)
                            Select Case ntype
                                Case -1

                                Case Is >= 0
                                    Text = "Compression " & Round(Project3D.DesignSections(Par).PileSupports(ntype).MyLoads.TotalLoadZcomp(nstage), 2) & " " & GeneralInfo.UnitF
                                    If UserDoubleClick = True And ButtonIsLeft = True Then
                                        Dim frmloadgroup As New FRM_LoadGroup(Project3D.DesignSections(Par).PileSupports(ntype).MyLoads, nstage)
                                        UpdateGenTreeNow = True
                                        UserDoubleClick = False
                                    End If
                            End Select

                        Catch ex As Exception

                        End Try

                        Dim L As Integer
                        ' This reads PileSupports(0), so it needs at least one pile support. With
                        ' none the combinations are skipped, and the checks below still run.
                        Try
                        ' Each trapezoid load combination of the first support is tested on its
                        ' own, and the inner Try keeps one failing combination from stopping the
                        ' rest. A hit matters only on a left double click; it sets no status text.
                        For L = 0 To Project3D.DesignSections(Par).PileSupports(0).myLoadsTrap.Combinations.Count - 1
                            Try
                                ntype = MOD_NewDrawingFunctions.DetectLoadGroupTrapPixel(Project3D.DesignSections(Par).PileSupports(0).myLoadsTrap.Combinations(L), MouseCur.X, MouseCur.Y, SelectedItemChanged)
                                Select Case ntype
                                    Case Is >= 0
                                        If UserDoubleClick = True And ButtonIsLeft = True Then
                                            ' This editor is shown with ShowDialog and receives
                                            ' the whole trapezoid load set together with the stage
                                            ' count rather than a single combination.
                                            Dim frmloadtrap As New FRM_TrapezoidLoadInput(Project3D.DesignSections(nSectionCur).PileSupports(0).myLoadsTrap, Project3D.DesignSections(nSectionCur).Nstages)
                                            frmloadtrap.ShowDialog()
                                            UpdateGenTreeNow = True
                                            UserDoubleClick = False
                                        End If
                                End Select
                            Catch ex As Exception

                            End Try
                        Next
                        Catch ex As Exception
                        End Try
                        End If

                    ' Footing and pile cap checks run only in analysis mode 1, and run whether or
                    ' not a pile was hit above.
                    If Project3D.DesignSections(Par).DaldaDexanalysisMode = 1 Then
                        Try
                            ntype = MOD_NewDrawingFunctions.DetectPileCapPixel(Project3D.DesignSections(Par).Footings, MouseCur.X, MouseCur.Y, SelectedItemChanged)
                            Select Case ntype
                                Case Is >= 0
                                    If UserDoubleClick = True And ButtonIsLeft = True Then
                                        Dim nn As New FRM_Footing(-1, ntype, 0, nstage, False, 0, 0, 0, Par)
                                        UpdateGenTreeNow = True
                                        UserDoubleClick = False
                                    End If
                            End Select

                        Catch ex As Exception

                        End Try

                        Try
                            Dim LP As Integer = -1
                            Dim LI2 As Integer = -1
                            ' Returns the footing index and is expected to set LI2 to the pile
                            ' index inside that footing; both start at -1, so the pile editor
                            ' opens only when both have been set.
                            LP = MOD_NewDrawingFunctions.DetectPileCapandFootingPilePixel(Project3D.DesignSections(Par).Footings, MouseCur.X, MouseCur.Y, SelectedItemChanged, LI2)
                            If LP >= 0 And LI2 >= 0 Then
                                If UserDoubleClick = True And ButtonIsLeft = True Then
                                    ' The footing pile's own pile data and results are passed, so
                                    ' the editor works on that pile rather than on a PileSupports
                                    ' entry.
                                    Dim frm As FRM_HelicalPileSupport = New FRM_HelicalPileSupport(Project3D.DesignSections(Par).Footings(LP).Piles(LI2).MyPile.MyPile, nstage, Par, SelectedItemChanged, Project3D.DesignSections(Par).Footings(LP).Piles(LI2).MyPile.MyRes)
                                    UpdateGenTreeNow = True
                                    UserDoubleClick = False
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    End If


                    Try
                        ' The line load check runs after the pile checks and overwrites their
                        ' status text when it hits.
                        ntype = MOD_NewDrawingFunctions.DetectLineLoadPixel(Project3D.DesignSections(Par).LineLoads, MouseCur.X, MouseCur.Y, SelectedItemChanged)
                        Select Case ntype
                            Case Is >= 0
                                ' The three tests are not exclusive: a load flagged both as
                                ' surface and on-wall ends with the wall text, since that test
                                ' comes last.
                                If Project3D.DesignSections(Par).LineLoads(ntype).IsSurface = True Then
                                    Text = "Surface Line load: " & ntype
                                End If
                                If Project3D.DesignSections(Par).LineLoads(ntype).IsSurface = False And Project3D.DesignSections(Par).LineLoads(ntype).IsOnWall = False Then
                                    Text = "Line load: " & ntype
                                End If
                                If Project3D.DesignSections(Par).LineLoads(ntype).IsOnWall = True Then
                                    Text = "Wall Line load: " & ntype
                                End If
                                If UserDoubleClick = True And ButtonIsLeft = True Then
                                    Dim FLoad As New FRM_EditLineLoad(ntype, Project3D.DesignSections(Par).StageCur, Par)

                                    UpdateGenTreeNow = True
                                    UserDoubleClick = False
                                End If
                                ' A right click stores the load index for LineLoadMenu before
                                ' showing it.
                                If ButtonIsRight = True Then
                                    CurrentLineLoad = ntype
                                    LineLoadMenu.Show(Me, MouseCur)
                                End If
                        End Select

                    Catch ex As Exception

                    End Try

                    ' Not wrapped in its own Try: a failure here jumps to the outer Catch, past
                    ' ENDOBJ, so the status panel keeps its previous text.
                    ntype = MOD_NewDrawingFunctions.DetectSurchargePixel(Project3D.DesignSections(Par).Surcharges, MouseCur.X, MouseCur.Y, SelectedItemChanged)
                    Select Case ntype
                        Case -1
                            ' When no surcharge is under the cursor, the status text becomes a
                            ' blank unless a pile, load or line-load text was set above.
                            If Text = "" Then Text = " "
                        Case Is >= 0
                            Text = "Surcharge: " & ntype
                            ' The tree refresh is flagged only when the surcharge editor reports
                            ' accepted values through GetValues.
                            If UserDoubleClick = True And ButtonIsLeft = True Then
                                Dim FsurfLoad As New FRM_EditSurfaceLoad(ntype, Project3D.DesignSections(Par).StageCur, Par)
                                If FsurfLoad.GetValues = True Then
                                    UpdateGenTreeNow = True
                                End If
                            End If
                            If ButtonIsRight = True Then
                                CurrentSurcharge = ntype
                                SurchargeMenu.Show(Me, MouseCur)
                            End If

                        ' Only negative results other than -1 reach the line, water and boring
                        ' checks below; -1 ends with the blank text above.
                        Case Else

                            ' Layer lines are tested only in custom line mode.
                            If Project3D.DesignSections(Par).UseCustomLineMode = True Then

                                If MOD_NewDrawingFunctions.DetectSurfaceLineAndPointPixel(Project3D.DesignSections(Par).LayerLines, MouseCur.X, MouseCur.Y, SelectedItemChanged, LIL, PIL) = True Then
                                    Text = "Layer line " & LIL(0)
                                    If PIL(0) >= 0 Then
                                        Text &= " PT x= " & Project3D.DesignSections(Par).LayerLines(LIL(0)).PT(PIL(0)).X & " z= " & Project3D.DesignSections(Par).LayerLines(LIL(0)).PT(PIL(0)).Y
                                    End If
                                    ' CurrentItemType 10 tells the shared CNTM_LayerLines menu it
                                    ' acts on a layer line (11 is used for slope surfaces and 12
                                    ' for pore pressure lines below). The jump to ENDOBJ stops the
                                    ' later checks and the general CNTM_Right menu from also
                                    ' reacting to this right click.
                                    If ButtonIsRight = True Then
                                        CurrentGenMenuCommand = -1

                                        CNTM_LayerLines.Tag = -1
                                        CurrentItemType = 10
                                        CurrentItemIndex = LIL(0)
                                        CNTM_LayerLines.Show(Me, MouseCur)
                                        GoTo ENDOBJ
                                    End If
                                    ' A double click needs no left-button check here. With no
                                    ' vertex under the cursor the whole line is edited; otherwise
                                    ' the vertex is edited in place and the parent form repainted.
                                    If UserDoubleClick = True Then
                                        If PIL(0) < 0 Then
                                            Dim frm_sline As New FRM_EditSurfaceLine(Project3D.DesignSections(Par).LayerLines(LIL(0)), Project3D.DesignSections(Par), Par, nstage)
                                        Else
                                            MOD_3D_Project.Project3D.DesignSections(Par).LayerLines(LIL(0)).EditPoint(PIL(0), Par, Project3D.DesignSections(Par))
                                            Me.ParentForm.Invalidate()
                                        End If
                                        GoTo ENDOBJ
                                    End If

                                End If

                            End If

                            ' Slope surface, pore pressure line and water are tested as one
                            ' If/ElseIf chain, so at most one of them handles the mouse. Without a
                            ' click, a layer-line text set above can still be overwritten by a
                            ' later match.
                            If MOD_NewDrawingFunctions.DetectSurfaceLineAndPointPixel(Project3D.DesignSections(Par).Stages(nstage).CustomSlopeSurface, MouseCur.X, MouseCur.Y, SelectedItemChanged, LIL, PIL) = True Then
                                Text = "Custom slope surface " & LIL(0)
                                If PIL(0) >= 0 Then
                                    Text &= " PT x= " & Project3D.DesignSections(Par).Stages(nstage).CustomSlopeSurface(LIL(0)).PT(PIL(0)).X & " z= " & Project3D.DesignSections(Par).Stages(nstage).CustomSlopeSurface(LIL(0)).PT(PIL(0)).Y
                                End If
                                ' Uses the layer-line menu with item type 11 for the current
                                ' stage's slope surface; no jump is needed because the chain flows
                                ' straight to ENDOBJ and skips the general menu at its end.
                                If ButtonIsRight = True Then
                                    CurrentGenMenuCommand = -1
                                    CNTM_LayerLines.Tag = -1
                                    CurrentItemType = 11
                                    CurrentItemIndex = LIL(0)
                                    CNTM_LayerLines.Show(Me, MouseCur)
                                Else
                                    If UserDoubleClick = True Then
                                        If PIL(0) < 0 Then
                                            Dim frm_sline As New FRM_EditSurfaceLine(Project3D.DesignSections(Par).Stages(nstage).CustomSlopeSurface(LIL(0)), Project3D.DesignSections(Par), Par, nstage)
                                        Else
                                            MOD_3D_Project.Project3D.DesignSections(Par).Stages(nstage).CustomSlopeSurface(LIL(0)).EditPoint(PIL(0), Par, Project3D.DesignSections(Par))
                                            Me.ParentForm.Invalidate()
                                        End If
                                    End If
                                End If

                            ElseIf MOD_NewDrawingFunctions.DetectSurfaceLineAndPointPixel(Project3D.DesignSections(Par).PorePressureLines, MouseCur.X, MouseCur.Y, SelectedItemChanged, LIL, PIL) = True Then
                                ' Shows the pore pressure u of this line for the current stage,
                                ' rounded to 2 decimals, in GeneralInfo.UnitS.
                                Text = "Pore pressure line " & LIL(0) & " u= " & Round(Project3D.DesignSections(Par).PorePressureLines(LIL(0)).Property1(nstage), 2) & " " & GeneralInfo.UnitS
                                If PIL(0) >= 0 Then
                                    Text &= " PT x= " & Project3D.DesignSections(Par).PorePressureLines(LIL(0)).PT(PIL(0)).X & " z= " & Project3D.DesignSections(Par).PorePressureLines(LIL(0)).PT(PIL(0)).Y
                                End If
                                If ButtonIsRight = True Then
                                    CurrentGenMenuCommand = -1
                                    CNTM_LayerLines.Tag = -1
                                    CurrentItemType = 12
                                    CurrentItemIndex = LIL(0)
                                    CNTM_LayerLines.Show(Me, MouseCur)
                                Else
                                    If UserDoubleClick = True Then
                                        If PIL(0) < 0 Then
                                            Dim frm_sline As New FRM_EditSurfaceLine(Project3D.DesignSections(Par).PorePressureLines(LIL(0)), Project3D.DesignSections(Par), Par, nstage)
                                        Else
                                            MOD_3D_Project.Project3D.DesignSections(Par).PorePressureLines(LIL(0)).EditPoint(PIL(0), Par, Project3D.DesignSections(Par))
                                            Me.ParentForm.Invalidate()
                                        End If
                                    End If
                                End If

                            Else
                                ' Li and LI are the same variable, since Visual Basic names are
                                ' case-insensitive. A water hit is 0 or more, -1 does nothing, and
                                ' any other negative result goes to the boring check.
                                LI = MOD_NewDrawingFunctions.DetectWaterPixel(Project3D.DesignSections(Par), MouseCur.X, MouseCur.Y, SelectedItemChanged, nstage)

                                Select Case LI
                                    Case Is = -1


                                    Case Is >= 0
                                        ntype = -1
                                        If Project3D.DesignSections(Par).Stages(nstage).Water.UseCustomSurface = True Then

                                            ' With a custom water surface, vertex detection
                                            ' decides between editing one point and editing the
                                            ' whole surface line.
                                            ntype = Project3D.DesignSections(Par).Stages(nstage).Water.CustomSurface.DetectPointPixel(MouseCur.X, MouseCur.Y, SelectedItemChanged)

                                            If UserDoubleClick = True And ntype >= 0 Then
                                                Project3D.DesignSections(Par).Stages(nstage).Water.CustomSurface.EditPoint(ntype, Par, Project3D.DesignSections(Par))
                                                ' After either edit the custom water surfaces are
                                                ' copied for the second wall, and the jump to ENDOBJ
                                                ' skips the generic water editor below.
                                                MODwater.CopyWaterCustomSurfacesFor2ndWall(Project3D.DesignSections(Par))
                                                Me.ParentForm.Invalidate()
                                                GoTo ENDOBJ
                                            ElseIf UserDoubleClick = True Then

                                                Dim frm_sline As New FRM_EditSurfaceLine(Project3D.DesignSections(Par).Stages(nstage).Water.CustomSurface, Project3D.DesignSections(Par), Par, nstage)
                                                MODwater.CopyWaterCustomSurfacesFor2ndWall(Project3D.DesignSections(Par))
                                                Me.ParentForm.Invalidate()
                                                GoTo ENDOBJ


                                            End If

                                        End If
                                        ' A double click reaches this only without a custom
                                        ' surface, since both custom cases jump away. The tree
                                        ' refresh and UpdateTreeItem 0 are set only when the water
                                        ' form returns accepted values.
                                        If UserDoubleClick = True Then
                                            Dim frm_water As New WaterData(Project3D.DesignSections(Par).UseRightWall, LI, Par, nstage, "Water data")
                                            If frm_water.GetValues = True Then
                                                UpdateGenTreeNow = True
                                                UpdateTreeItem = 0
                                            End If
                                        Else
                                            ' Flat water reports its elevation Z unrounded; a
                                            ' custom surface reports its elevation at Xcur rounded
                                            ' to 3 decimals, plus the coordinates of the hit
                                            ' vertex if any.
                                            If Project3D.DesignSections(Par).Stages(nstage).Water.UseCustomSurface = False Then
                                                Text = "Ground water @ El. "
                                                Text = Text & Project3D.DesignSections(Par).Stages(nstage).Water.Z
                                            Else
                                                Text = "Ground water @ El. "
                                                Text = Text & Round(Project3D.DesignSections(Par).Stages(nstage).Water.CustomSurface.Y_Surface(Xcur), 3)
                                                If ntype >= 0 Then
                                                    Text = Text & " PT: x= " & Round(Project3D.DesignSections(Par).Stages(nstage).Water.CustomSurface.PT(ntype).X, 3) & " Y=" & Round(Project3D.DesignSections(Par).Stages(nstage).Water.CustomSurface.PT(ntype).Y, 3)
                                                End If
                                            End If
                                        End If

                                    Case Else

                                        ' Borings are tested only when ShowBoringOnSide is True
                                        ' and custom line mode is off; the empty Then branch skips
                                        ' them otherwise.
                                        If ShowBoringOnSide = False Or Project3D.DesignSections(Par).UseCustomLineMode = True Then
                                        Else
                                            Dim nboring As Integer
                                            ' Only the section's own boring is tested. The result
                                            ' is used as a Borings index for the name, and only
                                            ' values of 1 or more are treated as hits.
                                            nboring = MOD_NewDrawingFunctions.DetectBoringPixel(Project3D.Borings(Project3D.DesignSections(Par).BoringIndex), Project3D.DesignSections(Par).BoringIndex, MouseCur.X, MouseCur.Y, SelectedItemChanged)
                                            Select Case nboring
                                                Case -1
                                                Case Is >= 1
                                                    Text = "Boring ID: " & nboring & ", " & Project3D.Borings(nboring).Name
                                                    If ButtonIsRight = True Then
                                                        CurrentBoring = nboring
                                                        BoringsMenu.Show(Me, MouseCur)
                                                    ElseIf UserDoubleClick = True And ButtonIsLeft = True Then
                                                        Dim bLayer As New LayerData(Project3D.DesignSections(nSectionCur).BoringIndex, nSectionCur)

                                                        Try

                                                            ' The layer editor is centred on the cursor; a
                                                            ' failure while placing it is ignored.
                                                            bLayer.Left = (MouseCur.X - (bLayer.Width / 2))
                                                            bLayer.Top = (MouseCur.Y - bLayer.Height / 2)
                                                        Catch ex As Exception

                                                        End Try
                                                        UpdateGenTreeNow = True
                                                        ' Sets UpdateTreeItem to 1 here, where the water
                                                        ' editor uses 0.
                                                        UpdateTreeItem = 1
                                                        UserDoubleClick = False
                                                        Me.ParentForm.Invalidate()
                                                        DrawBuffered()
                                                        GoTo ENDOBJ
                                                    End If

                                            End Select
                                        End If
                                End Select

                                ' Any right click that reaches this point, after the water and
                                ' boring checks, also opens the general context menu.
                                If ButtonIsRight = True Then
                                    CNTM_Right.Show(Me, MouseCur)
                                End If

                            End If
                    End Select
                End If

            End If
ENDOBJ:
            ' Every path not stopped by an exception ends here, including the GoTo jumps and the
            ' zooming case, and writes the collected text to status panel 4.
            STB.Panels(4).Text = Text


        Catch ex As Exception

        End Try
        ' Repaints the parent form once for any edit flagged during the cascade, then clears the
        ' flag.
        If UpdateGenTreeNow = True Then
            Me.ParentForm.Invalidate()
            UpdateGenTreeNow = False
        End If
        ' Click flags are cleared once the guarded block is done, so the same click is not handled
        ' again by the next call.
        UserDoubleClick = False
        ButtonIsLeft = False
        ButtonIsRight = False
    End Sub


 End Class
