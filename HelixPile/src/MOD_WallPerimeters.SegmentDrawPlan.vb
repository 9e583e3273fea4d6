' Rebuilds a wall segment from one record of a delimited text stream, rescales its lengths and
' owned geometry to new units, deep-copies it, and draws it in plan view. StringToWallSegment
' advances a shared cursor n through the string, and fields written by later file versions are
' read only when the version number is high enough. DrawPlan chooses between drawing from per-item
' data and DrawPlan_BASE. DrawPlan_BASE lays out repeated wall elements along the line between the
' segment's two nodes and, for wall type 0, the lagging panels between them. Exceptions inside
' DrawPlan_BASE are swallowed, so bad geometry simply draws nothing.
Option Strict Off
Option Explicit On

Partial Module MOD_WallPerimeters
    Partial Public Class WallSegment


        ''' <summary>
        ''' Parses one segment record starting at index n and leaves n just past what it consumed,
        ''' so the caller can parse the next record from the same string; malformed input, where a
        ''' delimiter is missing, makes IndexOf return -1 and Substring throw to the caller.
        ''' </summary>
        Public Sub StringToWallSegment(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double, ByRef P3 As Project3D_Deep)
            Dim DivN As Integer
            Dim txt As String
            Dim a As Integer

            ' Each of the first five fields ends at DIVS, and the cursor then skips the field text
            ' plus one character for the delimiter.
            DivN = e.IndexOf(DIVS, n)
            txt = e.Substring(n, DivN - n)
            Name = txt
            n = n + txt.Length + 1

            DivN = e.IndexOf(DIVS, n)
            txt = e.Substring(n, DivN - n)
            L1 = txt
            n = n + txt.Length + 1

            DivN = e.IndexOf(DIVS, n)
            txt = e.Substring(n, DivN - n)
            L2 = txt
            n = n + txt.Length + 1

            DivN = e.IndexOf(DIVS, n)
            txt = e.Substring(n, DivN - n)
            Me.StartPT.N1 = txt
            n = n + txt.Length + 1

            DivN = e.IndexOf(DIVS, n)
            txt = e.Substring(n, DivN - n)
            Me.EndPT.N1 = txt
            n = n + txt.Length + 1

            ' ToeType closes the fixed part of the record and ends at a line break instead of
            ' DIVS, so the cursor skips two characters here.
            DivN = e.IndexOf(vbCrLf, n)
            txt = e.Substring(n, DivN - n)
            ToeType = txt
            n = n + txt.Length + 2

            ' Records older than 11.004 carry no design-section fields, so the defaults below keep
            ' the segment usable.
            If MyVER >= 11.004 Then
                UseCustomDS = GetTextToCharNew(e, n, DIVS)
                WallIndex = GetTextToCharNew(e, n, DIVS)
                DSindex = GetTextToCharNew(e, n)
            Else
                UseCustomDS = False
                WallIndex = 0
                DSindex = 0
            End If
            ' Always reset on load whatever the version, because no field in the record restores
            ' it.
            UseIndividualElements = False

            If MyVER >= 17.08 Then
                Me.Tag = GetTextToCharNew(e, n)
            End If

            ' Cleared first so that re-parsing into an existing segment does not append to old
            ' bracing lines.
            BracingLines.Clear()
            If MyVER >= 17.11 Then
                ' The stored number is the last index, not a count: a = 2 reads three bracing
                ' lines, and a negative value reads none.
                a = CInt(GetTextToCharNew(e, n))
                If a >= 0 Then
                    For i = 0 To a
                        Dim newBR As New BracingLine3D
                        newBR.FromString(e, MyVER, DIVS, n)
                        BracingLines.Add(newBR)
                    Next
                End If
            End If


            ' The arch fields (19.07) sit before the Dx block (17.17) in the stream, so these
            ' blocks must stay in this order even though the version thresholds are not ascending.
            If MyVER >= 19.07 Then
                ArchMode = GetTextToCharNew(e, n, DIVS)
                ConsiderArchOnStart = GetTextToCharNew(e, n, DIVS)
                ArchPercentAtCenter = GetTextToCharNew(e, n, DIVS)
                ArchPercentAtCorner = GetTextToCharNew(e, n, DIVS)
                ArchUser_aByH = GetTextToCharNew(e, n, DIVS)
                ConsiderArchOnEnd = GetTextToCharNew(e, n)
            End If

            If MyVER >= 17.17 Then
                ' This first read is discarded; it only moves n past the line that opens the Dx
                ' block.
                txt = GetTextToCharNew(e, n)
                ' Everything up to the end marker is treated as the segment's Dx XML and handed to
                ' UpdateSegmentDxFromXMLstring.
                DivN = e.IndexOf("#ENDWALLSEGDX" & vbCrLf, n)
                txt = e.Substring(n, DivN - n)
                UpdateSegmentDxFromXMLstring(txt, False, P3)
                ' The end marker is 13 characters plus a two-character line break, so adding 15
                ' places n on the first character after the marker line.
                n = DivN + 15
            End If

        End Sub

        ''' <summary>
        ''' Multiplies the two lengths by the length factor U.L and passes the same conversion on to
        ''' every owned bracing line, cut and area load. For example, L1 = 10 with U.L = 0.3048
        ''' becomes 3.048 before rounding.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef doround As Boolean)

            '/L - /F - /M
            L1 *= U.L
            L2 *= U.L

            ' Rounding to U.rL decimals happens only after scaling, so repeated conversions with
            ' doround on do not pile up floating-point noise.
            If doround Then
                L1 = Math.Round(L1, U.rL)
                L2 = Math.Round(L2, U.rL)
            End If

            ' Both the stored points and the drawing points of each bracing line are converted, so
            ' the two stay consistent with each other.
            For Each element In Me.BracingLines
                NodeList_ModifyUnits(element.PT, U, doround)
                NodeList_ModifyUnits(element.PTdraw, U, doround)
            Next

            ' Cuts and area loads may be Nothing on a segment, so they are checked first, while
            ' BracingLines is assumed to exist.
            If Not Me.Cuts Is Nothing Then
                For Each elem In Me.Cuts
                    elem.ModifyUnits(U, doround)
                Next
            End If

            If MyAreaLoads IsNot Nothing Then
                For Each elem In MyAreaLoads
                    elem.ModifyUnits(U, doround)
                Next
            End If


        End Sub

        ''' <summary>
        ''' Builds a new instance into the caller's SEG2 variable and fills it field by field.
        ''' Points, element lists, loads, cuts, bracing lines and connections are cloned rather than
        ''' shared, so later edits to either segment do not reach the other.
        ''' </summary>
        Public Sub Copy(ByRef SEG2 As WallSegment, keepTag As Boolean, newTag As String, ByRef P3 As Project3D_Deep, Optional DoNotSetTagForBraceLines As Boolean = True)
            SEG2 = New WallSegment(Me.Tag & "c") 'non shallow copy of the segment. This is important cause for example when adjustements are made to position of the segment. If the segments are shallow copied, then you modify both segments.
            ' The tag given to the constructor is always replaced here, either by this segment's
            ' tag or by newTag.
            If keepTag Then
                SEG2.Tag = Me.Tag
            Else
                SEG2.Tag = newTag
            End If
            SEG2.L1 = Me.L1
            SEG2.L2 = Me.L2
            ' Cloned so that moving the copy's end points leaves the source segment's points
            ' unchanged.
            SEG2.StartPT = Me.StartPT.clone
            SEG2.EndPT = Me.EndPT.clone
            SEG2.Name = Me.Name

            SEG2.ToeType = Me.ToeType
            SEG2.DSindex = Me.DSindex
            SEG2.UseCustomDS = Me.UseCustomDS

            SEG2.WallIndex = Me.WallIndex '<- THIS MAY NOT BE NEEDED, WILL NOT CHANGE IT FURTHER

            SEG2.ArchMode = Me.ArchMode
            SEG2.ConsiderArchOnStart = Me.ConsiderArchOnStart
            SEG2.ConsiderArchOnEnd = Me.ConsiderArchOnEnd
            SEG2.ArchPercentAtCenter = Me.ArchPercentAtCenter
            SEG2.ArchPercentAtCorner = Me.ArchPercentAtCorner
            SEG2.ArchUser_aByH = Me.ArchUser_aByH

            SEG2.LinkedDSpassWorstLoad = Me.LinkedDSpassWorstLoad
            SEG2.DoNotLinkToDesignSection = Me.DoNotLinkToDesignSection
            SEG2.WallSectionTag = Me.WallSectionTag

            SEG2.FEM_MODEL_APPROACH = Me.FEM_MODEL_APPROACH
            ' Each bracing line is copied into a fresh object and registered through
            ' AddBracingLine with P3, instead of being added to the list directly;
            ' DoNotSetTagForBraceLines is passed on to that call.
            SEG2.BracingLines.Clear()
            If Me.BracingLines.Count > 0 Then
                For i = 0 To Me.BracingLines.Count - 1
                    Dim br As New BracingLine3D
                    Me.BracingLines(i).CopyTo(br, False)
                    SEG2.AddBracingLine(P3, br, DoNotSetTagForBraceLines)
                Next
            End If

            SEG2.AllignWithNodes = Me.AllignWithNodes

            SEG2.UseCustomElevationStart = Me.UseCustomElevationStart
            SEG2.StartElevation = Me.StartElevation
            SEG2.EndElevation = Me.EndElevation
            SEG2.OverrideInterface = Me.OverrideInterface
            SEG2.UserInterface = Me.UserInterface

            SEG2.FEMConnectStart.TYPE = ConnectionStartFixityType()
            SEG2.FEMConnectEND.TYPE = ConnectionEndFixityType()
            SEG2.SEGS = WallElement3D.CloneList(Me.SEGS)
            SEG2.MyAreaLoads = WallAreaLoad3D.CloneList(Me.MyAreaLoads)

            SEG2.Cuts = SectionForExtraction.CloneList(Me.Cuts)

            ' These clones replace the connection objects whose TYPE was set above, so SEG2 ends
            ' up with this segment's connection data in its own instances.
            SEG2.FEMConnectEND = Me.FEMConnectEND.clone
            SEG2.FEMConnectStart = Me.FEMConnectStart.clone
            SEG2.IgnoreLagging = Me.IgnoreLagging

        End Sub

        Public Sub DrawPlan(ByRef g As Graphics, ByRef MyW As Wall, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef MyG As GraphSetting,
                            ByRef MyI As ProjectInformation, ByRef MyHeight As Integer, ByRef MyWidth As Integer, ByRef Xo As Double, ByRef Yo As Double,
                            ByRef SCLP As Double, ByRef SCL As Double, ByRef C_Off As Double, ByRef TempUP As Boolean, ByRef OptDrawBlackWhite As Boolean,
                            ByRef OptUseCutter As Boolean, ByRef OuterCutterPath As Drawing2D.GraphicsPath, ByRef InnerCutterPath As Drawing2D.GraphicsPath, ByRef SegmentIndex As Integer, ByRef p3 As Project3D_Deep)

            ' Any exception, including one from GetSegmentDx or from a partly finished item
            ' drawing, falls back to the single-section base drawing.
            Try
                If GetSegmentDx(p3).useSingleSection Then
                    DrawPlan_BASE(g, MyW, NN, NV, MyG, MyI, MyHeight, MyWidth, Xo, Yo, SCLP, SCL, C_Off, TempUP, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, p3)
                Else
                    DrawPlan_FromItems(g, NN, NV, MyG, MyI, MyHeight, MyWidth, Xo, Yo, SCLP, SCL, C_Off, TempUP, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, SegmentIndex, p3)
                End If
            Catch ex As Exception
                DrawPlan_BASE(g, MyW, NN, NV, MyG, MyI, MyHeight, MyWidth, Xo, Yo, SCLP, SCL, C_Off, TempUP, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, p3)
            End Try

        End Sub

        ''' <summary>
        ''' Computes the segment's plan length and direction, picks an element spacing W and a start
        ''' offset DHb from the wall type, then draws Nsegs + 1 elements along the line. TempUP is
        ''' toggled after each element and is ByRef, so its final parity carries over to the
        ''' caller's next segment. The local L2, and L1 further down, hide the segment fields of the
        ''' same name inside this method.
        ''' </summary>
        Public Sub DrawPlan_BASE(ByRef g As Graphics, ByRef MyW As Wall, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef MyG As GraphSetting,
                            ByRef MyI As ProjectInformation, ByRef MyHeight As Integer, ByRef MyWidth As Integer, ByRef Xo As Double, ByRef Yo As Double,
                            ByRef SCLP As Double, ByRef SCL As Double, ByRef C_Off As Double, ByRef TempUP As Boolean, ByRef OptDrawBlackWhite As Boolean,
                            ByRef OptUseCutter As Boolean, ByRef OuterCutterPath As Drawing2D.GraphicsPath, ByRef InnerCutterPath As Drawing2D.GraphicsPath, ByRef P3 As Project3D_Deep)


            Dim DHL As Double
            Dim DHb As Double
            Dim X01 As Double
            Dim Y01 As Double
            Dim X02 As Double
            Dim Y02 As Double
            Dim L2 As Double
            Dim al As Double
            Dim W As Double
            Dim iX As Integer
            Dim iY As Integer
            Dim Nsegs As Integer
            Dim i As Integer

            Dim DHbCr As Double
            Dim MyRot As Double
            Dim AlRad As Double

            Dim MyColor As Color = Color.Empty

            Try
                ' Each end resolves through its own flag, so a segment may join a fixed node in NN
                ' to a variable node in NV.
                If Not IsVar1() Then
                    X01 = NN(N1).X
                    Y01 = NN(N1).Y
                Else
                    X01 = NV(N1).X
                    Y01 = NV(N1).Y
                End If

                If Not IsVar2() Then
                    X02 = NN(N2).X
                    Y02 = NN(N2).Y
                Else
                    X02 = NV(N2).X
                    Y02 = NV(N2).Y
                End If

                ' Coincident end points would give a zero length and no direction; throwing jumps
                ' to the silent Catch, so nothing is drawn.
                If (X01 = X02) And (Y01 = Y02) Then Throw New Exception

                L2 = Math.Sqrt((X02 - X01) ^ 2 + (Y02 - Y01) ^ 2)
                W = MyW.S
                ' The angle is used as radians, and al converts it to degrees turned by 90 so that
                ' each element is drawn across the wall line.
                MyRot = FindAnglefromX(X02, Y02, X01, Y01)
                al = MyRot * 180 / Math.PI + 90

                Select Case MyW.WallType
                    Case 0
                        DHb = 0
                    Case 1, 11
                        ' Sheet widths are model sizes, so they are scaled by SCL / SCLP into the
                        ' plan units of L2; the first sheet is then placed one width in from the
                        ' start.
                        W = MyW.Sheet.b * SCL / SCLP
                        DHb = W
                    Case 2
                        ' Secant piles overlap, so consecutive positions are half the pile spacing
                        ' apart.
                        W = MyW.S / 2
                        'sdistance is not taken into account because this value is ~1 mm
                        DHb = 0
                    Case 3
                        ' The first pipe pile is centred half a spacing from the start node.
                        DHb = MyW.S / 2
                    Case 4
                        DHb = 0
                        Select Case MyW.WallTypeClassIndex
                            Case MODsteelSectionDB.TypeCodes.C, MODsteelSectionDB.TypeCodes.Tapertube
                                DHb = MyW.S / 2
                        End Select

                    Case 5
                        DHb = 0
                    Case 12
                        W = MyW.CorrugatedSheet.L * SCL / SCLP
                        'is not applicable for closed walls~
                        DHb = W
                End Select

                ' Assigning a Double to an Integer rounds to the nearest even value: L2 = 10 and W
                ' = 4 give 2.5, which becomes 2.
                Nsegs = L2 / W

                Dim N As Double = L2 / W
                Select Case MyW.WallType
                    Case 0
                        ' Timber lagging stretches the spacing so the beams fit the length
                        ' exactly. In the example above W becomes 10 / 2 = 5, and the loop places
                        ' beams at 0, 5 and 10.
                        W = L2 / Nsegs
                        N = L2 / W
                    Case 1, 11, 12
                        ' The first sheet already sits one width in, so one position is taken off.
                        ' L2 / W = 14.286 gives 13.286, which rounds to 13.
                        Nsegs = L2 / W - 1
                        N = L2 / W - 1
                    Case 3 '<- pipe pile wall
                        Nsegs = Math.Max((L2 - DHb) / W, 0)
                        ' With filler piles the positions double at half spacing and alternate
                        ' between main and filler piles, following the TempUP toggle.
                        If MyW.HasFillerPile Then Nsegs *= 2 : W *= 0.5
                    Case 4
                        If MyW.WallTypeClassIndex = MODsteelSectionDB.TypeCodes.C Or MyW.WallTypeClassIndex = MODsteelSectionDB.TypeCodes.Tapertube Then
                            ' The count is lowered by one for these section classes, and the lower
                            ' limit of 0 keeps at least the element at position zero.
                            Nsegs = Nsegs - 1
                            Nsegs = Math.Max(Nsegs, 0)
                        End If
                    Case 2 'secant wall
                        'do nothing
                End Select

                If MyW.WallType <> 4 And MyW.WallType <> 3 Then
                    ' Combined with the rounding above, this yields the ceiling of N to three
                    ' decimals: 13.286 raises Nsegs from 13 to 14. Pipe and type-4 walls keep
                    ' their own counts.
                    If Math.Round(N, 3) > Nsegs Then Nsegs += 1
                End If

                SetDetectionPath(X01, Y01, X02, Y02, MyRot, C_Off * 2, MyG, Xo, Yo)

                For i = 0 To Nsegs
                    ' The position runs i·W + DHb along the wall direction and C_Off across it. It
                    ' is then mapped to pixels from Xmin, with screen Y measured down from Ymax.
                    iX = Xo + MyG.ScaleX * (X01 + C_Off * Math.Sin(MyRot) + (i * W + DHb) * Math.Cos(MyRot) - MyG.Xmin)
                    iY = Yo + MyG.ScaleY * (MyG.Ymax - Y01 - (i * W + DHb) * Math.Sin(MyRot) + C_Off * Math.Cos(MyRot))
                    Select Case MyW.WallType
                        Case 2 '<- secant wall

                            ' The multiple-empty-pile layout is drawn only on positions where
                            ' TempUP is False; the other positions draw one pile at the computed
                            ' point.
                            If MyW.Secant_MultipleEmptyPiles And MyW.Secant_NemptyPiles > 1 Then
                                If TempUP = False Then
                                    Dim OPP_hAC As Double = SecantWall_MultiplePilesOffset(MyW, 0.5 * W, DHL)
                                    ' For counts other than 2 or 3 no case matches, so nothing is
                                    ' drawn at that position.
                                    Select Case MyW.Secant_NemptyPiles
                                        Case 2
                                            '**** two piles empty
                                            '   *     *      * <- full pile
                                            '     *          <- empty pile
                                            iX = Xo + MyG.ScaleX * (X01 + C_Off * Math.Sin(MyRot) + (i * W + DHb - OPP_hAC) * Math.Cos(MyRot) - MyG.Xmin)
                                            iY = Yo + MyG.ScaleY * (MyG.Ymax - Y01 - (i * W + DHb - OPP_hAC) * Math.Sin(MyRot) + C_Off * Math.Cos(MyRot))
                                            ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, al, iX, iY, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3, MyG)
                                            iX = Xo + MyG.ScaleX * (X01 + C_Off * Math.Sin(MyRot) + (i * W + DHb + OPP_hAC) * Math.Cos(MyRot) - MyG.Xmin)
                                            iY = Yo + MyG.ScaleY * (MyG.Ymax - Y01 - (i * W + DHb + OPP_hAC) * Math.Sin(MyRot) + C_Off * Math.Cos(MyRot))
                                            ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, al, iX, iY, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3, MyG)
                                        ' Draws one pile at the position itself, then two more
                                        ' shifted by OPP_hAC each way along the wall.
                                        Case 3
                                            '**** three/four piles empty
                                            '   *    *    *    *<- full piles
                                            '      *    *    <- empty pile
                                            ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, al, iX, iY, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3, MyG)
                                            '  only two plot here
                                            iX = Xo + MyG.ScaleX * (X01 + C_Off * Math.Sin(MyRot) + (i * W + DHb - OPP_hAC) * Math.Cos(MyRot) - MyG.Xmin)
                                            iY = Yo + MyG.ScaleY * (MyG.Ymax - Y01 - (i * W + DHb - OPP_hAC) * Math.Sin(MyRot) + C_Off * Math.Cos(MyRot))
                                            ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, al, iX, iY, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3, MyG)
                                            iX = Xo + MyG.ScaleX * (X01 + C_Off * Math.Sin(MyRot) + (i * W + DHb + OPP_hAC) * Math.Cos(MyRot) - MyG.Xmin)
                                            iY = Yo + MyG.ScaleY * (MyG.Ymax - Y01 - (i * W + DHb + OPP_hAC) * Math.Sin(MyRot) + C_Off * Math.Cos(MyRot))
                                            ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, al, iX, iY, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3, MyG)
                                    End Select
                                Else
                                    ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, al, iX, iY, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3, MyG)
                                End If
                            Else
                                ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, al, iX, iY, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3, MyG)
                            End If


                        Case 3
                            ' Only the filler positions, where TempUP is False, are shifted across
                            ' the wall by PileOffset, which is converted to pixels with ScaleX.
                            If MyW.HasFillerPile And Not TempUP Then
                                Dim Dx As Double

                                Dx = MyW.PileOffset * MyG.ScaleX
                                iX += -Dx * Math.Sin(MyRot)
                                iY += -Dx * Math.Cos(MyRot)
                                ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, al, iX, iY, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3, MyG)
                            Else
                                ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, al, iX, iY, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3, MyG)
                            End If
                        Case Else
                            ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, al, iX, iY, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3, MyG)
                    End Select

                    ' The alternation drives the secant and filler-pile patterns and also reaches
                    ' DrawPlan_WallSingle on every call.
                    If TempUP = False Then TempUP = True Else TempUP = False
                Next


                '************************************************************************************************************************
                '     REINFORCE SEGMENT WITH H-BEAMS (ONLY TIMBER LAGGING)
                DHbCr = DHb

                ' The lagging pass that follows draws in model coordinates rather than pixels,
                ' with one panel for each bay between consecutive beams.
                If MyW.WallType = 0 Then

                    al = al + 180
                    AlRad = al * Math.PI / 180

                    ' al + 90 equals the original angle in degrees plus 360, so MyRot points along
                    ' the segment again, while AlRad is perpendicular to it.
                    MyRot = al + 90
                    MyRot *= Math.PI / 180

                    Dim LagThick As Double
                    Dim LagArchAngle As Double
                    Dim CX As Double
                    Dim cY As Double
                    Dim DhL0 As Double
                    Dim L1 As Double
                    Dim LagX As Double

                    i = 0
                    ' The panel origin stays in model units, and only the extent test below
                    ' compares it, against the graph limits.
                    CX = X01 + C_Off * Math.Sin(MyRot) + (i * W + DHb) * Math.Cos(MyRot)
                    'DROP THE CONVERSION OF X TO SCREEN FOR NOW
                    cY = -(-Y01 - (i * W + DHb) * Math.Sin(MyRot) + C_Off * Math.Cos(MyRot))

                    ' Lagging thickness comes from the project's section tables and is scaled by
                    ' ConvDX; only concrete lagging also carries an arch angle.
                    If MyW.LagType = 0 Then
                        LagThick = P3.TimberLaggingSections(MyW.LagIndex_Timber).Thick * P3.GeneralInfo.ConvDX
                    ElseIf MyW.LagType = 1 Then
                        LagThick = P3.ConcreteLaggingSections(MyW.LagIndex_Conc).MySlab.H * P3.GeneralInfo.ConvDX
                        LagArchAngle = P3.ConcreteLaggingSections(MyW.LagIndex_Conc).ArchAngle
                    End If

                    LagX = CX + DHbCr * Math.Cos(AlRad) + (MyW.Beam.D - MyW.Beam.tf) * SCL / SCLP
                    ' A panel spans the clear gap between two beam webs. For example, S = 2 and tw
                    ' = 0.01 at a scale ratio of 1 give 1.98.
                    L1 = MyW.S - MyW.Beam.tw * 2 * SCL / SCLP



                    ' Nsegs + 1 beams leave Nsegs bays, so the index stops one short of the beam
                    ' loop.
                    For i = 0 To Nsegs - 1

                        LagX = X01 + C_Off * Math.Sin(MyRot) + (i * W + DHb) * Math.Cos(MyRot)
                        ' Y01 is reused from here on as the panel's Y: the bay centre at S/2 + i·S
                        ' along the wall, moved back across it by the beam depth less one flange.
                        Y01 = cY + DHbCr * Math.Sin(AlRad) _
                            + (MyW.S / 2 + i * MyW.S - MyW.Beam.tw * SCL / SCLP) * Math.Sin(MyRot) _
                            + (MyW.Beam.D - MyW.Beam.tf) * SCL / SCLP * Math.Sin(MyRot - Math.PI / 2)

                        ' LagPosition sets how far the panel sits across the wall, measured along
                        ' MyRot - π/2. 1 places it at the beam depth less one flange, 2 a full
                        ' lagging thickness past the whole beam depth, and 0 halfway between the
                        ' lagging thickness and that depth.
                        Select Case MyW.LagPosition
                            Case -2
                                LagX = CX + DHbCr * Math.Cos(AlRad) - DhL0 * Math.Cos(MyRot - Math.PI / 2) + (MyW.S / 2 + i * MyW.S) * Math.Cos(MyRot)
                            Case -1
                                LagX = CX + DHbCr * Math.Cos(AlRad) + (LagThick + (MyW.Beam.tf) * SCL / SCLP) * Math.Cos(MyRot - Math.PI / 2) + (MyW.S / 2 + i * MyW.S) * Math.Cos(MyRot)
                            Case 0
                                LagX = CX + DHbCr * Math.Cos(AlRad) + (LagThick * 0.5 + (MyW.Beam.D - MyW.Beam.tf) * 0.5 * SCL / SCLP) * Math.Cos(MyRot - Math.PI / 2) + (MyW.S / 2 + i * MyW.S) * Math.Cos(MyRot)
                            Case 1
                                LagX = CX + DHbCr * Math.Cos(AlRad) + ((MyW.Beam.D - MyW.Beam.tf) * SCL / SCLP) * Math.Cos(MyRot - Math.PI / 2) + (MyW.S / 2 + i * MyW.S) * Math.Cos(MyRot)
                            Case 2
                                LagX = CX + DHbCr * Math.Cos(AlRad) + (LagThick + (MyW.Beam.D) * SCL / SCLP) * Math.Cos(MyRot - Math.PI / 2) + (MyW.S / 2 + i * MyW.S) * Math.Cos(MyRot)
                        End Select

                        ' Panels whose reference point lies outside the graph's model extents are
                        ' skipped, not clipped.
                        If Y01 <= MyG.Ymax And Y01 >= MyG.Ymin Then
                            If LagX >= MyG.Xmin And LagX <= MyG.Xmax Then
                                Select Case MyW.LagType
                                    ' Types 0 and 2 use the same timber routine with different
                                    ' colours; type 1 also passes the arch angle for the concrete
                                    ' shape.
                                    Case 0
                                        DrawTopViewDeepEX.DrawPlan_TimberLagging(g, MyG, LagThick, LagX, Y01, L1, al, Xo, Yo, Color.Brown, SCLP, Color.Orange)
                                    Case 1
                                        DrawTopViewDeepEX.DrawPlan_ConcreteLagging(g, MyG, LagThick, LagX, Y01, L1, al, Xo, Yo, Color.Brown, SCLP, LagArchAngle)
                                    Case 2
                                        DrawTopViewDeepEX.DrawPlan_TimberLagging(g, MyG, LagThick, LagX, Y01, L1, al, Xo, Yo, Color.Crimson, SCLP, Color.DarkRed)
                                End Select
                            End If
                        End If


                    Next


                End If

            Catch ex As Exception

            End Try

        End Sub

    End Class
End Module
