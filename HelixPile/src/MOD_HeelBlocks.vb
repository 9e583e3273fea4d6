''' <summary>
''' Manages heel blocks for a design section: adding and deleting them, per-stage activation,
''' drawing and hit testing, the stability check, and saving to text and XML. A heel block is a
''' trapezoidal block that takes load from connected rakers and internal braces. HeelBlocks_Analyze
''' drives the check: HeelBlocks_SetActivations sizes the results and derives activity from the
''' supports, and then, for every active block in each stage, CalculateStageReactions,
''' CalculateLoadFromSupports, CalculateBaseFrictionAndPassValues, CalculateDemandRatioX,
''' SetLocalEnvelope and PassToRakerGEO_StressCheck run in that order, each reading what the earlier
''' steps stored in MyResults(stage). Supports refer to blocks by list index, so deleting a block
''' renumbers those links. Draw also refreshes the outline path that DetectHeelBlocksPixel tests.
''' </summary>
Module MOD_HeelBlocks
    ''' <summary>
    ''' Adds a block at horizontal position Xcur that is active from stage MyN onward, with its top
    ''' set to the elevation Y_SurfaceGeneral returns at Xcur for stage MyN. The new block takes the
    ''' next list index, which supports later store as HeelBlockConnectionIndex.
    ''' </summary>
    Public Sub HeelBlocks_AddNewAtDesignSection(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef Xcur As Double, ByRef P3 As Project3D_Deep)
        Dim M As Integer = -1
        ' The first argument tells the constructor whether the section has any stages; the tag
        ' comes from the section's TagManager, which receives the section itself.
        DS.HeelBlocks.Add(New HeelBlock(DS.GetNumberOfStages() <> 0, DS.TagManager.SetLastHeelBlockTagAndIndex(DS)))
        M = DS.HeelBlocks.Count - 1
        ' The name uses the 1-based list position, so the third block becomes "Heelblock 3";
        ' HeelBlocks_Delete leaves names as they are.
        DS.HeelBlocks(M).name = "Heelblock " & (M + 1)
        ' SetDefault chooses sizes by unit system and has to run before ResetPoints further down,
        ' because the corner points are built from Btop, Bbot and Height.
        DS.HeelBlocks(M).SetDefault(DS.ProjectInfo)

        ' Resizes IsActive to upper bound GetNumberOfStages, replacing the constructor's
        ' provisional size; ReDim Preserve keeps existing flags and new entries start False.
        DS.HeelBlocks(M).ResetStages(DS.GetNumberOfStages())
        ' Stages before MyN stay inactive; for example, with stages 0 to 4 and MyN = 2, stages 2,
        ' 3 and 4 are switched on.
        For i = MyN To DS.GetNumberOfStages()
            DS.HeelBlocks(M).IsActive(i) = True
        Next

        Dim Y As Double = Y_SurfaceGeneral(MyN, Xcur, DS, P3)

        ' X is the position of the vertical side of the trapezoid and Z its top elevation; Points
        ' are rebuilt from them on the next line.
        DS.HeelBlocks(M).X = Xcur
        DS.HeelBlocks(M).Z = Y
        DS.HeelBlocks(M).ResetPoints()

    End Sub

    ''' <summary>
    ''' Removes block ID and repairs the support links that refer to blocks by index. With two or
    ''' more blocks only ID is removed; with exactly one the list is cleared whatever ID is, and
    ''' DELALL then makes every linked support drop its link. Because of On Error GoTo skip, a
    ''' failing RemoveAt jumps straight to the support pass, which still runs with DELALL False.
    ''' </summary>
    Public Sub HeelBlocks_Delete(ByRef DS As DesignSection, ByRef ID As Integer)
        On Error GoTo skip
        Dim DELALL As Boolean

        If DS.HeelBlocks.Count <> 0 Then
            If (DS.HeelBlocks.Count - 1 - 1 >= 0) Then
                DS.HeelBlocks.RemoveAt(ID)
            Else
                DS.HeelBlocks.Clear()
                DELALL = True
            End If
        End If


skip:
        ' Links above ID move down by one to follow the shifted list, and a link equal to ID is
        ' cleared. Example: deleting block 1 of blocks 0 to 3 turns links 2 and 3 into 1 and 2,
        ' while a link to 1 becomes unconnected with index 0.
        If DS.Supports.Count <> 0 Then
            For i = 0 To DS.Supports.Count - 1
                If DS.Supports(i).Type = SupportType.Raker And (DS.Supports(i).IsConnectedToHeelBlock) Then
                    If DELALL Then
                        DS.Supports(i).IsConnectedToHeelBlock = False
                        DS.Supports(i).HeelBlockConnectionIndex = 0
                    ElseIf DS.Supports(i).HeelBlockConnectionIndex > ID Then
                        DS.Supports(i).HeelBlockConnectionIndex -= 1
                    ElseIf DS.Supports(i).HeelBlockConnectionIndex = ID Then
                        DS.Supports(i).IsConnectedToHeelBlock = False
                        DS.Supports(i).HeelBlockConnectionIndex = 0
                    End If
                ElseIf DS.Supports(i).Type = SupportType.InternalBrace And (DS.Supports(i).IsConnectedToHeelBlock) Then
                    If DELALL Then
                        DS.Supports(i).IsConnectedToHeelBlock = False
                        DS.Supports(i).HeelBlockConnectionIndex = 0
                    ElseIf DS.Supports(i).HeelBlockConnectionIndex > ID Then
                        DS.Supports(i).HeelBlockConnectionIndex -= 1
                    ElseIf DS.Supports(i).HeelBlockConnectionIndex = ID Then
                        DS.Supports(i).IsConnectedToHeelBlock = False
                        DS.Supports(i).HeelBlockConnectionIndex = 0
                    End If
                End If
            Next


        End If


    End Sub

    ''' <summary>
    ''' Draws every block in list order for stage MyN, passing the shared medium font. On Error
    ''' Resume Next continues with the next statement after a failure, so one block that fails to
    ''' draw does not stop the rest.
    ''' </summary>
    Public Sub HeelBlocksDraw(ByRef g As Graphics, ByRef H As List(Of HeelBlock), ByRef MyN As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef SCLLOAD As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef ShowReactionsB As Boolean, ByRef IsCalculatedB As Boolean)
        On Error Resume Next


        If H.Count <> 0 Then
            For i = 0 To H.Count - 1
                H(i).Draw(g, MyN, Xo, Yo, MyG, MyI, SCLLOAD, ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFontMedium, ShowReactionsB, IsCalculatedB)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Draws the reaction leaders of every block in list order; DrawResults itself decides whether
    ''' anything appears for a given block.
    ''' </summary>
    Public Sub HeelBlocksDrawResults(ByRef g As Graphics, ByRef H As List(Of HeelBlock), ByRef MyN As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef SCLLOAD As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ShowReactionsB As Boolean, ByRef IsCalculatedB As Boolean)
        On Error Resume Next


        If H.Count <> 0 Then
            For i = 0 To H.Count - 1
                H(i).DrawResults(g, MyN, Xo, Yo, MyG, MyI, SCLLOAD, ShowTransparentB, TranLevel, ShowStressCheckB, MyFontMedium, ShowReactionsB, IsCalculatedB)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns the index of the first block whose hit-test path contains pixel (MyX, MyY), or -1
    ''' when none does, and leaves only that block selected. SelectedItemChanged is set True when
    ''' any selection flag differs from its previous value and is otherwise left as the caller
    ''' passed it. The paths tested are those stored by the last Draw call.
    ''' </summary>
    Public Function DetectHeelBlocksPixel(ByRef DS As DesignSection, ByRef MyX As Integer, ByRef MyY As Integer, ByRef SelectedItemChanged As Boolean) As Integer
        On Error Resume Next
        Dim IsSELECTED() As Boolean


        DetectHeelBlocksPixel = -1
        If DS.HeelBlocks Is Nothing Then
            Exit Function
        End If
        If DS.HeelBlocks.Count = 0 Then
            Exit Function
        End If

        ' Snapshot of the old selection flags, compared with the new ones after the hit test.
        ReDim IsSELECTED(DS.HeelBlocks.Count - 1)
        For i = 0 To DS.HeelBlocks.Count - 1
            IsSELECTED(i) = DS.HeelBlocks(i).MyDetect.IsSELECTED
            DS.HeelBlocks(i).MyDetect.IsSelected = False
        Next
        ' Exit For makes the earliest block in list order win where outlines overlap.
        For i = 0 To DS.HeelBlocks.Count - 1
            If DS.HeelBlocks(i).MyDetect.IsDetected(MyX, MyY) Then
                DS.HeelBlocks(i).MyDetect.IsSelected = True
                DetectHeelBlocksPixel = i
                Exit For
            End If
        Next
        If Not DS.HeelBlocks Is Nothing Then
            For i = 0 To DS.HeelBlocks.Count - 1
                If IsSELECTED(i) <> DS.HeelBlocks(i).MyDetect.IsSelected Then
                    SelectedItemChanged = True
                    Exit For
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Appends one stage to every block; Addstage fills the new entry from the previous last stage.
    ''' </summary>
    Public Function HeelBlocks_AddStage(ByRef DS As DesignSection)
        If DS.HeelBlocks.Count <> 0 Then
            For i = 0 To DS.HeelBlocks.Count - 1
                DS.HeelBlocks(i).Addstage()
            Next
        End If
    End Function
    ''' <summary>
    ''' Removes stage MyN from every block's activation array.
    ''' </summary>
    Public Function HeelBlocks_DeleteStage(ByRef DS As DesignSection, ByRef MyN As Integer)
        If DS.HeelBlocks.Count <> 0 Then
            For i = 0 To DS.HeelBlocks.Count - 1
                DS.HeelBlocks(i).DeleteStage(MyN)
            Next
        End If
    End Function
    ''' <summary>
    ''' Copies the activation flag of stage MyN1 to stage MyN2 for each element of the array SP, up
    ''' to its upper bound.
    ''' </summary>
    Public Sub CopyStage_HeelBlocks(ByRef SP() As HeelBlock, ByVal MyN1 As Integer, ByVal MyN2 As Integer)
        On Error Resume Next
        Dim nMods As Integer
        Dim i As Integer

        nMods = SP.GetUpperBound(0)
        For i = 0 To nMods
            SP(i).IsActive(MyN2) = SP(i).IsActive(MyN1)
        Next
    End Sub

    ''' <summary>
    ''' Appends a results section: a header with the block count, a line holding the highest index
    ''' (count - 1, so -1 for an empty list), then one table per block from
    ''' WriteHeelBlockResultsTable. If reading the count fails, as with MyW set to Nothing, the
    ''' Catch writes a notice line and -1 instead, and no tables follow.
    ''' </summary>
    Public Sub WriteHeelBlockResults(ByRef MyW As List(Of HeelBlock), ByRef e As String, ByRef MyVER As Double, ByRef D As String, ByRef DS As DesignSection)
        Dim iHeel As Integer
        Dim MaxHeelNumber As Integer
        Try
            MaxHeelNumber = MyW.Count - 1
            e &= "* RESULTS FOR HEELBLOCKS (" & MaxHeelNumber + 1 & ")" & vbNewLine
            e &= MaxHeelNumber & vbNewLine
        Catch ex As Exception
            MaxHeelNumber = -1
            e &= "* Heelblocks do not exist, or results not available." & vbNewLine
            e &= MaxHeelNumber & vbNewLine
        End Try
        If MaxHeelNumber >= 0 Then
            For iHeel = 0 To MaxHeelNumber
                MyW(iHeel).WriteHeelBlockResultsTable(iHeel, e, MyVER, D, DS)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Reads the layout WriteHeelBlockResults writes: the header line is read and discarded, the
    ''' next line gives the highest block index, and each block then reads its own table. Results
    ''' are read into the existing objects, so MyW must already hold at least that many blocks.
    ''' </summary>
    Public Sub ReadHeelBlockResults(ByRef MyW As List(Of HeelBlock), ByRef nC As Integer, ByRef e As String, ByRef MyVER As Double, ByRef D As String, ByRef nFILE As Integer)
        Dim iHeel As Integer
        Dim MaxHeelNumber As Integer

        ReadFileLineAndResetN(e, nFILE, nC)
        GetTextToCharNew(e, nC, vbNewLine)
        ReadFileLineAndResetN(e, nFILE, nC)
        MaxHeelNumber = GetTextToCharNew(e, nC, vbNewLine)
        If MaxHeelNumber >= 0 Then
            For iHeel = 0 To MaxHeelNumber
                ' Each block's table reader starts at character 0 of a freshly read line.
                nC = 0
                MyW(iHeel).ReadHeelBlockResultsTable(nC, e, MyVER, D, nFILE)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Prepares blocks for analysis: first every block's MyResults is reset to one zero record per
    ''' stage (0 to nS), then IsActive is rebuilt from the connected supports. Any error jumps to
    ''' skip, leaving the remaining blocks as they were.
    ''' </summary>
    Public Sub HeelBlocks_SetActivations(ByRef DS As DesignSection)

        If DS.HeelBlocks.Count <> 0 Then

            On Error GoTo skip
            Dim nS As Integer = DS.GetNumberOfStages()
            For i = 0 To DS.HeelBlocks.Count - 1
                DS.HeelBlocks(i).ResetResults(nS)
            Next
            For i = 0 To DS.HeelBlocks.Count - 1
                DS.HeelBlocks(i).SetStageActivations(DS, i)
            Next
skip:
        End If

    End Sub

    ''' <summary>
    ''' Runs the stability check for every active block in every stage 0 to MyN. The order per block
    ''' matters: CalculateStageReactions clears MyResults(stage) and sets Wnet,
    ''' CalculateLoadFromSupports sets FactX and FactZ, base friction uses FactZ + Wnet, the demand
    ''' ratio needs all design forces, and the envelope and the support stress check read RATX.
    ''' Running a step before the one that feeds it would read zeros.
    ''' </summary>
    Public Sub HeelBlocks_Analyze(ByRef DS As DesignSection, ByRef MySoils As List(Of Soil), ByRef UserCodeIndex1 As Integer, ByRef P3 As Project3D_Deep)
        If DS.HeelBlocks.Count <> 0 Then
            Dim MyN As Integer = DS.GetNumberOfStages()
            ' Has to come first so that MyResults has an entry for every stage and IsActive
            ' reflects the current support links.
            HeelBlocks_SetActivations(DS)

            Dim iStage As Integer
            Dim iBlock As Integer
            Dim tempUSERCODE As New General_SoilCode
            Reset_SoilCode(tempUSERCODE)
            For iStage = 0 To MyN
                ' Loads stage iStage's soil code factors into tempUSERCODE; the reaction and
                ' base-friction steps read them.
                DS.Return_TempUserCode(iStage, UserCodeIndex1, tempUSERCODE)
                For iBlock = 0 To DS.HeelBlocks.Count - 1
                    If DS.HeelBlocks(iBlock).IsActive(iStage) Then
                        'each separate heelblock
                        DS.HeelBlocks(iBlock).CalculateStageReactions(iStage, DS, P3.Borings(DS.BoringIndex), MySoils, tempUSERCODE, DS.UseCustomLineMode, P3)
                        DS.HeelBlocks(iBlock).CalculateLoadFromSupports(iStage, DS, iBlock)
                        DS.HeelBlocks(iBlock).CalculateBaseFrictionAndPassValues(iStage, DS, tempUSERCODE, P3.Borings(DS.BoringIndex), MySoils, DS.UseCustomLineMode, P3)
                        DS.HeelBlocks(iBlock).CalculateDemandRatioX(iStage)
                        ' Called after each stage; stages not yet analysed still hold a RATX of
                        ' zero, so after the last stage RATX_local is the maximum over all stages.
                        DS.HeelBlocks(iBlock).SetLocalEnvelope()

                        ' Copies this stage's ratio and allowable force to every support linked to
                        ' this block.
                        DS.HeelBlocks(iBlock).PassToRakerGEO_StressCheck(DS, iBlock, iStage)
                    End If
                Next
            Next
        End If

    End Sub




    ''' <summary>
    ''' One heel block: a trapezoid with a vertical side at X, top at Z, top width Btop, bottom
    ''' width Bbot and height Height, extending to the left of X when LookLeft is True and to the
    ''' right otherwise. With IsContinuous False the blocks are separate, Width wide at spacing S,
    ''' and forces are scaled by Width, an effective passive width or S. Per-stage data lives in
    ''' IsActive and MyResults, both indexed by stage from 0 to the stage count.
    ''' </summary>
    Public Class HeelBlock
        Public Name As String
        Public Btop As Double
        Public Bbot As Double
        Public Height As Double
        Public LookLeft As Boolean
        Public Z As Double
        Public X As Double
        ''' <summary>
        ''' S is the spacing of separate blocks and is only read where IsContinuous is False.
        ''' </summary>
        Public IsContinuous As Boolean, S As Double
        Public Width As Double
        ''' <summary>
        ''' For separate blocks the passive force acts over Width + 2 * Height * PassiveHeffect,
        ''' capped at S.
        ''' </summary>
        Public PassiveHeffect As Double
        ''' <summary>
        ''' ConcIndex selects the entry of the project's Concrete array whose unit weight G gives
        ''' the self weight; DFRP multiplies the soil friction angle under the base.
        ''' </summary>
        Public ConcIndex As Integer, DFRP As Double
        ''' <summary>
        ''' Multiplies the average soil cohesion under the base to give adhesion; a negative value
        ''' counts as 0.
        ''' </summary>
        Public Cadh As Double
        ''' <summary>
        ''' One activation flag per stage, index 0 to the stage count.
        ''' </summary>
        Public IsActive() As Boolean
        ''' <summary>
        ''' One result record per stage, sized by ResetResults.
        ''' </summary>
        Public MyResults() As HeelBlockResult
        ''' <summary>
        ''' Outline used for hit testing; Draw refills it with the current shape.
        ''' </summary>
        Public MyDetect As DetectionPath
        ''' <summary>
        ''' Four corners: 0 top at X, 1 top far end, 2 bottom far end, 3 bottom at X; only
        ''' ResetPoints sets them.
        ''' </summary>
        Public Points(3) As Dpoint
        ''' <summary>
        ''' Written to the text format only from format 19.25 on.
        ''' </summary>
        Public TAG As String
        Public ConnectingRakers As Integer()
        ''' <summary>
        ''' Highest RATX over this block's stages, set by SetLocalEnvelope.
        ''' </summary>
        Public RATX_local As Double
        ''' <summary>
        ''' Starts equal to RATX_local and is raised by SetGlobalEnvelope with another list's local
        ''' values.
        ''' </summary>
        Public RATX_global As Double

        ''' <summary>
        ''' CInt(True) is -1 in Visual Basic, so with stages present IsActive starts as an empty
        ''' array and with none it holds one element; HeelBlocks_AddNewAtDesignSection resizes it
        ''' straight after through ResetStages.
        ''' </summary>
        Sub New(ByRef n As Boolean, ByVal MyTag As String)

            ReDim IsActive(CInt(n))
            ConnectingRakers = Nothing

            ' A zero path so that hit testing has an object before the first draw.
            MyDetect = New DetectionPath(0, 0, 0, 0)


            TAG = MyTag
        End Sub
        ''' <summary>
        ''' Leaves IsActive, MyResults and MyDetect as Nothing; CopyTo and the text and XML readers
        ''' use it and set the fields they read.
        ''' </summary>
        Sub New()

        End Sub
        ''' <summary>
        ''' Per-stage results. Fields ending _DES are design values: active forces multiplied by
        ''' FS_ACT, passive and base forces divided by FS_PASS. FactX and FactZ are the horizontal
        ''' and vertical support loads, FXnet and Rnet the driving and resisting horizontal totals,
        ''' RATX their ratio and tempCalcS the text of that calculation.
        ''' </summary>
        Structure HeelBlockResult
            Public Wnet As Double
            Public FwaterBottom As Double
            Public FactX As Double
            Public FactZ As Double
            Public Rpass_Xleft As Double
            Public Rpass_Xright As Double
            Public Ract_Xleft As Double
            Public Ract_Xright As Double
            Public Rpass_Xleft_DES As Double
            Public Rpass_Xright_DES As Double
            Public Ract_Xleft_DES As Double
            Public Ract_Xright_DES As Double
            Public FS_ACT As Double
            Public FS_PASS As Double
            Public Tbase As Double
            Public Tbase_DES As Double
            Public RATX As Double
            Public tempCalcS As String
            Public FXnet As Double
            Public Rnet As Double
        End Structure

        ''' <summary>
        ''' Builds the corners from X, Z, Btop, Bbot and Height. Example facing right with X = 10, Z
        ''' = 0, Btop = 5, Bbot = 3, Height = 5: (10,0), (15,0), (13,-5), (10,-5); with LookLeft the
        ''' far corners become (5,0) and (7,-5).
        ''' </summary>
        Public Sub ResetPoints()
            If LookLeft Then
                Points(0).X = X
                Points(0).Y = Z
                Points(1).X = Points(0).X - Btop
                Points(1).Y = Z
                Points(2).X = Points(0).X - Bbot
                Points(2).Y = Z - Height
                Points(3).X = X
                Points(3).Y = Z - Height
            Else
                Points(0).X = X
                Points(0).Y = Z
                Points(1).X = Points(0).X + Btop
                Points(1).Y = Z
                Points(2).X = Points(0).X + Bbot
                Points(2).Y = Z - Height
                Points(3).X = X
                Points(3).Y = Z - Height
            End If

        End Sub
        ''' <summary>
        ''' The first values apply to any unit system other than metric; metric replaces Bbot, Btop
        ''' and Height with 3, 5 and 5.
        ''' </summary>
        Public Sub SetDefault(ByRef MyI As MODprojectInfo.ProjectInformation)
            Bbot = 1.0#
            Btop = 1.5#
            Width = 1.0#
            PassiveHeffect = 1.0#
            Height = 1.5#
            S = 1.0#


            If MyI.UnitSystem = UnitType.Metric Then
                Bbot = 3.0#
                Btop = 5.0#
                Height = 5.0#
            End If
            IsContinuous = True
            ConcIndex = 0
            Cadh = 0.5
            DFRP = 0.67
        End Sub

        Public Sub Draw(ByRef g As Graphics, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As MODprojectInfo.ProjectInformation, ByVal SCLLOAD As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As System.Drawing.Font, ByRef ShowReactionsB As Boolean, ByRef IsCalculatedB As Boolean, Optional ByRef OptShowDim As Boolean = False)

            Dim i As Integer
            Dim P1 As Point
            Dim P2 As Point
            ' Inactive stages keep this dashed gray outline with no fill; an active stage switches
            ' to a solid black pen.
            Dim myPen As New Pen(Color.DimGray)
            Dim b1 As New SolidBrush(Color.DimGray)
            myPen.DashStyle = Drawing2D.DashStyle.Dash


            If Me.IsActive(MyN) Then
                myPen.DashStyle = Drawing2D.DashStyle.Solid
                myPen.Color = Color.Black
                myPen.Width = 1

                If ShowTransparentB Then
                    ' TranLevel becomes the alpha channel, from 0 (invisible) to 255 (opaque).
                    myPen.Color = Color.FromArgb(TranLevel, myPen.Color.R, myPen.Color.G, myPen.Color.B)
                    b1.Color = Color.FromArgb(TranLevel, b1.Color.R, b1.Color.G, b1.Color.B)
                End If

                If ShowStressCheckB Then
                    ' The fill colour follows the demand ratio chosen by ResultOptionB and
                    ' replaces the transparent fill set above.
                    b1.Color = HeelBlockStressColor(MyN, ResultOptionB)

                End If

            Else
                If ShowTransparentB Then
                    myPen.Color = Color.FromArgb(TranLevel, myPen.Color.R, myPen.Color.G, myPen.Color.B)
                    b1.Color = Color.FromArgb(TranLevel, b1.Color.R, b1.Color.G, b1.Color.B)
                End If
            End If


            Dim pth As New Drawing2D.GraphicsPath()

            ' World to screen: x maps to Xo + (x - Xmin) * ScaleX and y to Yo + (Ymax - y) *
            ' ScaleY, so screen y grows downward. Example: Xmin = 0, ScaleX = 10, Xo = 50 puts x =
            ' 10 at pixel 150. Point holds integers, so the results are rounded on assignment.
            P1.X = Xo + (Points(0).X - MyG.Xmin) * MyG.ScaleX
            P1.Y = Yo + (MyG.Ymax - Points(0).Y) * MyG.ScaleY
            For i = 1 To 3
                P2.X = Xo + (Points(i).X - MyG.Xmin) * MyG.ScaleX
                P2.Y = Yo + (MyG.Ymax - Points(i).Y) * MyG.ScaleY

                pth.AddLine(P1.X, P1.Y, P2.X, P2.Y)

                P1 = P2
            Next

            ' Closes the figure back to point 0, giving the four-sided outline.
            pth.CloseFigure()
            ' Only active stages are filled; the outline is drawn in either case.
            If IsActive(MyN) Then g.FillPath(b1, pth)
            g.DrawPath(myPen, pth)

            ' Optional dimensions: top width along edge 0-1, height along 0-3 with the label
            ' offset sign chosen by LookLeft, and bottom width along edge 2-3, each rounded to two
            ' decimals.
            If OptShowDim Then
                P1.X = Xo + (Points(0).X - MyG.Xmin) * MyG.ScaleX
                P1.Y = Yo + (MyG.Ymax - Points(0).Y) * MyG.ScaleY
                i = 1
                P2.X = Xo + (Points(i).X - MyG.Xmin) * MyG.ScaleX
                P2.Y = Yo + (MyG.Ymax - Points(i).Y) * MyG.ScaleY
                DrawDimension(g, Math.Min(P1.X, P2.X), P1.Y, Math.Max(P2.X, P1.X), P2.Y, 5, -10, CStr(Math.Round(Btop, 2)), Color.Red, MyFontSmall)
                i = 3
                P2.X = Xo + (Points(i).X - MyG.Xmin) * MyG.ScaleX
                P2.Y = Yo + (MyG.Ymax - Points(i).Y) * MyG.ScaleY

                If Not LookLeft Then
                    DrawDimension(g, P1.X, P1.Y, P2.X, P2.Y, 5, 10, CStr(Math.Round(Height, 2)), Color.Red, MyFontSmall)
                Else
                    DrawDimension(g, P1.X, P1.Y, P2.X, P2.Y, 5, -10, CStr(Math.Round(Height, 2)), Color.Red, MyFontSmall)
                End If
                i = 2
                P1.X = Xo + (Points(i).X - MyG.Xmin) * MyG.ScaleX
                P1.Y = Yo + (MyG.Ymax - Points(i).Y) * MyG.ScaleY

                DrawDimension(g, Math.Min(P1.X, P2.X), P1.Y, Math.Max(P2.X, P1.X), P2.Y, 5, 10, CStr(Math.Round(Bbot, 2)), Color.Red, MyFontSmall)

            End If

            ' Ratio label placed just above the top far corner; ResultOptionB 0 shows the stage
            ' RATX, 1 the block envelope and 2 the global envelope.
            If ShowStressCheckB And Me.IsActive(MyN) Then
                Dim geoText As String
                Dim MyRat As Double

                Select Case ResultOptionB
                    Case 0
                        MyRat = Me.MyResults(MyN).RATX
                    Case 1
                        MyRat = Me.RATX_local
                    Case 2
                        MyRat = Me.RATX_global
                End Select

                geoText = "GEO= " & Math.Round(MyRat, 3)
                P1.X = Xo + (Points(1).X - MyG.Xmin) * MyG.ScaleX - 10.0#
                ' When the support load points left, the label is moved left by its own measured
                ' width.
                If Me.MyResults(MyN).FactX < 0 Then
                    P1.X = Xo + (Points(1).X - MyG.Xmin) * MyG.ScaleX - g.MeasureString(geoText, MyFontSmall, 100).Width + 10.0#
                End If
                P1.Y = Yo + (MyG.Ymax - Points(0).Y) * MyG.ScaleY - MyFont.Size - 3.0#

                g.DrawString(geoText, MyFontSmall, Brushes.Black, P1.X, P1.Y)

            End If


            ' The outline just drawn is stored in MyDetect, so DetectHeelBlocksPixel tests the
            ' geometry of the last draw.
            If MyDetect Is Nothing Then MyDetect = New DetectionPath(0, 0, 0, 0)
            MyDetect.GRP.Reset()
            MyDetect.GRP.AddPath(pth, True)
            pth.Dispose()
            myPen.Dispose()
            b1.Dispose()

        End Sub

        ''' <summary>
        ''' Draws three leaders for stage MyN: passive resistance on the resisting side, active
        ''' force on the opposite side and base shear below the base. Values are design forces
        ''' divided by S for separate blocks. Nothing is drawn unless the stage is active, results
        ''' are calculated, reactions are shown and FactX is not zero.
        ''' </summary>
        Public Sub DrawResults(ByRef g As Graphics, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As MODprojectInfo.ProjectInformation, ByVal SCLLOAD As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef MyFont As System.Drawing.Font, ByRef ShowReactionsB As Boolean, ByRef IsCalculatedB As Boolean)

            If IsActive(MyN) And IsCalculatedB Then
                If ShowReactionsB Then
                    'Draw resultant out of Ract and Rpass
                    Dim xSource As Double
                    Dim ySource As Double

                    If MyResults(MyN).FactX <> 0 Then
                        ' The passive leader starts at the midpoint of the far side (corners 1 and
                        ' 2), two thirds of the height below the top.
                        xSource = (Points(1).X + Points(2).X) * 0.5
                        ySource = Z - Height * 2# / 3.0#
                        xSource = Xo + (xSource - MyG.Xmin) * MyG.ScaleX
                        ySource = Yo + (MyG.Ymax - ySource) * MyG.ScaleY

                        Dim ContFact As Double = 1.0#

                        ' For separate blocks the shown values are block forces divided by the
                        ' spacing S.
                        If Not IsContinuous Then ContFact = S

                        Dim L As Double = Math.PI
                        Dim L2 As Double = 0

                        ' The sign of FactX selects the resisting side; swapping L and L2 reverses
                        ' both horizontal leaders.
                        If MyResults(MyN).FactX < 0 Then
                            L = 0
                            L2 = Math.PI
                        End If
                        Dim MyPen1 As New Pen(Color.DarkGreen, 2)
                        ' Red marks a stage whose driving force reaches or exceeds the resistance.
                        If MyResults(MyN).RATX >= 1.0# Then MyPen1.Color = Color.Red
                        Dim MyV As Double
                        Dim MyF As Double
                        Dim RR As Double
                        MyF = MyResults(MyN).FXnet / ContFact * SCLLOAD
                        RR = MyResults(MyN).Rnet / ContFact
                        ' FactX >= 0 means the resisting passive force is on the right and the
                        ' active force on the left; a negative FactX reverses both, as in
                        ' CalculateDemandRatioX.
                        If MyResults(MyN).FactX >= 0 Then
                            RR = MyResults(MyN).Rpass_Xright_DES / ContFact
                            MyV = MyResults(MyN).Ract_Xleft_DES / ContFact
                        Else
                            RR = MyResults(MyN).Rpass_Xleft_DES / ContFact
                            MyV = MyResults(MyN).Ract_Xright_DES / ContFact
                        End If

                        Dim ToptV As Double = MyResults(MyN).Tbase_DES / ContFact
                        MyF = RR * SCLLOAD

                        DrawLeader(g, xSource, ySource, MyF, L, 10, 0, Math.Round(RR, 2) & " " & MyI.UnitWL, MyPen1, MyFont)
                        ' The active leader starts at the midpoint of the vertical side (corners 0
                        ' and 3) at the same height.
                        xSource = Xo + ((Points(0).X + Points(3).X) * 0.5 - MyG.Xmin) * MyG.ScaleX
                        MyF = MyV * SCLLOAD

                        DrawLeader(g, xSource, ySource, MyF, L2, 10, 0, Math.Round(MyV, 2) & " " & MyI.UnitWL, MyPen1, MyFont)

                        ' The base shear leader starts at the midpoint of the base edge, 7 pixels
                        ' below it on screen.
                        xSource = Xo + ((Points(2).X + Points(3).X) * 0.5 - MyG.Xmin) * MyG.ScaleX
                        MyF = ToptV * SCLLOAD
                        ySource = Yo + (MyG.Ymax - (Z - Height)) * MyG.ScaleY + 7

                        DrawLeader(g, xSource, ySource, MyF, L, 10, 0, Math.Round(ToptV, 2) & " " & MyI.UnitWL, MyPen1, MyFont)



                    End If
                End If
            End If

        End Sub
        ''' <summary>
        ''' Converts lengths by factor U.L and, when DoRound is set, rounds them to U.rL decimals.
        ''' ResetPoints then rebuilds the corners, without which the outline would keep coordinates
        ''' in the old units. Results and material settings are not converted here.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)

            Btop *= U.L
            Bbot *= U.L
            Height *= U.L
            Z *= U.L
            X *= U.L
            S *= U.L
            Width *= U.L

            If DoRound Then
                Btop = Math.Round(Btop, U.rL)
                Bbot = Math.Round(Bbot, U.rL)
                Height = Math.Round(Height, U.rL)
                Z = Math.Round(Z, U.rL)
                X = Math.Round(X, U.rL)
                S = Math.Round(S, U.rL)
                Width = Math.Round(Width, U.rL)
            End If
            ResetPoints()

        End Sub

        ''' <summary>
        ''' Chooses the ratio as Draw does and maps it to a colour through interpolatedColor. If
        ''' anything throws, for example MyResults having no entry for MyN, the exception is
        ''' swallowed and the function returns the default Color value, Color.Empty.
        ''' </summary>
        Public Function HeelBlockStressColor(ByRef MyN As Integer, ByRef StressResultB As Integer) As Color
            Dim MyRat As Double
            Try
                Select Case StressResultB
                    Case 0
                        MyRat = MyResults(MyN).RATX
                    Case 1
                        MyRat = Me.RATX_local
                    Case 2
                        MyRat = Me.RATX_global
                End Select

                HeelBlockStressColor = interpolatedColor(MyRat)
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' The new last stage copies the previous last one; for example, flags [True, False] become
        ''' [True, False, False].
        ''' </summary>
        Public Sub Addstage()
            Dim MyN As Integer = IsActive.GetUpperBound(0)

            MyN += 1
            ReDim Preserve IsActive(MyN)
            IsActive(MyN) = IsActive(MyN - 1)
        End Sub
        ''' <summary>
        ''' A block keeps at least one stage: with upper bound 0 the call returns without removing
        ''' anything.
        ''' </summary>
        Public Sub DeleteStage(ByVal n As Integer)
            Dim MyN As Integer = IsActive.GetUpperBound(0)
            If MyN <= 0 Then Exit Sub
            Array_RemoveItem(IsActive, n)
        End Sub
        ''' <summary>
        ''' Opens a slot after stage n by shifting later flags up one, walking downward so nothing
        ''' is overwritten before it is copied. Example with flags a,b,c,d and n = 1: Addstage gives
        ''' a,b,c,d,d, and the loop gives a,b,c,c,d, so the new stage 2 starts with the old stage 2
        ''' value.
        ''' </summary>
        Public Sub InsertStage(ByRef n As Integer)
            Dim i As Integer
            Dim MyN As Integer = IsActive.GetUpperBound(0)

            Addstage()
            For i = MyN To n + 1 Step -1
                CopyStage(i, i + 1)
            Next i
        End Sub
        Public Sub CopyStage(ByRef n1 As Integer, ByRef n2 As Integer)
            IsActive(n2) = IsActive(n1)
        End Sub
        ''' <summary>
        ''' Sets the upper bound to n, keeping existing flags; new entries are False and shrinking
        ''' drops the last ones.
        ''' </summary>
        Public Sub ResetStages(ByVal n As Integer)
            ReDim Preserve IsActive(n)
        End Sub
        ''' <summary>
        ''' Discards all previous results and leaves n + 1 zero records.
        ''' </summary>
        Public Sub ResetResults(ByRef n As Integer)
            ReDim MyResults(n)
        End Sub

        ''' <summary>
        ''' Replaces H2 with a new block holding this block's geometry, material values, activations
        ''' and TAG. Results are not copied: H2.MyResults is sized but zero, its envelopes are zero,
        ''' it gets a fresh MyDetect and ResetPoints rebuilds its corners. With On Error Resume
        ''' Next, a failing line is skipped and copying continues.
        ''' </summary>
        Public Sub CopyTo(ByRef H2 As HeelBlock)
            Dim i As Integer
            H2 = New HeelBlock
            On Error Resume Next
            H2.name = Me.name
            H2.Btop = Me.Btop
            H2.Bbot = Me.Bbot
            H2.Height = Me.Height
            H2.LookLeft = Me.LookLeft
            H2.Z = Me.Z
            H2.X = Me.X
            H2.IsContinuous = Me.IsContinuous
            H2.S = Me.S
            H2.Width = Me.Width
            H2.PassiveHeffect = Me.PassiveHeffect
            H2.ConcIndex = Me.ConcIndex
            H2.DFRP = Me.DFRP
            H2.Cadh = Me.Cadh
            Dim nS As Integer = Me.IsActive.GetUpperBound(0)
            H2.ResetStages(nS)
            H2.ResetResults(nS)
            H2.ResetPoints()
            H2.MyDetect = New DetectionPath(0, 0, 0, 0)
            For i = 0 To nS
                H2.IsActive(i) = Me.IsActive(i)

            Next
            H2.TAG = Me.TAG
        End Sub

        ''' <summary>
        ''' Text layout: name line; Btop, Bbot, Height, LookLeft, Z, X, IsContinuous, S, Width,
        ''' PassiveHeffect, ConcIndex, DFRP and Cadh on one line separated by DIVS; the stage upper
        ''' bound; one flag per line; and, from format 19.25, the TAG line. FromString reads the
        ''' same order, so both have to change together.
        ''' </summary>
        Public Function ToString(ByRef MyVER As Double, ByRef DIVS As String) As String
            Dim i As Integer

            ' An empty name is replaced by a single space on the object itself before it is
            ' written.
            If Me.name = "" Then Me.name = " "

            ToString = Me.name & vbNewLine

            ToString &= Me.Btop & DIVS
            ToString &= Me.Bbot & DIVS

            ToString &= Me.Height & DIVS
            ToString &= Me.LookLeft & DIVS

            ToString &= Me.Z & DIVS

            ToString &= Me.X & DIVS
            ToString &= Me.IsContinuous & DIVS


            ToString &= Me.S & DIVS
            ToString &= Me.Width & DIVS
            ToString &= Me.PassiveHeffect & DIVS
            ToString &= Me.ConcIndex & DIVS
            ToString &= Me.DFRP & DIVS
            ToString &= Me.Cadh & vbNewLine

            ' The stage line holds the upper bound, so nS + 1 flag lines follow it.
            Dim nS As Integer = Me.IsActive.GetUpperBound(0)
            ToString &= nS & vbNewLine
            For i = 0 To nS
                ToString &= Me.IsActive(i) & vbNewLine
            Next

            If MyVER >= 19.25 Then
                'version 19.25
                ToString &= Me.TAG & vbNewLine

            End If


        End Function
        ''' <summary>
        ''' Reads what ToString writes, field by field, moving the cursor n through e; the text
        ''' values are converted implicitly to the field types. The order and the 19.25 threshold
        ''' must match ToString. Points are not stored, so ResetPoints rebuilds them at the end.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef MyVER As Double, ByRef DIVS As String, ByRef n As Integer)
            Dim i As Integer
            Dim nS As Integer


            If Me.name = "" Then Me.name = " "
            ' The name runs to the line break; the geometry values are separated by DIVS, and Cadh
            ' closes its line.
            Me.name = GetTextToCharNew(e, n, vbNewLine)


            Me.Btop = GetTextToCharNew(e, n, DIVS)

            Me.Bbot = GetTextToCharNew(e, n, DIVS)


            Me.Height = GetTextToCharNew(e, n, DIVS)
            Me.LookLeft = CBool(GetTextToCharNew(e, n, DIVS))

            Me.Z = GetTextToCharNew(e, n, DIVS)

            Me.X = GetTextToCharNew(e, n, DIVS)

            Me.IsContinuous = CBool(GetTextToCharNew(e, n, DIVS))

            Me.S = GetTextToCharNew(e, n, DIVS)
            Me.Width = GetTextToCharNew(e, n, DIVS)
            Me.PassiveHeffect = GetTextToCharNew(e, n, DIVS)
            Me.ConcIndex = GetTextToCharNew(e, n, DIVS)
            Me.DFRP = GetTextToCharNew(e, n, DIVS)
            Me.Cadh = GetTextToCharNew(e, n, vbNewLine)

            ' The stage upper bound comes first so that ResetStages can size IsActive before the
            ' flags are read.
            nS = CInt(GetTextToCharNew(e, n, vbNewLine))
            ResetStages(nS)
            For i = 0 To nS
                Me.IsActive(i) = GetTextToCharNew(e, n, vbNewLine)
            Next


            If MyVER >= 19.25 Then
                'version 19.25
                Me.TAG = GetTextToCharNew(e, n, vbNewLine)
            End If


            ResetPoints()
        End Sub

        ''' <summary>
        ''' Computes the soil forces on both sides of the block for stage MyN. On each side that has
        ''' soil above the base, a vertical line of 11 points from the surface (capped at Z) down to
        ''' the base gets soil properties and vertical stresses, and is integrated into an active
        ''' and a passive force. Separate blocks then scale these by width, the design values apply
        ''' the factors, and Wnet is the self weight less the uplift water force.
        ''' </summary>
        Public Sub CalculateStageReactions(ByRef MyN As Integer, ByRef DS As DesignSection, ByVal MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef UseCustomLineMode As Boolean, ByRef p3 As Project3D_Deep)
            Dim L As Double
            Dim R As Double
            Dim myX1 As Double
            Dim myX2 As Double
            Dim MyZL As Double
            Dim MyZR As Double
            Dim MyRESULT As New HeelBlockResult
            Dim NL As Dpoint
            Dim NR As Dpoint
            Dim NT As Integer
            Dim MyResultY As Double

            Dim PassiveSoilYOffset As Double, FS_ACT As Double
            Dim G0 As Double, G1 As Double, FS_PASS As Double
            Dim iL As Integer, iR As Integer, iTOP As Integer, iBOT As Integer

            Dim MyLeftRtline As RT_Line
            Dim MyRightRtline As RT_Line
            Try


                ' Replaces the stage record with a zero one, so values from an earlier run are
                ' cleared; this is why the other analysis steps run after this one.
                MyResults(MyN) = MyRESULT
                NT = 10
                MyResultY = 0.0#


                FS_ACT = 1.0#
                FS_PASS = 1.0
                ' FS_PASS is the stage's heel-block resistance factor, at least 1; FS_ACT stays 1
                ' unless a soil code applies.
                FS_PASS = Math.Max(DS.Staging(0).S(MyN).FS_RES_HeelBlocks, 1.0#)
                ' When the stage uses a soil code, or stage 0 enables multiple codes, both factors
                ' come from the code set, without the lower bound of 1.
                If DS.Staging(0).S(MyN).SoilCode_Use Or DS.Staging(0).S(0).UseMultipleCodes Then
                    FS_ACT = tempUserCode.S(0).F_DriveEarth
                    FS_PASS = tempUserCode.S(0).F_RES
                End If
                MyResults(MyN).FS_ACT = FS_ACT
                MyResults(MyN).FS_PASS = FS_PASS

                ' iL and iR are the top corners on the left and right; iBOT is the bottom corner
                ' under iL and iTOP the bottom corner under iR. Facing right, iL is the vertical
                ' side; facing left, iR is.
                If Not LookLeft Then
                    iL = 0
                    iBOT = 3
                    iR = 1
                    iTOP = 2
                Else
                    iR = 0
                    iTOP = 3
                    iL = 1
                    iBOT = 2
                End If

                MyZL = Y_SurfaceGeneral(MyN, Points(iL).X, DS, p3)

                ' With the ground at or below the base there is no soil on this side, so its
                ' forces stay zero.
                If MyZL <= Z - Height Then
                    'there is no tendency to rotate
                    GoTo Calcr
                End If

                ' The surface is sampled at Height/3 and 3 * Height beyond the corner. Example:
                ' Height = 3 and corner x = 10 give samples at 9 and 1.
                myX1 = Points(iL).X - Height / 3.0#
                myX2 = Points(iL).X - Height * 3.0#
                L = Y_SurfaceGeneral(MyN, myX1, DS, p3)

                R = Y_SurfaceGeneral(MyN, myX2, DS, p3)
                ' G0 and G1 are surface slopes in radians seen from the corner; a surface 0.5
                ' higher at x = 9 gives G0 = atan(0.5 / 1), about 0.464.
                G0 = Math.Atan((L - Y_SurfaceGeneral(MyN, Points(iL).X, DS, p3)) / (Points(iL).X - myX1))
                G1 = Math.Atan((R - Y_SurfaceGeneral(MyN, Points(iL).X, DS, p3)) / (Points(iL).X - myX2))
                ' Inclination of the side face from vertical, rounded to 4 decimals. Example
                ' facing left with Btop = 5, Bbot = 3, Height = 5: atan(2 / 5), about 0.3805; a
                ' vertical side gives 0.
                PassiveSoilYOffset = Math.Round(Math.Atan(Math.Abs(Points(iL).X - Points(iBOT).X) / (Points(iL).Y - Points(iBOT).Y)), 4)

                ' NT = 10 segments, so the line has 11 points, from the lower of the surface and
                ' the block top down to the base.
                MyLeftRtline.np = NT
                Redim_RT_Line(MyLeftRtline, 0, False)
                NR.X = Points(iL).X
                NL.X = NR.X
                NL.Y = Math.Min(MyZL, Z)
                NR.Y = (Z - Height)
                RTlineSetPoints(MyLeftRtline, NL, NR, 1, 0)
                PassRTlineProperties(MyLeftRtline, MyN, MyB, MySoils, tempUserCode, DS.ProjectInfo.UnitSystem, DS, UseCustomLineMode, p3)
                RTlineSetVerticalStresses(MyLeftRtline, DS, 0, MyN, MyB, MySoils, UseCustomLineMode, tempUserCode, p3)
                ' Active force uses the near slope G0; passive force uses the far slope G1 and the
                ' face inclination.
                MyResults(MyN).Ract_Xleft = RTline_ComputeFKa(MyLeftRtline, G0, 0)
                MyResults(MyN).Rpass_Xleft = RTline_ComputeFKp(MyLeftRtline, G1, 0, PassiveSoilYOffset)

Calcr:
                ' The right side mirrors the left, with slopes sampled to the right of the corner.
                MyZR = Y_SurfaceGeneral(MyN, Points(iR).X, DS, p3)


                If MyZR <= Z - Height Then
                    'there is no tendency to rotate
                    GoTo Plotresults
                End If
                myX1 = Points(iR).X + Height / 3.0#
                myX2 = Points(iR).X + Height * 3.0#
                L = Y_SurfaceGeneral(MyN, myX1, DS, p3)

                R = Y_SurfaceGeneral(MyN, myX2, DS, p3)

                G0 = Math.Atan((L - Y_SurfaceGeneral(MyN, Points(iR).X, DS, p3)) / (myX1 - Points(iR).X))
                G1 = Math.Atan((R - Y_SurfaceGeneral(MyN, Points(iR).X, DS, p3)) / (myX2 - Points(iR).X))

                ' Face inclination between iR and the bottom corner under it.
                PassiveSoilYOffset = Math.Round(Math.Atan(Math.Abs(Points(iR).X - Points(iTOP).X) / (Points(iR).Y - Points(iTOP).Y)), 4)

                MyRightRtline.np = NT
                Redim_RT_Line(MyRightRtline, 0, False)
                NR.X = Points(iR).X
                NL.X = NR.X
                NL.Y = Math.Min(MyZR, Z)
                NR.Y = (Z - Height)

                RTlineSetPoints(MyRightRtline, NL, NR, -1, 0)

                PassRTlineProperties(MyRightRtline, MyN, MyB, MySoils, tempUserCode, DS.ProjectInfo.UnitSystem, DS, UseCustomLineMode, p3)
                RTlineSetVerticalStresses(MyRightRtline, DS, 0, MyN, MyB, MySoils, UseCustomLineMode, tempUserCode, p3)

                MyResults(MyN).Ract_Xright = RTline_ComputeFKa(MyRightRtline, G0, 0)
                MyResults(MyN).Rpass_Xright = RTline_ComputeFKp(MyRightRtline, G1, 0, PassiveSoilYOffset)

Plotresults:

                ' Separate blocks: active forces act over Width, passive forces over Helem.
                ' Example: Width = 1, Height = 1.5, PassiveHeffect = 1 gives 4, so S = 3 yields
                ' Helem = 3 and S = 5 yields 4.
                If Not IsContinuous Then
                    MyResults(MyN).Ract_Xright *= Width
                    MyResults(MyN).Ract_Xleft *= Width

                    Dim Helem As Double = Math.Min(S, Width + 2.0# * Height * PassiveHeffect)

                    MyResults(MyN).Rpass_Xleft *= Helem
                    MyResults(MyN).Rpass_Xright *= Helem
                End If
                ' Design values: active times FS_ACT, passive divided by FS_PASS. Example:
                ' Ract_Xleft = 20 with FS_ACT = 1.35 gives 27; Rpass_Xright = 60 with FS_PASS =
                ' 1.5 gives 40.
                MyResults(MyN).Ract_Xleft_DES = MyResults(MyN).Ract_Xleft * FS_ACT
                MyResults(MyN).Rpass_Xleft_DES = MyResults(MyN).Rpass_Xleft / FS_PASS

                MyResults(MyN).Ract_Xright_DES = MyResults(MyN).Ract_Xright * FS_ACT
                MyResults(MyN).Rpass_Xright_DES = MyResults(MyN).Rpass_Xright / FS_PASS

                Dim w1 As Double = ReturnSelfWeight(DS.ProjectInfo, p3.Concrete)
                Dim w2 As Double = CalculateBottomWaterForce(MyN, DS)

                ' Net weight never goes below zero: self weight 100 with uplift 30 gives 70, and
                ' uplift 120 gives 0.
                MyResults(MyN).Wnet = Math.Max(w1 - w2, 0.0#)
                MyResults(MyN).FwaterBottom = w2

            Catch ex As Exception
                ' An error is shown in a message box; the record keeps whatever was set before the
                ' failure.
                MsgBox(ex.ToString, , MyProgName & ":  Heelblock error")
            End Try


        End Sub
        ''' <summary>
        ''' Fills cohesion, friction angle and reloading modulus on the i and j faces of each point
        ''' of RL from the soil found there. myConv is 1000 for metric and the project's ConvC for
        ''' other unit systems; it divides cohesion in most branches.
        ''' </summary>
        Private Sub PassRTlineProperties(ByRef RL As RT_Line, ByRef MyN As Integer, ByRef MyB1 As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByVal MyU As Integer, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef p3 As Project3D_Deep)
            Dim i As Integer

            Dim MyS As Soil

            Dim jMax As Integer
            Dim myConv As Double = 1000.0#
            If MyU >= UnitType.Imperial Then myConv = p3.GeneralInfo.ConvC
            Dim temp As New Boring(False, False)


            ' The boring is copied into temp, and GenerateEquivalentBoringAtX below writes into
            ' temp rather than MyB1.
            MyB1.CopyTo(temp, False, False)
            If UseCustomLineMode Then
                ' In custom layer-line mode, temp becomes the boring equivalent to the layer lines
                ' at the line's x.
                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, RL.xp(0), DS, temp, MySoils, p3)
            End If


            jMax = RL.yp.GetUpperBound(0)
            For i = 0 To jMax
                MyS = SoilAt_XYZ_DS(MyN, RL.xp(i), RL.yp(i), DS, temp, MySoils, tempUserCode, True, False, False, False, p3.Slabs, p3, 0.0#)
                ' L holds a Boolean; in the numeric tests below, True compares as -1 and False as
                ' 0.
                Dim L As Boolean = temp.Is_At_LayerChange(RL.yp(i))  'disabled to comply with data entry
                ' Lines built in this class start above the base and end at it, so their end
                ' elevations differ and they take the Else branch.
                If RL.yp(0) = RL.yp(jMax) Then
                    RL.ci(i) = MyS.c * DS.ProjectInfo.ConvC
                    RL.cj(i) = MyS.c * DS.ProjectInfo.ConvC
                    RL.fri(i) = MyS.FR
                    RL.frj(i) = MyS.FR
                    RL.EurI(i) = MyS.E * MyS.rEur
                    If L > 1 Then
                        MyS = SoilAt_XYZ_DS(MyN, RL.xp(i), RL.yp(i) - 0.01, DS, temp, MySoils, tempUserCode, True, False, False, False, p3.Slabs, p3, 0.0#)
                        RL.ci(i) = MyS.c / myConv
                        RL.cj(i) = MyS.c / myConv
                        RL.fri(i) = MyS.FR
                        RL.frj(i) = MyS.FR
                        RL.EurJ(i) = MyS.E * MyS.rEur
                    End If
                Else


                    ' A point at a layer change gets the same soil on both faces.
                    If L = -1 Then
                        RL.ci(i) = MyS.c / myConv
                        RL.cj(i) = MyS.c / myConv
                        RL.fri(i) = MyS.FR
                        RL.frj(i) = MyS.FR
                        RL.EurJ(i) = MyS.E * MyS.rEur
                    End If
                    If L > 1 Then
                        MyS = SoilAt_XYZ_DS(MyN, RL.xp(i), RL.yp(i) + 0.01, DS, temp, MySoils, tempUserCode, True, False, False, False, p3.Slabs, p3, 0.0#)
                        RL.ci(i) = MyS.c / myConv

                        RL.fri(i) = MyS.FR
                        MyS = SoilAt_XYZ_DS(MyN, RL.xp(i), RL.yp(i) - 0.01, DS, temp, MySoils, tempUserCode, True, False, False, False, p3.Slabs, p3, 0.0#)

                        RL.cj(i) = MyS.c / myConv

                        RL.frj(i) = MyS.FR
                        RL.EurJ(i) = MyS.E * MyS.rEur
                    End If
                End If
            Next
        End Sub


        ''' <summary>
        ''' Spreads RL.np + 1 points evenly from P1 to P2, both ends included, and gives every point
        ''' the same direction flags. Example: np = 10 from y = 0 to y = -5 gives Dy = -0.5 and
        ''' points 0, -0.5 down to -5. The arrays redimensioned here are replaced, so existing
        ''' values are lost.
        ''' </summary>
        Private Sub RTlineSetPoints(ByRef RL As RT_Line, ByRef P1 As Dpoint, ByRef P2 As Dpoint, ByVal xDIR As Integer, ByVal yDIR As Integer)
            Dim d As Double = Math.Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2)
            Dim dx As Double
            Dim Dy As Double
            Dim i As Integer

            ReDim RL.yp(RL.np)
            ReDim RL.xp(RL.np)

            ReDim RL.an(RL.np)
            ReDim RL.xDir(RL.np)
            ReDim RL.yDir(RL.np)
            ReDim RL.IsAtBot(RL.np)
            ReDim RL.IsKey(RL.np)
            ReDim RL.EurI(RL.np)
            ReDim RL.EurJ(RL.np)

            Dim an As Double

            dx = (P2.X - P1.X) / (RL.np)
            Dy = (P2.Y - P1.Y) / (RL.np)
            For i = 0 To RL.yp.GetUpperBound(0)

                RL.xp(i) = P1.X + dx * i
                RL.yp(i) = P1.Y + Dy * i
                RL.an(i) = an
                RL.xDir(i) = xDIR
                RL.yDir(i) = yDIR
                RL.IsKey(i) = False
                RL.IsAtBot(i) = False
            Next i



        End Sub
        ''' <summary>
        ''' For each point of RL: total vertical stress from SVE, pore pressure from Water_UatXYZ,
        ''' and their difference as effective stress, all stored in column iMyN.
        ''' </summary>
        Private Sub RTlineSetVerticalStresses(ByRef RL As RT_Line, ByRef DS As DesignSection, ByRef iMyN As Integer, ByRef MyN As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef UseCustomlineMode As Boolean, ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep)


            Dim WMAX As Double
            Dim i As Integer
            Dim L As Integer
            If RL.yp Is Nothing Then Exit Sub
            ' The water elevation is read once at the top point's x and used for every point.
            WMAX = Water_EL(MyN, RL.xp(0), DS, L, DS.Staging(0).S(MyN))

            For i = 0 To RL.yp.GetUpperBound(0)


                RL.svt(i, iMyN) = SVE(P3.Slabs, MyN, RL.xp(i), RL.yp(i), WMAX, 0.0#, MyB, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, UseCustomlineMode, tempUserCode, False, P3)

                RL.up(i, iMyN) = MODwater.Water_UatXYZ(MyN, DS, RL.xp(i), RL.yp(i), 0#, DS.ProjectInfo)


                RL.sve(i, iMyN) = RL.svt(i, iMyN) - RL.up(i, iMyN)
            Next
        End Sub

        ''' <summary>
        ''' Active force on a vertical face (wall angle pi/2) with surface slope aSUR. Each point
        ''' gets a face i and face j stress from Coulomb Ka, and the stresses are integrated down
        ''' the line with the trapezoid rule. Stresses are read and written in column MyN, which
        ''' callers pass as 0 to match RTlineSetVerticalStresses.
        ''' </summary>
        Private Function RTline_ComputeFKa(ByRef RL As RT_Line, ByRef aSUR As Double, ByRef MyN As Integer) As Double

            Dim kA As Double
            Dim i As Integer
            Dim AWALL As Double = 0.5 * Math.PI
            Dim Vol As Double


            If RL.yp Is Nothing Then
                RTline_ComputeFKa = 0.0#
                Exit Function
            End If

            For i = 0 To RL.yp.GetUpperBound(0)

                kA = Coulomb_Ka(RL.fri(i), AWALL, aSUR, 0.0#, True, True)

                ' Negative stress from cohesion is cut to zero. Example: Ka = 0.333, effective
                ' stress 30 and c = 10 give 10 - 2 * 10 * 0.577 = -1.5, stored as 0.
                RL.sxi(i, MyN) = Math.Max(kA * RL.sve(i, MyN) - 2 * RL.ci(i) * Math.Sqrt(kA), 0.0#)
                kA = Coulomb_Ka(RL.frj(i), AWALL, aSUR, 0.0#, True, True)

                RL.sxj(i, MyN) = Math.Max(kA * RL.sve(i, MyN) - 2 * RL.cj(i) * Math.Sqrt(kA), 0.0#)

            Next i

            ' Each segment pairs the j stress at its top point with the i stress at its bottom
            ' point. Example: 0 and 10 over a 0.5 step add 2.5.
            For i = 0 To RL.yp.GetUpperBound(0) - 1
                Vol += Math.Max((0.5 * (RL.sxj(i, MyN) + RL.sxi(i + 1, MyN)) * Math.Abs(RL.yp(i) - RL.yp(i + 1))), 0.0#)
            Next i

            RTline_ComputeFKa = Vol

        End Function
        ''' <summary>
        ''' Passive force: like RTline_ComputeFKa, but with Coulomb Kp, a face tilted by Awall from
        ''' vertical, and cohesion adding to the stress.
        ''' </summary>
        Private Function RTline_ComputeFKp(ByRef RL As RT_Line, ByRef aSUR As Double, ByRef MyN As Integer, ByVal Awall As Double) As Double

            Dim kP As Double
            Dim i As Integer
            Dim wallAngle As Double
            Dim Vol As Double


            If RL.yp Is Nothing Then
                RTline_ComputeFKp = 0.0#
                Exit Function
            End If

            ' Only the size of the face inclination counts, so left and right faces with the same
            ' tilt give the same wall angle.
            wallAngle = Math.Abs(Awall) + 0.5 * Math.PI

            For i = 0 To RL.yp.GetUpperBound(0)
                kP = Coulomb_Kp(RL.fri(i), aSUR, wallAngle, 0, True, True, 0, 0)


                ' Example: Kp = 3 and effective stress 30 with no cohesion give 90.
                RL.sxi(i, MyN) = kP * RL.sve(i, MyN) + 2 * RL.ci(i) * Math.Sqrt(kP)
                kP = Coulomb_Kp(RL.frj(i), aSUR, wallAngle, 0, True, True, 0, 0)

                RL.sxj(i, MyN) = kP * RL.sve(i, MyN) + 2 * RL.cj(i) * Math.Sqrt(kP)


            Next i

            For i = 0 To RL.yp.GetUpperBound(0) - 1
                Vol += Math.Max((0.5 * (RL.sxj(i, MyN) + RL.sxi(i + 1, MyN)) * Math.Abs(RL.yp(i) - RL.yp(i + 1))), 0.0#)
            Next i

            RTline_ComputeFKp = Vol

        End Function

        ''' <summary>
        ''' Self weight from the trapezoid area times the unit weight of Concrete(ConcIndex);
        ''' separate blocks also multiply by Width. Example: Height 5, Btop 5, Bbot 3 give area 0.5
        ''' * 5 * 8 = 20.
        ''' </summary>
        Private Function ReturnSelfWeight(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Concrete() As StructuralMaterial) As Double
            Dim Ab As Double = 0.5 * Me.Height * (Me.Btop + Me.Bbot)
            If Not Me.IsContinuous Then
                Ab = Ab * Me.Width
            End If
            Return Ab * Concrete(Me.ConcIndex).G
        End Function
        ''' <summary>
        ''' Uplift from water: the higher water elevation at the two bottom corners sets the
        ''' submerged part of the trapezoid, and that area times the stage water unit weight and
        ''' ConvG is the force, times Width for separate blocks. Water below the base gives 0.
        ''' </summary>
        Private Function CalculateBottomWaterForce(ByRef MyN As Integer, ByRef DS As DesignSection) As Double
            Dim WL As Double
            Dim WR As Double

            WL = Water_EL(MyN, Points(2).X, DS, 0, DS.Staging(0).S(MyN))
            WR = Water_EL(MyN, Points(3).X, DS, 0, DS.Staging(0).S(MyN))
            Dim WY As Double = Math.Max(WL, WR)


            Dim Ab As Double

            ' The submerged area uses the width interpolated between Bbot at the base and Btop at
            ' the top. Example: Btop 5, Bbot 3, Height 5, water 2 above the base: 0.5 * 2 * (6 + 2
            ' * 2 / 5) = 6.8.
            If WY >= Z - Height And WY < Z Then
                'triangle
                Ab = 0.5 * (WY - (Z - Height)) * (2.0# * Bbot + (Btop - Bbot) * (WY - (Z - Height)) / Height)
            ElseIf WY >= Z Then
                Ab = 0.5 * Height * (Bbot + Btop)
            End If
            CalculateBottomWaterForce = Ab * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
            If Not Me.IsContinuous Then
                CalculateBottomWaterForce *= Me.Width

            End If
        End Function
        ''' <summary>
        ''' Checks whether the far end of the support's free length lies inside the block and, if
        ''' not, re-aims the support at the block and adds 0.25 to its free length. Rakers aim at
        ''' corner 0, internal braces at the average of the four corners; other support types are
        ''' left alone.
        ''' </summary>
        Public Sub ConnectRakerSupportToHeelBlock(ByRef SP As Support, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim X1 As Double
            Dim Z1 As Double
            Dim MyAng As Double
            MyAng = SP.Angle * Math.PI / 180.0#

            ' The free length runs back from the support position along its angle. Example: Lfree
            ' = 5 at 143.13 degrees from (0, 0) ends at (4, -3).
            X1 = SP.X - SP.Lfree * Math.Cos(MyAng)
            Z1 = SP.Z - SP.Lfree * Math.Sin(MyAng)

            If Not PointInPolygon(Me.Points, X1, Z1) Then

                If SP.Type = SupportType.Raker Then

                    X1 = Points(0).X
                    Z1 = Points(0).Y
                    ' The 180 degrees are added so the free length points from the support toward
                    ' the corner. Example: support (0, 0) and corner (4, -3) give atan(-0.75) =
                    ' -36.87, then 143.13, and Lfree = 5 + 0.25.
                    SP.Angle = Math.Round(Math.Atan((SP.Z - Z1) / (SP.X - X1)) * 180.0# / Math.PI + 180.0#, 3)
                    SP.Lfree = Math.Round(Math.Sqrt((SP.X - X1) ^ 2 + (SP.Z - Z1) ^ 2), 3) + 0.25

                ElseIf SP.Type = SupportType.InternalBrace Then
                    'central point

                    Dim MxN As Integer = Points.GetUpperBound(0)
                    X1 = 0.0#
                    Z1 = 0.0#
                    Dim i As Integer
                    For i = 0 To MxN
                        X1 += Points(i).X
                        Z1 += Points(i).Y
                    Next
                    ' Average of the four corners, used as the brace target.
                    X1 *= 1 / (MxN + 1)
                    Z1 *= 1 / (MxN + 1)

                    SP.Angle = Math.Round(Math.Atan((SP.Z - Z1) / (SP.X - X1)) * 180.0# / Math.PI, 3)
                    ' atan covers only -90 to 90 degrees, so a target to the right of the support
                    ' needs the extra 180.
                    If X1 > SP.X Then

                        SP.Angle += 180.0#
                    End If
                    SP.Lfree = Math.Round(Math.Sqrt((SP.X - X1) ^ 2 + (SP.Z - Z1) ^ 2), 3) + 0.25
                    SP.Lfix = 0.0#
                Else
                    'angle not adjusted
                End If
            Else
                'bolt angle is ok.
                'wall adjusted only

            End If


        End Sub
        ''' <summary>
        ''' Sums the loads of all rakers and internal braces linked to this block into FactX and
        ''' FactZ for stage MyN, after clearing both. Each support force per unit length, Fx / S, is
        ''' resolved by the support angle and multiplied by the block spacing for separate blocks.
        ''' Internal braces enter with the opposite sign.
        ''' </summary>
        Public Sub CalculateLoadFromSupports(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyIndex As Integer)

            Dim rAngle As Double
            Dim FS As Double
            Dim FX As Double
            Dim FZ As Double
            Dim contFact As Double
            Dim i As Integer

            MyResults(MyN).FactX = 0.0#
            MyResults(MyN).FactZ = 0.0#
            If DS.Supports.Count = 0 Then Exit Sub

            For i = 0 To DS.Supports.Count - 1
                Dim myOK As Boolean = False
                Dim CompressedFactor As Double = 1.0#

                If DS.Supports(i).Type = SupportType.Raker And DS.Supports(i).IsConnectedToHeelBlock Then myOK = True

                If DS.Supports(i).Type = SupportType.InternalBrace And DS.Supports(i).IsConnectedToHeelBlock Then
                    myOK = True
                    CompressedFactor = -1.0#
                End If
                If myOK Then

                    If DS.Supports(i).HeelBlockConnectionIndex = MyIndex Then
                        rAngle = DS.Supports(i).Angle * Math.PI / 180.0#
                        FS = DS.Supports(i).S

                        contFact = 1.0#
                        If Not Me.IsContinuous Then contFact = Me.S
                        ' Example: Fx = 100 at 143.13 degrees with support spacing 2 on a
                        ' continuous block gives FactX = -100 * (-0.8) / 2 = 40 and FactZ = 100 *
                        ' 0.6 / 2 = 30.
                        MyResults(MyN).FactX += -DS.Supports(i).Fx(MyN) * Math.Cos(rAngle) * contFact / FS * CompressedFactor
                        MyResults(MyN).FactZ += DS.Supports(i).Fx(MyN) * Math.Sin(rAngle) * contFact / FS * CompressedFactor

                    End If
                End If
            Next

        End Sub
        Public Sub CalculateBaseFrictionAndPassValues(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef UseCustomLineMode As Boolean, ByRef p3 As Project3D_Deep)

            ' Relies on FactZ and Wnet for this stage, so CalculateLoadFromSupports and
            ' CalculateStageReactions have to run first.
            MyResults(MyN).Tbase = CalculateBaseFriction(MyN, DS, tempUserCode, p3.Borings(DS.BoringIndex), MySoils, DS.UseCustomLineMode, p3)
            Dim FS_PASS As Double = 1.0#
            ' The factor comes from the same source as FS_PASS in CalculateStageReactions, with
            ' the same lower bound of 1.
            FS_PASS = Math.Max(DS.Staging(0).S(MyN).FS_RES_HeelBlocks, 1.0#)
            If DS.Staging(0).S(MyN).SoilCode_Use Or DS.Staging(0).S(0).UseMultipleCodes Then
                FS_PASS = tempUserCode.S(0).F_RES
            End If
            ' Example: base friction 60 with FS_PASS 1.5 gives a design value of 40.
            MyResults(MyN).Tbase_DES = MyResults(MyN).Tbase / FS_PASS


        End Sub
        ''' <summary>
        ''' Base resistance: adhesion Cadh times the mean cohesion at the two bottom corners over
        ''' the base width Bbot, plus the normal force FactZ + Wnet times tan of the mean friction
        ''' angle reduced by DFRP. Separate blocks multiply the adhesion part by Width. Example:
        ''' friction 0.5236 rad (30 degrees) at both corners, DFRP 0.67, no cohesion and normal
        ''' force 100 give 100 * tan(0.3508), about 36.6.
        ''' </summary>
        Public Function CalculateBaseFriction(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef UseCustomLineMode As Boolean, ByRef P3 As Project3D_Deep) As Double

            Dim MySoil1 As Soil = SoilAt_XYZ_DS(MyN, Points(2).X, Points(2).Y, DS, MyB, MySoils, tempUserCode, True, UseCustomLineMode, False, False, P3.Slabs, P3, 0.0#)
            Dim MySoil2 As Soil = SoilAt_XYZ_DS(MyN, Points(3).X, Points(3).Y, DS, MyB, MySoils, tempUserCode, True, UseCustomLineMode, False, False, P3.Slabs, P3, 0.0#)
            Dim Fi1 As Double
            Dim Fi2 As Double
            Dim Fi As Double
            Dim Tct As Double
            Dim ContF As Double = 1.0#

            Fi1 = MySoil1.FR * Me.DFRP
            Fi2 = MySoil2.FR * Me.DFRP

            Fi = (Fi1 + Fi2) * 0.5
            Tct = MyResults(MyN).FactZ + MyResults(MyN).Wnet
            If Not Me.IsContinuous Then ContF = Me.Width

            Return Math.Max(Me.Cadh, 0.0#) * (MySoil1.C + MySoil2.C) * 0.5 * Me.Bbot * ContF * DS.ProjectInfo.ConvC + Tct * Math.Tan(Fi)
        End Function

        ''' <summary>
        ''' Ratio of driving to resisting horizontal force for stage MyN. The sign of FactX picks
        ''' the resisting side: driving is the support load plus the active force on the other side,
        ''' resisting is the passive force on the resisting side plus the design base shear. A
        ''' driving force of zero or less gives 0; a positive driving force against no positive
        ''' resistance gives 100.
        ''' </summary>
        Public Sub CalculateDemandRatioX(ByRef MyN As Integer)

            Dim MyRat As Double = 0
            Dim TapaL As Double
            Dim TapaR As Double
            Dim calcText As String = "No calculation"

            If MyResults(MyN).FactX >= 0 Then
                TapaL = MyResults(MyN).FactX + MyResults(MyN).Ract_Xleft_DES
                TapaR = MyResults(MyN).Rpass_Xright_DES
                calcText = "RATX= (Rakers force X + Design active soil force left)/(Design Passive force on right + design base shear)" & vbNewLine
                calcText &= "RATX= " & Math.Round(MyResults(MyN).FactX, 1) & "+" & Math.Round(MyResults(MyN).Ract_Xleft_DES, 1) & "/(" & Math.Round(MyResults(MyN).Rpass_Xright_DES, 1) & "+" & Math.Round(MyResults(MyN).Tbase_DES, 1) & ")"
            Else

                TapaL = Math.Abs(MyResults(MyN).FactX) + MyResults(MyN).Ract_Xright_DES
                TapaR = MyResults(MyN).Rpass_Xleft_DES
                calcText = "RATX= (Rakers force X + Design active soil force right)/(Design passive force on left + design base shear)" & vbNewLine
                calcText &= "RATX= " & Math.Round(Math.Abs(MyResults(MyN).FactX), 1) & "+" & Math.Round(MyResults(MyN).Ract_Xright_DES, 1) & "/(" & Math.Round(MyResults(MyN).Rpass_Xleft_DES, 1) & "+" & Math.Round(MyResults(MyN).Tbase_DES, 1) & ")"
            End If
            ' Example: FactX 40 and Ract_Xleft_DES 10 give driving 50; Rpass_Xright_DES 30 plus
            ' Tbase_DES 20 give 50, so RATX = 1.0 and the warning line is added.
            TapaR += MyResults(MyN).Tbase_DES
            MyResults(MyN).Rnet = TapaR
            MyResults(MyN).FXnet = TapaL
            If TapaL > 0 Then
                If TapaR > 0 Then
                    MyRat = TapaL / TapaR
                    calcText &= vbNewLine & "RATX= Fnet/Rnet = " & Math.Round(TapaL, 1) & "/" & Math.Round(TapaR, 1) & "= " & Math.Round(MyRat, 3)
                    If MyRat >= 1.0# Then calcText &= vbNewLine & "Warning: RAT>1.0 loads exceed available resistance."
                Else
                    MyRat = 100
                End If
            Else
                MyRat = 0
            End If
            MyResults(MyN).tempCalcS = calcText

            MyResults(MyN).RATX = MyRat
        End Sub

        ''' <summary>
        ''' Builds a table with field rows 0 to 9 and one column per stage: column 0 holds the
        ''' labels and column i + 1 stage i. Forces are divided by S for separate blocks and rounded
        ''' to RoundF; inactive stages get blanks.
        ''' </summary>
        Public Sub GenerateSummaryTable(ByRef S(,) As String, ByRef DS As DesignSection, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim MyN As Integer = Me.IsActive.GetUpperBound(0)
            Dim i As Integer
            Dim ContFact As Double = 1.0#
            Dim n As Integer
            ReDim S(9, MyN + 1)
            n = 0
            S(0, n) = "Stage"
            S(1, n) = "RATX"
            S(2, n) = "FXact " & MyI.UnitWL
            S(3, n) = "FZact " & MyI.UnitWL
            S(4, n) = "Resisting side"
            S(5, n) = "FXact.DES " & MyI.UnitWL
            S(6, n) = "FXpass.DES " & MyI.UnitWL
            S(7, n) = "Base shear.DES " & MyI.UnitWL
            S(8, n) = "Net weight " & MyI.UnitWL
            S(9, n) = "Water force " & MyI.UnitWL

            If Not IsContinuous Then
                ContFact = Me.S
            End If
            For i = 0 To MyN

                n = i + 1
                S(0, n) = DS.Staging(0).S(i).name
                If Me.IsActive(i) Then


                    S(1, n) = CStr(Math.Round(Me.MyResults(i).RATX, 3))
                    S(2, n) = Math.Round(Math.Abs(Me.MyResults(i).FactX) / ContFact, MyI.RoundF)
                    S(3, n) = Math.Round(Me.MyResults(i).FactZ / ContFact, MyI.RoundF)
                    If MyResults(i).FactX >= 0 Then
                        S(4, n) = "Right"
                        S(5, n) = Math.Round(Me.MyResults(i).Ract_Xleft_DES / ContFact, MyI.RoundF)
                        S(6, n) = Math.Round(Me.MyResults(i).Rpass_Xright_DES / ContFact, MyI.RoundF)
                    Else
                        S(4, n) = "Left"
                        S(5, n) = Math.Round(Me.MyResults(i).Ract_Xright_DES / ContFact, MyI.RoundF)
                        S(6, n) = Math.Round(Me.MyResults(i).Rpass_Xleft_DES / ContFact, MyI.RoundF)

                    End If
                    S(7, n) = Math.Round(Me.MyResults(i).Tbase_DES / ContFact, MyI.RoundF)
                    S(8, n) = Math.Round(Me.MyResults(i).Wnet / ContFact, MyI.RoundF)
                    S(9, n) = Math.Round(Me.MyResults(i).FwaterBottom / ContFact, MyI.RoundF)
                Else
                    S(1, n) = " "
                    S(2, n) = " "
                    S(3, n) = " "
                    S(4, n) = " "
                    S(5, n) = " "
                    S(6, n) = " "
                    S(7, n) = " "
                    S(8, n) = " "
                    S(9, n) = " "

                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds one column per block showing its critical stage from ReturnCriticalStageNumber.
        ''' ContFact stays 1 here, so forces are whole-block values, unlike GenerateSummaryTable. A
        ''' block whose critical stage is inactive shows "Not active".
        ''' </summary>
        Public Sub GenerateSummaryTableAllBlocks(ByRef S(,) As String, ByRef DS As DesignSection, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef H As List(Of HeelBlock))
            Dim MyN As Integer = -1
            Dim cS As Integer, n As Integer, iB As Integer

            MyN = H.Count - 1

            ReDim S(10, MyN + 1)
            n = 0
            S(0, n) = "Heelblock"
            S(1, n) = "Stage"
            S(2, n) = "RATX"
            S(3, n) = "FXact " & MyI.UnitWL
            S(4, n) = "FZact " & MyI.UnitWL
            S(5, n) = "Resisting side"
            S(6, n) = "FXact.DES " & MyI.UnitWL
            S(7, n) = "FXpass.DES " & MyI.UnitWL
            S(8, n) = "Base shear.DES " & MyI.UnitWL
            S(9, n) = "Net weight " & MyI.UnitWL
            S(10, n) = "Water force " & MyI.UnitWL

            If Not H Is Nothing Then
                Dim ContFact As Double = 1.0#
                For iB = 0 To MyN
                    n = iB + 1
                    cS = H(iB).ReturnCriticalStageNumber()
                    S(0, n) = H(iB).name
                    S(1, n) = DS.Staging(0).S(cS).name
                    If H(iB).IsActive(cS) Then

                        S(2, n) = CStr(Math.Round(H(iB).MyResults(cS).RATX, 3))
                        S(3, n) = Math.Round(Math.Abs(H(iB).MyResults(cS).FactX) / ContFact, MyI.RoundF)
                        S(4, n) = Math.Round(H(iB).MyResults(cS).FactZ / ContFact, MyI.RoundF)
                        If H(iB).MyResults(cS).FactX >= 0 Then
                            S(5, n) = "Right"
                            S(6, n) = Math.Round(H(iB).MyResults(cS).Ract_Xleft_DES / ContFact, MyI.RoundF)
                            S(7, n) = Math.Round(H(iB).MyResults(cS).Rpass_Xright_DES / ContFact, MyI.RoundF)
                        Else
                            S(5, n) = "Left"
                            S(6, n) = Math.Round(H(iB).MyResults(cS).Ract_Xright_DES / ContFact, MyI.RoundF)
                            S(7, n) = Math.Round(H(iB).MyResults(cS).Rpass_Xleft_DES / ContFact, MyI.RoundF)

                        End If
                        S(8, n) = Math.Round(H(iB).MyResults(cS).Tbase_DES / ContFact, MyI.RoundF)
                        S(9, n) = Math.Round(H(iB).MyResults(cS).Wnet / ContFact, MyI.RoundF)
                        S(10, n) = Math.Round(H(iB).MyResults(cS).FwaterBottom / ContFact, MyI.RoundF)
                    Else
                        S(1, n) = "Not active"
                        S(2, n) = " "
                        S(3, n) = " "
                        S(4, n) = " "
                        S(5, n) = " "
                        S(6, n) = " "
                        S(7, n) = " "
                        S(8, n) = " "
                        S(9, n) = " "
                        S(10, n) = " "
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Full table for the results file: 19 field rows, unrounded and undivided, with column 0
        ''' holding the labels and one column per stage. Rows 1 to 18 are read back by
        ''' ReadHeelBlockResultsTable in this order, so both have to change together. Inactive
        ''' stages get "0" in every field row.
        ''' </summary>
        Public Sub GenerateFullSummaryTable(ByRef S(,) As String, ByRef DS As DesignSection, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim MyN As Integer = Me.IsActive.GetUpperBound(0)
            Dim i As Integer
            Dim ContFact As Double = 1.0#
            Dim IND As Integer
            ReDim S(18, MyN + 1)
            IND = 0
            S(0, IND) = "Stage"
            S(1, IND) = "RATX"
            S(2, IND) = "FXact " & MyI.UnitF
            S(3, IND) = "FZact " & MyI.UnitF
            S(4, IND) = "Resisting side"
            S(5, IND) = "FXactL.DES " & MyI.UnitF
            S(6, IND) = "FXpassL.DES " & MyI.UnitF
            S(7, IND) = "FXactR.DES " & MyI.UnitF
            S(8, IND) = "FXpassR.DES " & MyI.UnitF
            S(9, IND) = "Base shear.DES " & MyI.UnitF
            S(10, IND) = "Net weight " & MyI.UnitF
            S(11, IND) = "Water force " & MyI.UnitF
            S(12, IND) = "FXactL " & MyI.UnitF
            S(13, IND) = "FXpassL " & MyI.UnitF
            S(14, IND) = "FXactR " & MyI.UnitF
            S(15, IND) = "FXpassR " & MyI.UnitF
            S(16, IND) = "Base shear " & MyI.UnitF
            S(17, IND) = "RATXmax"
            S(18, IND) = "RATglobal"

            If Not IsContinuous Then
                ContFact = Me.S
            End If
            For i = 0 To MyN

                IND = i + 1
                S(0, IND) = DS.Staging(0).S(i).Name
                If Me.IsActive(i) Then


                    S(1, IND) = CStr(Me.MyResults(i).RATX)
                    S(2, IND) = CStr(Me.MyResults(i).FactX)
                    S(3, IND) = CStr(Me.MyResults(i).FactZ)
                    If MyResults(i).FactX >= 0 Then
                        S(4, IND) = "Right"
                    Else
                        S(4, IND) = "Left"

                    End If
                    S(5, IND) = CStr(Me.MyResults(i).Ract_Xleft_DES)
                    S(6, IND) = CStr(Me.MyResults(i).Rpass_Xleft_DES)
                    S(7, IND) = CStr(Me.MyResults(i).Ract_Xright_DES)
                    S(8, IND) = CStr(Me.MyResults(i).Rpass_Xright_DES)
                    S(9, IND) = CStr(Me.MyResults(i).Tbase_DES)
                    S(10, IND) = CStr(Me.MyResults(i).Wnet)
                    S(11, IND) = CStr(Me.MyResults(i).FwaterBottom)
                    S(12, IND) = CStr(Me.MyResults(i).Ract_Xleft)
                    S(13, IND) = CStr(Me.MyResults(i).Rpass_Xleft)
                    S(14, IND) = CStr(Me.MyResults(i).Ract_Xright)
                    S(15, IND) = CStr(Me.MyResults(i).Rpass_Xright)
                    S(16, IND) = CStr(Me.MyResults(i).Tbase)
                    S(17, IND) = CStr(Me.RATX_local)
                    S(18, IND) = CStr(Me.RATX_global)
                Else
                    For J = 1 To S.GetUpperBound(0)
                        S(J, IND) = "0"
                    Next
                End If


            Next

        End Sub


        ''' <summary>
        ''' Writes a header naming the block, the stage upper bound, the full table with delimiter D
        ''' and an end line; ReadHeelBlockResultsTable reads these in the same order.
        ''' </summary>
        Public Sub WriteHeelBlockResultsTable(ByRef MyIndex As Integer, ByRef e As String, ByRef MyVER As Double, ByRef D As String, ByRef DS As DesignSection)
            Dim tbl(,) As String


            GenerateFullSummaryTable(tbl, DS, DS.ProjectInfo)

            e &= "* Heelblock results for Heelblock " & MyIndex & ": " & Me.name & vbNewLine
            e &= Me.IsActive.GetUpperBound(0) & vbNewLine
            e &= Mod_Math.WriteTableStringToString(tbl, D)


            e &= "* End HeelBlock results for " & MyIndex & vbNewLine

        End Sub

        ''' <summary>
        ''' Reads one block's table: the header line, the stage upper bound (which resets
        ''' MyResults), a line that is not parsed, then one line per stage split on tab characters,
        ''' with fields in the row order of GenerateFullSummaryTable. Envelope values come from
        ''' active stages, the last one read winning. On any error the Catch reads one more line and
        ''' one token from it.
        ''' </summary>
        Public Sub ReadHeelBlockResultsTable(ByRef nC As Integer, ByRef e As String, ByRef MyVER As Double, ByRef D As String, ByRef nFILE As Integer)

            Dim I1 As Integer
            Dim I2 As Integer
            Dim B1() As String

            ReadFileLineAndResetN(e, nFILE, nC)

            ReadFileLineAndResetN(e, nFILE, nC)
            I1 = GetTextToCharNew(e, nC, vbNewLine)

            Me.ResetResults(I1)

            ReadFileLineAndResetN(e, nFILE, nC)

            Me.RATX_global = 0.0#
            Me.RATX_local = 0.0#
            Try
                For I2 = 0 To I1


                    ReadFileLineAndResetN(e, nFILE, nC)
                    B1 = e.Split((vbTab))


                    MyResults(I2).RATX = B1(1)
                    MyResults(I2).FactX = CDbl(B1(2))
                    MyResults(I2).FactZ = CDbl(B1(3))
                    Dim tempX As Double = MyResults(I2).FactX
                    MyResults(I2).Ract_Xleft_DES = CDbl(B1(5))
                    MyResults(I2).Rpass_Xleft_DES = CDbl(B1(6))
                    MyResults(I2).Ract_Xright_DES = CDbl(B1(7))

                    MyResults(I2).Rpass_Xright_DES = CDbl(B1(8))

                    MyResults(I2).Tbase_DES = CDbl(B1(9))

                    MyResults(I2).Wnet = CDbl(B1(10))
                    MyResults(I2).FwaterBottom = CDbl(B1(11))
                    MyResults(I2).Ract_Xleft = CDbl(B1(12))

                    MyResults(I2).Rpass_Xleft = CDbl(B1(13))
                    MyResults(I2).Ract_Xright = CDbl(B1(14))

                    MyResults(I2).Rpass_Xright = CDbl(B1(15))

                    MyResults(I2).Tbase = CDbl(B1(16))

                    If Me.IsActive(I2) Then
                        Me.RATX_local = CDbl(B1(17))
                        Me.RATX_global = CDbl(B1(18))

                    End If


                Next I2
                ' Consumes the end line written after the table.
                ReadFileLineAndResetN(e, nFILE, nC)
            Catch ex As Exception
                I1 = -1
                ReadFileLineAndResetN(e, nFILE, nC)
                GetTextToCharNew(e, nC, vbNewLine)
            End Try

        End Sub
        ''' <summary>
        ''' Takes the highest RATX over all stage entries, whether active or not, and resets the
        ''' global envelope to the same value.
        ''' </summary>
        Public Sub SetLocalEnvelope()
            Me.RATX_local = 0.0#
            Me.RATX_global = 0.0#

            For i = 0 To Me.IsActive.GetUpperBound(0)
                Me.RATX_local = Math.Max(Me.RATX_local, Me.MyResults(i).RATX)

            Next
            Me.RATX_global = Me.RATX_local
        End Sub
        ''' <summary>
        ''' Starts the global envelope of every block in W1 from its own local one.
        ''' </summary>
        Public Sub SetInitialGlobalEnvelopes(ByRef W1() As HeelBlock)
            Dim I1 As Integer

            For I1 = 0 To W1.GetUpperBound(0)

                W1(I1).RATX_global = W1(I1).RATX_local
            Next

        End Sub
        ''' <summary>
        ''' Raises each block's global envelope with the local envelope of the block at the same
        ''' index in W2; the lists are paired by position. An exception, such as W2 being shorter,
        ''' ends the loop silently and leaves later blocks unchanged.
        ''' </summary>
        Public Shared Sub SetGlobalEnvelope(ByRef W1 As List(Of HeelBlock), ByRef W2 As List(Of HeelBlock))
            Dim I1 As Integer

            If Not W1.Count <> 0 Then Exit Sub


            Try
                For I1 = 0 To W1.Count - 1
                    W1(I1).RATX_global = Math.Max(W1(I1).RATX_global, W2(I1).RATX_local)
                Next
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Returns the active stage with the highest RATX above zero, the earliest one on ties;
        ''' returns 0 when no active stage has a positive ratio.
        ''' </summary>
        Public Function ReturnCriticalStageNumber() As Integer
            Dim i As Integer, res As Integer = 0, RR As Double = 0
            For i = 0 To Me.IsActive.GetUpperBound(0)
                If IsActive(i) Then
                    If Me.MyResults(i).RATX > RR Then
                        RR = Me.MyResults(i).RATX
                        res = i
                    End If
                End If
            Next
            Return res
        End Function

        ''' <summary>
        ''' Rebuilds IsActive from the supports: the block is active in each stage where a linked
        ''' raker is active, or a linked internal brace with WaleBeamIndexEnd below zero. A block
        ''' without such supports ends up inactive in every stage, so HeelBlocks_Analyze skips it.
        ''' </summary>
        Public Sub SetStageActivations(ByRef DS As DesignSection, ByRef MyIndex As Integer)
            Dim nstages As Integer, i As Integer, n As Integer
            nstages = DS.GetNumberOfStages()

            If IsActive.GetUpperBound(0) <> nstages Then ReDim Preserve IsActive(nstages)


            For i = 0 To nstages
                IsActive(i) = False
            Next

            If DS.Supports.Count = 0 Then Exit Sub

            For i = 0 To DS.Supports.Count - 1

                If DS.Supports(i).Type = SupportType.Raker And DS.Supports(i).IsConnectedToHeelBlock Then

                    If DS.Supports(i).HeelBlockConnectionIndex = MyIndex Then
                        For n = 0 To nstages
                            If DS.Supports(i).IsActive(n) Then
                                Me.IsActive(n) = True
                            End If
                        Next
                    End If
                End If
                If DS.Supports(i).Type = SupportType.InternalBrace And DS.Supports(i).IsConnectedToHeelBlock Then
                    If DS.Supports(i).WaleBeamIndexEnd < 0 AndAlso DS.Supports(i).HeelBlockConnectionIndex = MyIndex Then
                        For n = 0 To nstages
                            If DS.Supports(i).IsActive(n) Then
                                Me.IsActive(n) = True
                            End If
                        Next
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Copies stage MyN's ratio to every raker and internal brace linked to this block and sets
        ''' their geotechnical allowable force. The block resistance Rnet is brought to the
        ''' support's spacing and then scaled by the support's share of the horizontal load; the
        ''' support's overall StressCheck keeps the larger of its existing value and the
        ''' geotechnical ratio.
        ''' </summary>
        Public Sub PassToRakerGEO_StressCheck(ByRef DS As DesignSection, ByRef MyIndex As Integer, ByRef MyN As Integer)
            Dim i As Integer
            Dim ContF As Double = 1.0#
            Dim HEcheck As Boolean
            If Not IsContinuous Then ContF = Me.S
            If DS.Supports.Count = 0 Then Exit Sub

            For i = 0 To DS.Supports.Count - 1

                HEcheck = False
                If DS.Supports(i).Type = SupportType.Raker And DS.Supports(i).IsConnectedToHeelBlock Then
                    HEcheck = True
                End If
                If DS.Supports(i).Type = SupportType.InternalBrace And DS.Supports(i).IsConnectedToHeelBlock Then
                    HEcheck = True
                End If
                If HEcheck Then

                    If DS.Supports(i).HeelBlockConnectionIndex = MyIndex Then
                        DS.Supports(i).StressCheckGEO(MyN) = Me.MyResults(MyN).RATX
                        ' Example: Rnet 50, support spacing 2 on a continuous block gives 100;
                        ' with Fx 100 against FactX * S = 80 the factor 1.25 makes PallGEO 125.
                        DS.Supports(i).PallGEO(MyN) = Me.MyResults(MyN).Rnet * DS.Supports(i).S / ContF
                        'assumed matching
                        If Me.MyResults(MyN).FactX <> 0 Then DS.Supports(i).PallGEO(MyN) *= Math.Abs(DS.Supports(i).Fx(MyN) / (Me.MyResults(MyN).FactX * DS.Supports(i).S / ContF))
                        DS.Supports(i).StressCheck(MyN) = Math.Max(DS.Supports(i).StressCheck(MyN), DS.Supports(i).StressCheckGEO(MyN))
                        DS.Supports(i).PultGEO(MyN) = DS.Supports(i).PallGEO(MyN)

                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Subgrade stiffness of the soil in front of the block: only the left face is used when
        ''' LookLeft is set and only the right face otherwise. A vertical line from the surface to
        ''' the base gets soil properties, IntegrateReloadingModulusToSubgradeReaction turns them
        ''' into a modulus, and the result is multiplied by Height and, for separate blocks, by
        ''' Width / S. Errors are shown in a message box.
        ''' </summary>
        Public Function EquivalentPassiveSoilStiffness(ByRef MyN As Integer, ByRef DS As DesignSection, ByVal MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef UseCustomLineMode As Boolean, ByRef p3 As Project3D_Deep)
            Dim L As Double
            Dim R As Double
            Dim myX1 As Double
            Dim myX2 As Double
            Dim MyZL As Double
            Dim MyZR As Double
            Dim NL As Dpoint
            Dim NR As Dpoint
            Dim NT As Integer
            Dim EquivalentK As Double
            Dim PassiveSoilYOffset As Double
            Dim iL As Integer, iR As Integer, iTOP As Integer, iBOT As Integer

            Dim MyLeftRtline As RT_Line
            Dim MyRightRtline As RT_Line
            Dim R01 As Double
            Try

                NT = 10

                If Not LookLeft Then
                    iL = 0
                    iBOT = 3
                    iR = 1
                    iTOP = 2
                Else
                    iR = 0
                    iTOP = 3
                    iL = 1
                    iBOT = 2
                End If

                If LookLeft Then
                    MyZL = Y_SurfaceGeneral(MyN, Points(iL).X, DS, p3)

                    If Not (MyZL <= Z - Height) Then
                        myX1 = Points(iL).X - Height / 3.0#
                        myX2 = Points(iL).X - Height * 3.0#
                        L = Y_SurfaceGeneral(MyN, myX1, DS, p3)

                        R = Y_SurfaceGeneral(MyN, myX2, DS, p3)
                        PassiveSoilYOffset = Math.Round(Math.Atan(Math.Abs(Points(iL).X - Points(iBOT).X) / (Points(iL).Y - Points(iBOT).Y)), 4)

                        MyLeftRtline.np = NT
                        Redim_RT_Line(MyLeftRtline, 0, False)
                        NR.X = Points(iL).X
                        NL.X = NR.X
                        NL.Y = MyZL
                        NR.Y = (Z - Height)
                        RTlineSetPoints(MyLeftRtline, NL, NR, 1, 0)
                        PassRTlineProperties(MyLeftRtline, MyN, MyB, MySoils, tempUserCode, DS.ProjectInfo.UnitSystem, DS, UseCustomLineMode, p3)

                        EquivalentK = IntegrateReloadingModulusToSubgradeReaction(MyLeftRtline)
                    End If
                Else
                    MyZR = Y_SurfaceGeneral(MyN, Points(iR).X, DS, p3)


                    If Not (MyZR <= Z - Height) Then

                        myX1 = Points(iR).X + Height / 3.0#
                        myX2 = Points(iR).X + Height * 3.0#
                        L = Y_SurfaceGeneral(MyN, myX1, DS, p3)

                        R = Y_SurfaceGeneral(MyN, myX2, DS, p3)

                        PassiveSoilYOffset = Math.Round(Math.Atan(Math.Abs(Points(iR).X - Points(iTOP).X) / (Points(iR).Y - Points(iTOP).Y)), 4)

                        MyRightRtline.np = NT
                        Redim_RT_Line(MyRightRtline, 0, False)
                        NR.X = Points(iR).X
                        NL.X = NR.X
                        NL.Y = MyZR
                        NR.Y = (Z - Height)

                        RTlineSetPoints(MyRightRtline, NL, NR, -1, 0)

                        PassRTlineProperties(MyRightRtline, MyN, MyB, MySoils, tempUserCode, DS.ProjectInfo.UnitSystem, DS, UseCustomLineMode, p3)
                        EquivalentK = IntegrateReloadingModulusToSubgradeReaction(MyRightRtline)
                    End If
                End If
                R01 = 1.0#
                If Not IsContinuous Then
                    R01 = Width / S
                End If
                EquivalentK = EquivalentK * Height * R01

            Catch ex As Exception
                MsgBox(ex.ToString, , MyProgName & ":  Heelblock error")
            End Try

            Return EquivalentK
        End Function
        ''' <summary>
        ''' Weighted mean of the reloading modulus over the line, with each segment weighted by its
        ''' bottom depth times tan(45 degrees + phi/2), divided by the mean of depth times tan(45
        ''' degrees + phi/2) over the height. Example, one segment 2 deep with phi = 30 degrees: the
        ''' weighted mean is E, the divisor is (0 + 2 * 1.732) * 2 / 2 / 2 = 1.732, giving E /
        ''' 1.732. On any error the value reached so far is returned.
        ''' </summary>
        Public Function IntegrateReloadingModulusToSubgradeReaction(ByRef R As RT_Line) As Double
            On Error GoTo skip
            Dim i As Integer

            Dim AW As Double
            Dim A1 As Double
            Dim A2 As Double
            Dim A3 As Double
            Dim hT As Double
            Dim EE As Double

            Dim hM As Double
            Dim CWi As Double
            Dim Ew As Double

            hT = R.yp(0) - R.yp(R.yp.GetUpperBound(0))
            For i = 0 To R.yp.GetUpperBound(0) - 1

                hM = (R.yp(0) - R.yp(i + 1))
                EE = 0.5 * (R.EurJ(i) + R.EurI(i + 1)) * hM * Math.Tan(R.frj(i) / 2.0# + Math.PI / 4)
                IntegrateReloadingModulusToSubgradeReaction += EE
                Ew += hM * Math.Tan(R.frj(i) / 2.0# + Math.PI / 4)
            Next i
            If Ew <> 0 Then IntegrateReloadingModulusToSubgradeReaction = IntegrateReloadingModulusToSubgradeReaction / Ew
            IntegrateReloadingModulusToSubgradeReaction = Math.Abs(IntegrateReloadingModulusToSubgradeReaction)
            For i = 0 To R.yp.GetUpperBound(0) - 1
                CWi = R.yp(i) - R.yp(i + 1)
                A1 = R.yp(0) - R.yp(i)
                A2 = R.yp(0) - R.yp(i + 1)
                A3 = (A1 * Math.Tan(R.frj(i) / 2.0# + Math.PI / 4) + A2 * Math.Tan(R.fri(i + 1) / 2.0# + Math.PI / 4)) * CWi / 2.0
                AW += A3
            Next i


            AW = AW / hT
            IntegrateReloadingModulusToSubgradeReaction = IntegrateReloadingModulusToSubgradeReaction / AW
skip:
        End Function


        ''' <summary>
        ''' Clears S, then, for format 10.01 and later, reads the start marker, the highest index
        ''' and that many plus one blocks, and the end marker. Older formats leave S empty.
        ''' </summary>
        Public Shared Sub HeelBlocksFromString(ByRef e As String, ByRef n As Integer, ByRef MyVER As Double, ByRef S As List(Of HeelBlock), ByRef DIVS As String)

            Dim i As Integer, NS As Integer


            S.Clear()

            If MyVER >= 10.01 Then
                GetTextToCharNew(e, n, vbNewLine)

                NS = GetTextToCharNew(e, n, vbNewLine)
                If NS >= 0 Then
                    For i = 0 To NS
                        S.Add(New HeelBlock())
                        S(i).FromString(e, MyVER, DIVS, n)
                    Next
                End If

                GetTextToCharNew(e, n, vbNewLine)
            End If
        End Sub


        ''' <summary>
        ''' Writes the start marker, the highest index (-1 for an empty list), each block's ToString
        ''' and the end marker. Formats before 10.01 get an empty string, matching
        ''' HeelBlocksFromString.
        ''' </summary>
        Public Shared Function HeelBlocksToString(ByRef MyVER As Double, ByRef S As List(Of HeelBlock), ByRef DIVS As String) As String
            Dim i As Integer, NS As Integer


            If MyVER >= 10.01 Then
                HeelBlocksToString &= "*START HEELBLOCK DATA" & vbNewLine
                NS = S.Count - 1

                HeelBlocksToString &= NS & vbNewLine
                If NS >= 0 Then
                    For i = 0 To NS
                        HeelBlocksToString &= S(i).ToString(MyVER, DIVS)
                    Next
                End If

                HeelBlocksToString &= "*END HEELBLOCK DATA" & vbNewLine

            Else
                HeelBlocksToString = ""
            End If


        End Function


        ''' <summary>
        ''' Writes the list as one element named GENNAME, with each block numbered from 0 in list
        ''' order.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef HL As List(Of HeelBlock), ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim nI As Integer = -1

            For Each item In HL
                nI += 1
                item.WriteToXML(w, nI)
            Next
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Writes each stored field as a child element; values are turned into text by implicit
        ''' conversion.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("HeelBlock")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", Me.Name)

            w.WriteElementString("Btop", Me.Btop)
            w.WriteElementString("Bbot", Me.Bbot)
            w.WriteElementString("Height", Me.Height)
            w.WriteElementString("LookLeft", Me.LookLeft)
            w.WriteElementString("Z", Me.Z)
            w.WriteElementString("X", Me.X)
            w.WriteElementString("IsContinuous", Me.IsContinuous)
            w.WriteElementString("S", Me.S)
            w.WriteElementString("Width", Me.Width)
            w.WriteElementString("PassiveHeffect", Me.PassiveHeffect)

            w.WriteElementString("ConcIndex", Me.ConcIndex)
            w.WriteElementString("DFRP", Me.DFRP)
            w.WriteElementString("Cadh", Me.Cadh)

            WriteBooleanArrayToXM(w, "IsActive", Me.IsActive, "all")

            w.WriteElementString("TAG", Me.TAG)

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Rebuilds HL from the child nodes, creating a block for each HeelBlock node and ignoring
        ''' other node names.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList, ByRef HL As List(Of HeelBlock))

            HL.Clear()
            For Each w As Xml.XmlNode In wn
                Select Case w.LocalName
                    Case "HeelBlock"


                        Dim II As New HeelBlock
                        II.ReadXML(w.ChildNodes)
                        HL.Add(II)

                End Select
            Next
        End Sub
        ''' <summary>
        ''' Sets the fields named by the child elements; fields whose elements are absent keep the
        ''' values of the parameterless constructor. Unlike FromString, this leaves Points as they
        ''' are; ResetPoints rebuilds them from the fields read here.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)

            For Each w As Xml.XmlNode In wn

                Select Case w.LocalName

                    Case "Name"
                        Me.Name = w.InnerText

                    Case "Btop"
                        Me.Btop = CDbl(w.InnerText)
                    Case "Bbot"
                        Me.Bbot = CDbl(w.InnerText)

                    Case "Height"
                        Me.Height = CDbl(w.InnerText)
                    Case "LookLeft"

                        Me.LookLeft = CBool(w.InnerText)

                    Case "Z"
                        Me.Z = CDbl(w.InnerText)

                    Case "X"
                        Me.X = CDbl(w.InnerText)

                    Case "IsContinuous"

                        Me.IsContinuous = CBool(w.InnerText)
                    Case "S"

                        Me.S = CDbl(w.InnerText)
                    Case "Width"

                        Me.Width = CDbl(w.InnerText)
                    Case "PassiveHeffect"

                        Me.PassiveHeffect = CDbl(w.InnerText)

                    Case "ConcIndex"

                        Me.ConcIndex = CInt(w.InnerText)

                    Case "DFRP"

                        Me.DFRP = CDbl(w.InnerText)

                    Case "Cadh"

                        Me.Cadh = CDbl(w.InnerText)

                    Case "IsActive"

                        ReadBooleanArrayFromXML(w, Me.IsActive)
                    Case "TAG"
                        Me.TAG = w.InnerText
                End Select

            Next

        End Sub




    End Class

End Module
