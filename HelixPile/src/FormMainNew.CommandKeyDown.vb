' Interprets keystrokes in the command text box of the main control. Delete on an empty box is
' forwarded to the mouse-down handler, keys other than Enter only refresh the command prompt, and
' Enter runs the typed text. Typed text is matched first against fixed keyword commands that
' change display options, reset defaults, rename stages or move design sections. If an interactive
' drawing command is active in DeepCommandManager, the text is then parsed as a coordinate that
' either adds a point or finishes the command. Points gather in the shared ClickedX/ClickedY
' arrays counted by ClickIs, or in PointSelectX/PointSelectY, until the finishing step consumes
' them, and nearly every path ends at Liberi, which relinks layers when UpdateLayers was set,
' clears the box, redraws and updates the prompt.
Option Explicit On
Imports clipper2lib
Imports DevExpress.XtraCharts
Imports System.Math
Imports netDxf
Imports System.Drawing.Drawing2D
Imports HelixPile.MOD_SectionsProfounds
Imports TriangleNet.Geometry
Imports TriangleNet.Meshing
Imports System.Runtime.InteropServices.Marshal
Imports HelixPile.MOD_Polygons
Imports HelixPile.MOD_LineLoads
Imports HelixPile.FRM_FaceEditor
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
Imports GMap.NET
Imports HelixPile.MOD_BoringClass
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
Imports System.EventArgs

Partial Public Class FormMainNew
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' The handler relies on fall-through: many keyword tests are separate Ifs rather than one
    ''' chain, so a command that does not jump to Liberi continues through the remaining tests,
    ''' including the checks for an active interactive command further down.
    ''' </summary>
    Sub MTXT_COMMAND_KD(ByVal sender As Object, ByVal ex As System.Windows.Forms.KeyEventArgs) Handles MTXT_Command.KeyDown
        'Fires whenever a key is pressed down

        Dim x1, y1, z1 As Double
        ' maxCnt ends as the highest stage index found in any design section; for example,
        ' sections with 3 and 5 stages give 4.
        Dim maxCnt As Integer = 0
        Dim i, J, ir As Integer
        Dim myDS As Integer
        Dim myDS2 As Integer
        Dim toc, tstr, tstr2, msg As String
        Dim ii As Integer
        Dim ok As Boolean
        Dim tmpStage As Integer
        Dim e As MouseEventArgs = Nothing

        Dim ISCALC As Boolean
        Dim ISDSCALC As Boolean
        Dim ACT As Keys = ex.KeyData
        Select Case ACT
            Case Keys.F5
            Case Keys.F6
            Case Keys.F7
            Case Keys.F8
            Case Keys.F9

        End Select

        'Max number of stages of messages
        For i = 0 To Project3D.DesignSections.GetUpperBound(0)
            maxCnt = Math.Max(maxCnt, Project3D.DesignSections(i).Stages.Count - 1)
        Next

        ' Upper-casing makes keyword matching case-insensitive; the interactive branches below
        ' reread the raw box text instead.
        toc = MTXT_Command.Text.ToUpper
        ' ir holds the raw key code (46 Delete, 8 Backspace, 13 Enter) and is later reused as a
        ' scratch integer by the RESULT and MOVE DS parsers.
        ir = ex.KeyValue

        ' The stage index is taken from the section at nSectionCur and is reused with myDS and
        ' myDS2 below; the calculated flags are captured once, before any command can change them.
        tmpStage = Project3D.DesignSections(nSectionCur).StageCur
        ISCALC = Project3D.DesignSections(nSectionCur).Stages(tmpStage).IsCalculated
        ISDSCALC = Project3D.DesignSections(nSectionCur).IsCalculated

        ' myDS is the design section resolved by GetMyDSparent from the current one, and most
        ' keyword commands edit this section rather than nSectionCur directly.
        myDS = GetMyDSparent(Project3D.DesignSections, nSectionCur)

        Dim UpdateLayers As Boolean = False
        Dim moveNow As Boolean = False
        Try
            ' Delete with an empty box acts on the canvas: the flag is set first, so it is already
            ' true while Me_MouseDown runs with Nothing as its mouse arguments. If that call
            ' throws, the exception is swallowed, the jump is skipped and the key is then treated
            ' as a non-Enter key.
            If ir = 46 And toc = "" Then
                UserIsPressingDeleteB = True
                Me_MouseDown(Me, e)
                GoTo Liberi
            End If
        Catch ex1 As Exception

        End Try

        ' Only Enter runs a command; every other key jumps to liberi2, which skips clearing and
        ' redrawing and only refreshes the prompt, so typed characters stay in the box.
        If ir <> 13 Then ' Not Enter
            If ir = 8 Then '8= Backspace 46 = Delete 
                Try
                    tstr = MTXT_Command.Text
                    ' For Backspace, the text minus its last character is worked out into tstr:
                    ' "ABC" gives J = 2 and "AB", a one-character text gives J = 0 and an empty
                    ' string, and an empty box gives J = -1 and leaves tstr untouched.
                    J = tstr.Length - 1

                    If J > 0 Then
                        tstr = tstr.Substring(0, J)
                    ElseIf J = 0 Then
                        tstr = ""
                    End If


                Catch exx As Exception

                End Try

            End If
            GoTo liberi2
        End If

        'Button ENTER has been placed
        If toc = "SHOW TEST" Then
            GroupBox1.Visible = True
            GroupBox1.Enabled = True
        End If

        If toc = "HIDE TEST" Then
            GroupBox1.Visible = False
            GroupBox1.Enabled = False
        End If

        ' These checks sit outside the main block, so they run for every Enter, even for ENABLE
        ' SLOPE ITEMS.
        If toc = "SHOW DEBUG= TRUE" Or toc = "SHOW DEBUG" Then
            ShowDebugMsg = True
        End If
        ' Text equal to ENABLE SLOPE ITEMS bypasses every keyword and interactive command below
        ' and goes straight to Liberi.
        If toc <> "ENABLE SLOPE ITEMS" Then
            If toc = "RESET SOILCODES" Then
                Set_DefaultSoilCodes(SoilCodes)
            ElseIf toc = "RESET PREF" Then
                ' The default reference value is 2.0, replaced by 100 when the project unit system
                ' is 2; empty entries in Soils are skipped.
                Dim myStdPref As Double
                myStdPref = 2.0
                If Project3D.GeneralInfo.UnitSystem = 2 Then myStdPref = 100
                For Each soil In Project3D.Soils
                    If soil IsNot Nothing Then
                        soil.Pref = myStdPref
                    End If
                Next
                ' Exit Sub leaves without reaching Liberi or liberi2, so the command text is not
                ' cleared, nothing is redrawn and the prompt is not updated.
                Exit Sub

            ElseIf toc = "RESET PILECODES" Then
                SetUpPILEstrCodes(PileSTRCodes)
            ElseIf toc = "ERASE LAYER LINES" Then
                ' Custom line mode is turned off before the lines are cleared, and an exception
                ' from Clear is ignored, so the mode change still stands.
                Project3D.DesignSections(myDS).UseCustomLineMode = False
                Try
                    Project3D.DesignSections(myDS).LayerLines.Clear()
                Catch exy As Exception

                End Try

                ' myDS2 must be set whenever UpdateLayers is true, because Liberi passes it to
                ' ExamineAllLinks.
                UpdateLayers = True
                myDS2 = GetMyDSparent(Project3D.DesignSections, myDS)

            Else

                If toc = "SHOW DEBUG= FALSE" Or toc = "HIDE DEBUG" Then
                    ShowDebugMsg = False
                End If

                If toc = "SHOW SLOPE" Then
                    DrawMyResults(18) = True
                End If
                If toc = "HIDE SLOPE" Then
                    DrawMyResults(18) = False
                End If

                ' When earthquake loading is on, the horizontal and vertical coefficients of the
                ' current stage are stored as magnitudes in tempAX and tempAy. This happens on
                ' every Enter that reaches this point, whatever the command.
                If Project3D.DesignSections(myDS).Stages(tmpStage).EQ_Use Then
                    tempAX = Abs(Project3D.DesignSections(myDS).Stages(tmpStage).EQ_ax)
                    tempAy = Abs(Project3D.DesignSections(myDS).Stages(tmpStage).EQ_az)
                End If

                Try

                    ' Substring(0, 12) throws for text shorter than 12 characters; the shared
                    ' Catch then skips both graph commands, which is harmless because neither
                    ' could match such text.
                    If toc.Substring(0, 12) = "RESET GRAPHS" Then
                        i = 200
                        Try
                            ' The argument after the 13th character is converted implicitly:
                            ' "RESET GRAPHS 150" gives 150, while "RESET GRAPHS" with no argument,
                            ' or with a non-numeric one, throws and falls back to 125.
                            i = toc.Substring(13, toc.Length - 13)
                        Catch exx5 As Exception
                            i = 125
                        End Try
                        ResetResultDataSeriesSettings(DrawResultsSettings, DrawMyResults, i)
                        ResetResultDataSeriesSettingsLanguage(DrawResultsSettings, LangNumber)
                    End If

                    If toc.Substring(0, 12) = "STACK GRAPHS" Then
                        i = 0
                        Try
                            ' "STACK GRAPHS 2" sets the stacking type to 2; a missing or
                            ' non-numeric argument gives 0.
                            i = toc.Substring(13, toc.Length - 13)
                        Catch exx5 As Exception
                            i = 0
                        End Try
                        Project3D.DesignSections(myDS).StackDiagramsTypeL = i
                    End If

                Catch ex2 As Exception

                End Try

                Try

                    ' Parses "RESULT n value": for "RESULT 18 TRUE" the first space is at 6 and
                    ' the next at 9, so ir becomes 18 and "TRUE" converts to True, and series 18
                    ' is drawn. Text without a space makes Substring(0, -1) throw, and "RESULT
                    ' LEFT ..." fails on the integer conversion; both exceptions are swallowed.
                    i = toc.IndexOf(" ", 0)

                    msg = toc.Substring(0, i)

                    If msg = "RESULT" Then
                        J = toc.IndexOf(" ", i + 1)
                        ir = toc.Substring(i + 1, J - i - 1)
                        i = J + 1
                        J = toc.Length
                        msg = toc.Substring(i, J - i)
                        ok = msg
                        DrawMyResults(ir) = ok
                    End If

                Catch ex3 As Exception

                End Try

                Try
                    If toc = "RENUMBER STAGES" Then
                        ' Each stage is named by its index and the tab with the same index is
                        ' relabelled, which expects TBC_Stages to hold one tab per stage in order.
                        ' An exception stops the loop with the earlier stages already renamed.
                        For i = 0 To Project3D.DesignSections(myDS).Stages.Count - 1
                            Project3D.DesignSections(myDS).Stages(i).Name = i
                            TBC_Stages.TabPages(i).Text = i.ToString
                        Next
                    End If

                    If toc = "RENAME STAGES" Then
                        ' Names use "Fase" when LangNumber is 1 and "Stage" otherwise; the name is
                        ' assigned twice, so the Italian form overwrites the English one.
                        For i = 0 To Project3D.DesignSections(myDS).Stages.Count - 1
                            Project3D.DesignSections(myDS).Stages(i).Name = "Stage " & i
                            If LangNumber = 1 Then
                                Project3D.DesignSections(myDS).Stages(i).Name = "Fase " & i
                            End If

                            TBC_Stages.TabPages(i).Text = Project3D.DesignSections(myDS).Stages(i).Name
                        Next
                    End If

                Catch ex2 As Exception

                End Try

                Try
                    ' This is an exact match, so "RESET CALCULATED ALL" does not trigger this
                    ' block and goes on to the next one, which resets every design section.
                    If toc = "RESET CALCULATED" Then
                        ResetCalculatedDesignSection(Project3D.DesignSections(myDS), False)
                        Me.ParentForm.Invalidate()
                        GoTo Liberi

                    End If

                Catch ex4 As Exception

                End Try

                Try
                    If toc = "RESET CALCULATED ALL" Then
                        For ii = 0 To Project3D.DesignSections.GetUpperBound(0)
                            ResetCalculatedDesignSection(Project3D.DesignSections(ii), False)
                        Next
                        Me.ParentForm.Invalidate()
                        GoTo Liberi
                    End If

                Catch ex4 As Exception

                End Try

                Try

                    If toc = "ENABLE HELICAL= TRUE" Then
                        EnableHelicalAnchors = True

                    End If


                Catch ex5 As Exception

                End Try

                Try

                    If toc = "SHOW HELICALS" Then
                        'show options
                        Dim FRHelicalsettings As New FRM_Helical(0, myDS)

                    End If

                Catch ex5 As Exception

                End Try

                Try

                    ' These keyword checks are tried in order, and each one jumps to Liberi on a
                    ' match. The value after the first space is converted implicitly, so
                    ' "ACTUALSCALE 100" stores 100. The option flag is set before parsing, so a
                    ' failing conversion leaves the flag on with the previous scale.
                    If toc.StartsWith("ACTUALSCALE") Then
                        OptionSetActualScale = True
                        i = toc.IndexOf(" ", 0)
                        ActualUserScale = toc.Substring(i, toc.Length - i)
                        GoTo Liberi

                    End If
                    If toc.StartsWith("DRAWSCALE") Then
                        OptionSetActualScale = False
                        GoTo Liberi

                    End If
                    If toc.StartsWith("PAPERSTYLE= YES") Then
                        OptionDrawPaperStyle = True
                        GoTo Liberi

                    End If
                    ' These are prefix tests, so any text beginning "PAPERSTYLE= NO" matches,
                    ' whatever follows.
                    If toc.StartsWith("PAPERSTYLE= NO") Then
                        OptionDrawPaperStyle = False
                        GoTo Liberi

                    End If
                    If toc.StartsWith("RESULTSCALE") Then
                        OptionSetCustomResultScale = True
                        i = toc.IndexOf(" ", 0)
                        CustomResultUserScale = toc.Substring(i, toc.Length - i)
                        GoTo Liberi

                    End If
                    If toc.StartsWith("RESULTPOSITION= NO") Then
                        OptionUseCustomResultPositions = False
                        GoTo Liberi

                    End If
                    ' Searching for a space from index 9 skips the space after RESULT: in "RESULT
                    ' LEFT 12.5" the space at 11 is found and " 12.5" gives 12.5, and in "RESULT
                    ' RIGHT 3" the space is found at 12.
                    If toc.StartsWith("RESULT LEFT") Then
                        i = toc.IndexOf(" ", 9)
                        PositionLeftWallResultsX = toc.Substring(i, toc.Length - i)
                        GoTo Liberi

                    End If
                    If toc.StartsWith("RESULT RIGHT") Then
                        i = toc.IndexOf(" ", 9)
                        PositionRightWallResultsX = toc.Substring(i, toc.Length - i)
                        GoTo Liberi

                    End If

                Catch ex6 As Exception

                End Try

                Try

                    ' "SECTION X 4.5" takes the text after the 10-character prefix, so Xcur
                    ' becomes 4.5; the boring is generated for the current stage of the section at
                    ' nSectionCur.
                    If toc.StartsWith("SECTION X") Then
                        'CUSTOM SECTION BASED ON X VALUE
                        Dim myCustom As New MOD_BoringClass.Boring(False, False) 'Layer Section at value X
                        Dim mySL As New SurfaceLine

                        Dim cnt As Integer

                        i = toc.Length
                        tstr = toc.Substring(10, i - 10)
                        Xcur = CDbl(tstr)
                        mySL.GenerateEquivalentBoringAtX(tmpStage, Xcur, Project3D.DesignSections(nSectionCur), myCustom, Project3D.Soils, Project3D)

                        tstr = ""
                        cnt = myCustom.Nlayers

                        ' Layers are read from index 1 to Nlayers, and each line shows the
                        ' elevation rounded to three decimals and the name of the soil found
                        ' through MyLayerIndex.
                        For i = 1 To cnt
                            tstr += "L" & i & ", EL: " & Math.Round(myCustom.EL(i), 3) & ", Type: " & Project3D.Soils(myCustom.MyLayerIndex(i)).Name & Chr(13) & Chr(10)
                        Next
                        MsgBox(tstr, MsgBoxStyle.OkOnly, "Layer section at x=" & Xcur)

                        GoTo Liberi


                    End If
                Catch exy As Exception
                End Try

                Try
                    If toc = "RESET TORQUE" Then
                        Dim rtr As New MOD_Helical.TorqueFactorProfile
                        ' Restores the default torque installation profiles using the project's
                        ' general information.
                        rtr.SetDefault(TorqueInstallationProfiles, Project3D.GeneralInfo)
                        GoTo Liberi
                    End If
                Catch exx As Exception
                End Try

                ' Factors of safety are read from the helical settings of the current stage of the
                ' section at nSectionCur and applied with the whole section array; answering No
                ' falls through to the following tests.
                If toc = "APPLY SAME FS GEO" Then
                    msg = "Would you like to apply the same FS shaft and Bearing to all design sections?"
                    Dim FSbearing, FSshaft As Double

                    If MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ": Option") = vbYes Then
                        'Helicals
                        FSbearing = Project3D.DesignSections(nSectionCur).Stages(tmpStage).HelicalSettings.FS_HelicalBearing
                        FSshaft = Project3D.DesignSections(nSectionCur).Stages(tmpStage).HelicalSettings.FS_HelicalShaft
                        Project3D.DesignSections(nSectionCur).ApplySameFShelicalToAllStages(FSshaft, FSbearing, Project3D.DesignSections)

                        GoTo Liberi
                    End If
                End If

                ' The pile index of the first pile support of the current section is the reference
                ' applied to the other sections; no jump follows, so flow continues to the later
                ' tests.
                If toc = "APPLY SAME SECTION" Then
                    msg = "Would you like to apply the pile section to all design sections?"
                    If MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ": Option") = vbYes Then
                        Project3D.DesignSections(nSectionCur).ApplySamePileSectionToAll(Project3D.DesignSections(nSectionCur).PileSupports(0).MyPile.Index, Project3D.DesignSections)
                    End If
                End If


                Try

                    ' Shows a greeting in Italian when LangNumber is 1 and in English otherwise,
                    ' then jumps to Liberi.
                    If toc = "HELLO" Or toc = "CIAO" Or toc = "HELLO WORLD" Then
                        If LangNumber <> 1 Then
                            tstr = MyProgName & ": Hello by the development team"

                            msg = "The development team would like to thank you for using our software." & Chr(13) & Chr(10)

                            msg += "This program has been created with a lot of love and effort :)" & Chr(13) & Chr(10)

                            msg += "Sample Geotech Inc.: Alex Morgan" & Chr(13) & Chr(10)
                            msg += "                     Jamie Carter" & Chr(13) & Chr(10)
                            msg += "                     Chris Taylor." & Chr(13) & Chr(10)
                            msg += "                     Sam Rivera" & Chr(13) & Chr(10)
                            msg += "Many thanks to everybody that also helped but is not mentioned here." & Chr(13) & Chr(10)


                            msg += "We wish that this program helps you finish this project soon so you "
                            msg += "can enjoy you weekend by the sea or mountain more often :)" & Chr(13) & Chr(10)
                        Else
                            tstr = MyProgName & ": Un saluto dalla squadra di sviluppo di " & MyProgName
                            msg = "La squadra di sviluppo ti ringrazia per aver scelto " & MyProgName & Chr(13) & Chr(10)
                            msg += "Questo programma è stato creato con amore e sacrificio dalle seguenti persone:" & Chr(13) & Chr(10)
                            msg += "Sample Geotech Inc.:" & vbTab & "Alex Morgan" & Chr(13) & Chr(10)
                            msg += "                 " & vbTab & "Chris Taylor" & Chr(13) & Chr(10)
                            msg += "Grazie anche a tutte le persone che ci hanno aiutato ma che non sono qui menzionate." & Chr(13) & Chr(10)
                            msg += "Speriamo che HelixPile vi aiuti a terminare più velocemente il vostro lavoro in modo da godervi una meritata vacanza!"
                        End If

                        MsgBox(msg, MsgBoxStyle.OkOnly, tstr)
                        GoTo Liberi

                    End If

                Catch al_err As Exception

                End Try

                Try

                    ' Parses "MOVE DS n TO m": for "MOVE DS 2 TO 5" the first T from index 8 is at
                    ' 10, the text " 2 " between index 7 and that T gives 2, and the text from
                    ' index 12 gives 5. Text shorter than 7 characters throws here and is
                    ' swallowed.
                    msg = toc.Substring(0, 7)
                    If msg = "MOVE DS" Then
                        'MOVE DS FROM n TO m

                        ir = toc.IndexOf("T", 8)

                        tstr = toc.Substring(7, ir - 7)

                        J = CInt(tstr) ' orig index
                        tstr = toc.Substring(ir + 2, toc.Length - ir - 2) 'Put Here n DS
                        ir = CInt(tstr)

                        MoveDesignSection(Project3D.DesignSections, J, ir)

                        UpdateGenTreeNow = True

                        ' The local index follows the moved section, and a section that held the
                        ' target index is taken to now hold the source index, so myDS keeps
                        ' pointing at the same section.
                        If myDS = J Then
                            myDS = ir
                        ElseIf myDS = ir Then
                            myDS = J
                        End If

                        Me.ParentForm.Invalidate()

                        GoTo Liberi
                    End If

                Catch exxx As Exception

                End Try

                ' myDS2 is the section that the interactive commands below edit and that Liberi
                ' relinks; earlier jumps to Liberi in this block leave UpdateLayers false, so
                ' myDS2 is not needed there.
                myDS2 = GetMyDSparent(Project3D.DesignSections, myDS)
                'End of test commands

                If DeepCommandManager.IsActive("PushExcavate") Then
                    ' The interactive branches use the raw text: input that parses as coordinates
                    ' adds a point, and anything else, including an empty Enter, finishes the
                    ' command.
                    toc = MTXT_Command.Text
                    ok = TEXT_ToCoordinates(toc, x1, y1, z1, " ", False, True)
                    If ok Then
                        'Tinserito coordinate
                        If ClickIs = 0 Then
                            UseClickedXY = True
                        End If
                        ' ReDim Preserve grows the arrays to ClickIs + 1 entries and keeps the
                        ' earlier points; with two points stored, ClickIs is 2, the arrays get
                        ' index 2 and ClickIs becomes 3. UseClickedXY is raised only with the
                        ' first point.
                        ReDim Preserve ClickedX(0 To ClickIs)
                        ReDim Preserve ClickedY(0 To ClickIs)

                        ClickedX(ClickIs) = x1
                        ClickedY(ClickIs) = y1
                        ClickIs += 1
                        MTXT_Command.Text = ""
                        GoTo Liberi
                    Else
                        ' Results are at stake when either the form-level IsCalculated or the
                        ' captured stage flag is set, and only then is the user asked to confirm.
                        If IsCalculated Or ISCALC Then
                            If LangNumber <> 1 Then
                                tstr2 = MyProgName & ": Warning"
                                msg = "This action will reset project results." & Chr(13) & Chr(10)
                                msg += "Do you want to proceed?"
                            Else
                                tstr2 = MyProgName & ": Attenzione!"
                                msg = "Quest'azione azzererà i risultati." & Chr(13) & Chr(10)
                                msg += "Vuoi proseguire?"
                            End If
                            Beep()
                            i = MsgBox(msg, MsgBoxStyle.OkCancel, tstr2)
                            If i = MsgBoxResult.Ok Then

                                IsCalculated = False
                                Project3D.DesignSections(myDS2).Stages(tmpStage).IsCalculated = False
                                ' ClickIs is reset before the call, but the point arrays are
                                ' passed unchanged, so PerformExcavation still receives every
                                ' collected point.
                                ClickIs = 0

                                PerformExcavation(tmpStage, Project3D.DesignSections(myDS2).Stages(tmpStage), ClickedX, ClickedY)
                                AdjustSurfaceLoads(Project3D.DesignSections(myDS2))

                                UpdateLayers = True
                                UpdateTreeAll = False
                                UpdateTreeItem = 0
                                UpdateGenTreeNow = True

                                GoTo Liberi


                            ElseIf i = MsgBoxResult.Cancel Then
                                ' Cancel keeps the collected points and continues at Stopp, so the
                                ' later command checks still run with the same text.
                                GoTo Stopp
                            End If
                        Else
                            ClickIs = 0

                            IsCalculated = False
                            Project3D.DesignSections(myDS2).Stages(tmpStage).IsCalculated = False

                            PerformExcavation(tmpStage, Project3D.DesignSections(myDS2).Stages(tmpStage), ClickedX, ClickedY)
                            AdjustSurfaceLoads(Project3D.DesignSections(myDS2))
                            UpdateLayers = True

                            UpdateTreeAll = False
                            UpdateTreeItem = 0
                            UpdateGenTreeNow = True

                            GoTo Liberi


                        End If
                    End If
                End If

Stopp:

                ' Mirrors the excavation branch with PerformBackfill as the action; here Cancel
                ' continues at Stopp2.
                If DeepCommandManager.IsActive("PushBackfill") Then
                    toc = MTXT_Command.Text
                    ok = TEXT_ToCoordinates(toc, x1, y1, z1, " ", False, True)
                    If ok Then
                        'Tinserito coordinate
                        If ClickIs = 0 Then
                            UseClickedXY = True
                        End If
                        ReDim Preserve ClickedX(0 To ClickIs)
                        ReDim Preserve ClickedY(0 To ClickIs)

                        ClickedX(ClickIs) = x1
                        ClickedY(ClickIs) = y1
                        ClickIs += 1
                        MTXT_Command.Text = ""
                        GoTo Liberi
                    Else
                        If IsCalculated Or ISCALC Then
                            If LangNumber <> 1 Then
                                tstr2 = MyProgName & ": Warning"
                                msg = "This action will reset project results." & Chr(13) & Chr(10)
                                msg += "Do you want to proceed?"
                            Else
                                tstr2 = MyProgName & ": Attenzione!"
                                msg = "Quest'azione azzererà i risultati." & Chr(13) & Chr(10)
                                msg += "Vuoi proseguire?"
                            End If
                            Beep()
                            i = MsgBox(msg, MsgBoxStyle.OkCancel, tstr2)
                            If i = MsgBoxResult.Ok Then


                                ClickIs = 0

                                IsCalculated = False
                                ISCALC = False
                                Project3D.DesignSections(myDS2).Stages(tmpStage).IsCalculated = False

                                PerformBackfill(tmpStage, Project3D.DesignSections(myDS2).Stages(tmpStage), ClickedX, ClickedY)
                                AdjustSurfaceLoads(Project3D.DesignSections(myDS2))

                                UpdateLayers = True
                                UpdateTreeAll = False
                                UpdateTreeItem = 0
                                UpdateGenTreeNow = True

                                GoTo Liberi


                            ElseIf i = MsgBoxResult.Cancel Then
                                GoTo Stopp2
                            End If
                        Else
                            ClickIs = 0

                            PerformBackfill(tmpStage, Project3D.DesignSections(myDS2).Stages(tmpStage), ClickedX, ClickedY)
                            AdjustSurfaceLoads(Project3D.DesignSections(myDS2))

                            UpdateLayers = True
                            UpdateTreeAll = False
                            UpdateTreeItem = 0
                            UpdateGenTreeNow = True

                            GoTo Liberi


                        End If


                    End If
                End If
Stopp2:

                ' Unlike the excavation and backfill branches, a new point does not jump to Liberi
                ' but reaches it by falling through the end of this chain.
                If DeepCommandManager.IsActive("PushDrawWater") Then
                    'Water
                    toc = MTXT_Command.Text
                    ok = TEXT_ToCoordinates(toc, x1, y1, z1, " ", False, True)
                    If ok Then
                        'Tinserito coordinate
                        If ClickIs = 0 Then
                            UseClickedXY = True
                        End If
                        ReDim Preserve ClickedX(0 To ClickIs)
                        ReDim Preserve ClickedY(0 To ClickIs)
                        ClickedX(ClickIs) = x1
                        ClickedY(ClickIs) = y1
                        ClickIs += 1
                        MTXT_Command.Text = ""
                    Else
                        ' i starts at 1, the value of MsgBoxResult.Ok, so when nothing is
                        ' calculated the surface is built without asking; the prompt can only
                        ' replace that value with Ok or Cancel.
                        i = 1
                        If ISDSCALC Or ISCALC Then
                            If LangNumber <> 1 Then
                                tstr2 = MyProgName & ": Warning"
                                msg = "This action will reset project results." & Chr(13) & Chr(10)
                                msg += "Do you want to proceed?"
                            Else
                                tstr2 = MyProgName & ": Attenzione!"
                                msg = "Quest'azione azzererà i risultati." & Chr(13) & Chr(10)
                                msg += "Vuoi proseguire?"
                            End If
                            Beep()
                            i = MsgBox(msg, MsgBoxStyle.OkCancel, tstr2)
                        End If

                        If i = MsgBoxResult.Ok Then
                            'Transform

                            ClickIs = 0

                            IsCalculated = False
                            ISCALC = False

                            Dim kk As Integer = Project3D.DesignSections(myDS2).Stages.Count - 1


                            ' A new SurfaceLine replaces the stage's custom water surface; it is
                            ' built from the collected points, with the section's left and right
                            ' limits passed in.
                            Project3D.DesignSections(myDS2).Stages(tmpStage).Water.CustomSurface = New SurfaceLine
                            Project3D.DesignSections(myDS2).Stages(tmpStage).Water.CustomSurface.GenerateFromXYvalues(ClickedX, ClickedY, True, Project3D.DesignSections(myDS2).ProjectInfo.Left,
                                                                                                                     Project3D.DesignSections(myDS2).ProjectInfo.Right)


                            With Project3D.DesignSections(myDS2)
                                ' The question depends on the UseCustomSurface flag of the current stage.
                                ' The answer is stored on the current stage only.
                                If Not .Stages(tmpStage).Water.UseCustomSurface Then
                                    If LangNumber <> 1 Then
                                        tstr = "Would you like to use this custom water surface?"
                                        tstr2 = "Option: Use custom water surface?"
                                    Else
                                        tstr = "Si desidera utilizzare la falda personalizzata?"
                                        tstr2 = MyProgName & ": Avviso"
                                    End If
                                    If MsgBox(tstr, MsgBoxStyle.YesNo, tstr2) = MsgBoxResult.Yes Then

                                        Project3D.DesignSections(myDS2).Stages(tmpStage).Water.UseCustomSurface = True
                                    End If
                                End If


                            End With

                        End If
                        ' Whether confirmed or cancelled, the command ends here: it is reset, the
                        ' point count is cleared and layers are relinked at Liberi, so cancelling
                        ' discards the points.
                        DeepCommandManager.ResetAllCommand()
                        ClickIs = 0
                        UpdateLayers = True
                        UpdateTreeAll = False
                        UpdateTreeItem = 0
                        UpdateGenTreeNow = True
                    End If

                ElseIf DeepCommandManager.IsActive("PushDrawCustomLayer") Then
                    'CUSTOM ONE
                    toc = MTXT_Command.Text
                    ok = TEXT_ToCoordinates(toc, x1, y1, z1, " ", False, True)
                    If ok Then
                        'Tinserito coordinate
                        If ClickIs = 0 Then
                            UseClickedXY = True
                        End If
                        ReDim Preserve ClickedX(0 To ClickIs)
                        ReDim Preserve ClickedY(0 To ClickIs)
                        ClickedX(ClickIs) = x1
                        ClickedY(ClickIs) = y1
                        ClickIs += 1
                    Else
                        i = 1
                        If ISDSCALC Or ISCALC Then
                            If LangNumber <> 1 Then
                                tstr2 = MyProgName & ": Warning"
                                msg = "This action will reset project results." & Chr(13) & Chr(10)
                                msg += "Do you want to proceed?"
                            Else
                                tstr2 = MyProgName & ": Attenzione!"
                                msg = "Quest'azione azzererà i risultati." & Chr(13) & Chr(10)
                                msg += "Vuoi proseguire?"
                            End If
                            Beep()
                            i = MsgBox(msg, MsgBoxStyle.OkCancel, tstr2)
                        End If

                        If i = MsgBoxResult.Ok Then
                            ClickIs = 0

                            IsCalculated = False
                            ISCALC = False
                            Dim mySL As SurfaceLine
                            Dim kk As Integer = Project3D.DesignSections(myDS2).Stages.Count - 1

                            mySL = New SurfaceLine

                            mySL.GenerateFromXYvalues(ClickedX, ClickedY, True, Project3D.DesignSections(myDS2).ProjectInfo.Left,
                                                                                Project3D.DesignSections(myDS2).ProjectInfo.Right)
                            ' The new line gets Index 1 and GeneralType 1 before it is inserted.
                            mySL.Index = 1
                            mySL.GeneralType = 1

                            ' When the section has no layer lines yet, they are generated first
                            ' and custom line mode is switched on, so the new line has an array to
                            ' join.
                            If Project3D.DesignSections(myDS2).LayerLines Is Nothing Then
                                GenerateSurfaceLines(Project3D.DesignSections(myDS2), 0)

                                Project3D.DesignSections(myDS2).UseCustomLineMode = True
                            End If

                            'arrange in layer lines
                            i = LayerAt_XYZ(tmpStage, ClickedX(0), ClickedY(0),
                                            Project3D.DesignSections(myDS2).Stages(tmpStage),
                                            Project3D.Borings(Project3D.DesignSections(myDS2).BoringIndex),
                                            Project3D.DesignSections(myDS2), True)

                            ' The layer under the first clicked point decides both the name and
                            ' the insertion position; a negative result is raised to 0, which puts
                            ' the line first.
                            i = Math.Max(i, 0)
                            mySL.MyName = "New layer " & i
                            ' Per-stage properties are sized for the section's highest stage index
                            ' before insertion.
                            mySL.ResetPropertyNamesIndexST(Project3D.DesignSections(myDS2).Stages().Count - 1)

                            mySL.InsertInArray(Project3D.DesignSections(myDS2).LayerLines,
                                                    i, mySL)

                            ' The inserted line, now at index i of LayerLines, is handed to
                            ' FRM_EditSurfaceLine together with the section and stage, and links
                            ' are recomputed straight afterwards.
                            Dim f As New FRM_EditSurfaceLine(Project3D.DesignSections(myDS2).LayerLines(i),
                                                Project3D.DesignSections(myDS2), myDS2, tmpStage)

                            'Now examine links
                            ExamineAllLinks(myDS2, Project3D.DesignSections)
                        End If
                        DeepCommandManager.ResetAllCommand()
                        ClickIs = 0
                        UpdateLayers = True
                        UpdateTreeAll = False
                        UpdateTreeItem = 0
                        UpdateGenTreeNow = True
                    End If
                Else
                    ' A surcharge needs two points. Each parsed coordinate raises ClickIs, and the
                    ' first one is kept in PointSelectX(1)/PointSelectY(1) while the command waits
                    ' for the next Enter; the second value of each coordinate is used as Zcur.
                    If DeepCommandManager.IsActive("PushAddSurcharge") Then
                        'DEFINE SequenceType of Commands to Generate
                        'Definisco i comandi: type: 0= Line: arc
                        'Single point command: 1 point
                        'Double point command: 1 rectangle (polygon) : 2 points
                        'Multiple point command: n rectangle (polygon): n points (infinite)

                        'Tentativo di inserimento Surcharge
                        toc = MTXT_Command.Text
                        ok = TEXT_ToCoordinates(toc, x1, y1, z1, " ", False, True)
                        If ok Then
                            'Tinserito coordinate
                            ClickIs += 1
                            If ClickIs = 1 Then
                                Xcur = x1
                                Zcur = y1

                                PointSelectX(1) = Xcur
                                PointSelectY(1) = Zcur

                                GoTo Liberi
                            End If

                        End If
                        ' ClickIs reaches 2 only after a second coordinate has parsed, because the
                        ' count rises only on parsed input. Both points are passed with arguments
                        ' 1 and 0, and a failure to add is ignored but the command still ends.
                        If ClickIs >= 2 Then
                            Xcur = x1
                            Zcur = y1

                            PointSelectX(2) = Xcur
                            PointSelectY(2) = Zcur
                            Try
                                AddNewSurfaceSurcharge(Project3D.DesignSections(myDS2).Surcharges, PointSelectX(1), PointSelectY(1),
                                                       PointSelectX(2), PointSelectY(2), 1, 0, myDS2)
                            Catch exx7 As Exception

                            End Try


                            ClickIs = 0
                            DrawBuffered()
                            DeepCommandManager.ResetAllCommand()
                            UpdateLayers = True
                            UpdateTreeAll = False
                            UpdateTreeItem = 0
                            UpdateGenTreeNow = True

                            GoTo Liberi
                        End If
                    End If
                    ' A single point is enough here: the first parsed coordinate adds the load at
                    ' once and ends the command.
                    If DeepCommandManager.IsActive("PushAddPointLoad") Then
                        'DEFINE SequenceType of Commands to Generate
                        'Definisco i comandi: type: 0= Line: arc
                        'Single point command: 1 point
                        'Double point command: 1 rectangle (polygon) : 2 points
                        'Multiple point command: n rectangle (polygon): n points (infinite)

                        'Tentativo di inserimento Surcharge
                        toc = MTXT_Command.Text
                        ok = TEXT_ToCoordinates(toc, x1, y1, z1, " ", False, True)
                        If ok Then
                            'Tinserito coordinate
                            ClickIs += 1
                            If ClickIs = 1 Then
                                Xcur = x1
                                Zcur = y1

                                PointSelectX(1) = Xcur
                                PointSelectY(1) = Zcur
                                UpdateLayers = True
                                UpdateTreeAll = False
                                UpdateTreeItem = 0
                                UpdateGenTreeNow = True
                                Try
                                    ' If adding fails, the line load arrays are resized for the
                                    ' section's stage count and the add is retried with True as
                                    ' the second argument; an exception in the retry is not caught
                                    ' here.
                                    AddNewSurfaceLineLoad(Project3D.DesignSections(myDS2).LineLoads,
                                                          False, PointSelectX(1), PointSelectY(1),
                                                           1, 0, myDS2)
                                    ClickIs = 0
                                    DeepCommandManager.ResetAllCommand()
                                Catch exx As Exception
                                    ClickIs = 0
                                    RedimMyLineLoads(Project3D.DesignSections(myDS2).LineLoads, Project3D.DesignSections(myDS2).Stages.Count - 1)
                                    AddNewSurfaceLineLoad(Project3D.DesignSections(myDS2).LineLoads,
                                                                                      True, PointSelectX(1), PointSelectY(1),
                                                                                       1, 0, myDS2)
                                    DeepCommandManager.ResetAllCommand()
                                End Try


                            End If

                        End If


                    End If
                End If


            End If


        End If

Liberi:
        ' Relinking runs only when a command changed layers, and it uses myDS2 rather than myDS.
        If UpdateLayers Then
            ExamineAllLinks(myDS2, Project3D.DesignSections)
        End If

        ' Clearing happens for every Enter that reaches this point, so unparsed or unknown text is
        ' discarded too.
        MTXT_Command.Text = ""

        DrawBuffered()

        If moveNow Then
            Me.ParentForm.Invalidate()
        End If

liberi2:
        ' Every key path reaches this point except RESET PREF, which exits early.
        UpdateCurrentCommand()

    End Sub


End Class
