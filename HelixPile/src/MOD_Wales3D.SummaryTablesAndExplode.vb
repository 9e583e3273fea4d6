' Draws result diagrams and their value labels along a wale segment. It builds string tables of
' stage results, segment results and segment input. It also splits shared wale section assignments
' so that segments get their own section copies. Drawing maps model coordinates to pixels through
' the GraphSetting scales and plots each value sideways from the segment chord; Draw_Along_Points
' fills the diagram and, when asked, passes the same arguments to PlotValuesLocalMaximaMin for
' labels. The tables are two-dimensional String arrays indexed (column, row), with two optional
' header rows for titles and units. The splitting code shares state through each segment's
' WL_Index and WalerSectionType and the section list, which grows by clones appended at its end
' and named "WL" plus their position; the tables then read the changed indices through the
' section-name methods.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Partial Module MOD_Wales3D
    Partial Class WaleSegment
        ''' <summary>
        ''' Fills the diagram of one result along the segment. A closed path starts on the baseline
        ''' at the first station, visits the VALI tip and then the VALJ tip at each station, and
        ''' returns to the baseline at the last station. It is filled with a see-through version of
        ''' MyFillBrush's colour and outlined with MyPen. Two values per station let the outline
        ''' show a step where the value jumps at a station.
        ''' </summary>
        Public Sub Draw_Along_Points(ByRef g As Graphics, ByRef W As WalerBeamResults, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByVal MyPen As Pen, ByRef Offset As Double, ByRef VALI() As Double, ByRef VALJ() As Double, ByVal iR As Integer, ByVal MyUnit As String, ByRef OptTypeValSwitch As Boolean, ByVal ShowMyMinMax As Boolean)
            Dim MyFont As New Font("Arial", 8, FontStyle.Regular)
            Dim i, j, X1, Y1, X2, Y2 As Integer
            Dim myBrush1 As SolidBrush        'Define the brush as a Solid brush
            Dim myBrush2 As SolidBrush        'Define the brush as a Solid brush
            myBrush1 = New SolidBrush(Color.Black)
            myBrush2 = New SolidBrush(Color.Black)
            ' Xs and Ys convert model units to pixels; screen Y grows downward, so y is measured
            ' down from MyG.Ymax while x is measured right from MyG.Xmin.
            Dim Xs As Double = MyG.ScaleX
            Dim Ys As Double = MyG.ScaleY

            Dim MyPathV As New GraphicsPath
            Try
                'define global ang:
                Dim jEnd As Integer = VALI.GetUpperBound(0)
                ' jEnd comes from VALI, so W.x, W.y and VALJ need at least as many entries. angGLB
                ' is the direction from the last station to the first, turned a quarter turn, so
                ' values are drawn across the chord. For example, if FindAnglefromX returns 0,
                ' angGLB is π/2, the cosine term is about 0 and only Y moves, by value times
                ' SCLDraw.
                Dim angGLB As Double = FindAnglefromX(W.x(jEnd), W.y(jEnd), W.x(0), W.y(0))
                angGLB = angGLB + Math.PI / 2
                i = 0
                ' Offset shifts the whole diagram, baseline included, by Offset model units scaled
                ' by Xs or Ys, while values are scaled by SCLDraw alone, so SCLDraw is pixels per
                ' unit of result. Points are held in Integer variables, so each is rounded to
                ' whole pixels.
                Y1 = Yo + (MyG.Ymax - W.y(i)) * Ys + Offset * Math.Sin(angGLB) * Ys
                X1 = Xo + (W.x(i) - MyG.Xmin) * Xs - Offset * Math.Cos(angGLB) * Xs
                For i = 0 To jEnd
                    ' The first edge at each station ends on the VALI tip; after the first station
                    ' it starts from the previous station's VALJ tip.
                    Y2 = Yo + (MyG.Ymax - W.y(i)) * Ys + VALI(i) * SCLDraw * Math.Sin(angGLB) + Offset * Math.Sin(angGLB) * Ys
                    X2 = Xo + (W.x(i) - MyG.Xmin) * Xs - VALI(i) * SCLDraw * Math.Cos(angGLB) - Offset * Math.Cos(angGLB) * Xs
                    MyPathV.AddLine(X1, Y1, X2, Y2)

                    ' X1 and Y1 now hold the VALJ tip, which becomes the start of the next
                    ' station's first edge.
                    Y1 = Yo + (MyG.Ymax - W.y(i)) * Ys + VALJ(i) * SCLDraw * Math.Sin(angGLB) + Offset * Math.Sin(angGLB) * Ys
                    X1 = Xo + (W.x(i) - MyG.Xmin) * Xs - VALJ(i) * SCLDraw * Math.Cos(angGLB) - Offset * Math.Cos(angGLB) * Xs
                    MyPathV.AddLine(X2, Y2, X1, Y1)
                Next i
                ' After the loop X2 and Y2 still hold the VALI tip of the last station; the final
                ' edge goes from there to the baseline, and CloseFigure joins the baseline back to
                ' the starting point.
                i = jEnd
                Y1 = Yo + (MyG.Ymax - W.y(i)) * Ys + Offset * Math.Sin(angGLB) * Ys
                X1 = Xo + (W.x(i) - MyG.Xmin) * Xs - Offset * Math.Cos(angGLB) * Xs
                MyPathV.AddLine(X2, Y2, X1, Y1)
                MyPathV.CloseFigure()


                ' The transparency level passed to ReturnColor is at least 25, so a setting of 10
                ' is used as 25.
                j = CInt(Math.Max(ModMain.ShowTransparentLevel, 25))
                myBrush1.Color = ReturnColor(ShowTransparentModel, j, MyFillBrush.Color)

                ' Any exception while building or drawing the path is swallowed, so a short value
                ' array leaves the diagram undrawn while the labels and disposal below still run.
                g.FillPath(myBrush1, MyPathV)
                g.DrawPath(MyPen, MyPathV)
            Catch PathException As Exception
            End Try

            ' Labels are drawn after the fill so the text sits on top of it.
            If ShowMyMinMax Then Me.PlotValuesLocalMaximaMin(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, VALI, VALJ, iR, MyUnit, OptTypeValSwitch)
            MyPathV.Dispose()
            myBrush1.Dispose()
            myBrush2.Dispose()
            MyFont.Dispose()
        End Sub
        ''' <summary>
        ''' Writes value labels at the tips of the same diagram, using the placement formula of
        ''' Draw_Along_Points so labels land on its outline. With OptTypeValSwitch off it marks
        ''' local peaks of VALI; with it on it marks both ends and each station where the value
        ''' jumps.
        ''' </summary>
        Public Sub PlotValuesLocalMaximaMin(ByRef g As Graphics, ByRef W As WalerBeamResults, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByVal MyPen As Pen, ByRef Offset As Double, ByRef VALI() As Double, ByRef VALJ() As Double, ByVal iR As Integer, ByRef MyUnit As String, ByRef OptTypeValSwitch As Boolean)
            Dim Xs As Double = MyG.ScaleX
            Dim Ys As Double = MyG.ScaleY
            Dim i, X, Y As Integer
            Dim CMDstr As String
            Try
                ' Here jEnd comes from W.y rather than VALI, so VALI and VALJ need at least that
                ' many entries or the Catch below silently ends the labelling.
                Dim jEnd As Integer = W.y.GetUpperBound(0)
                Dim angGLB As Double = FindAnglefromX(W.x(jEnd), W.y(jEnd), W.x(0), W.y(0))
                angGLB = angGLB + Math.PI / 2
                If OptTypeValSwitch = False Then
                    ' Only interior stations can be peaks, and both comparisons are strict, so a
                    ' flat top of equal values gets no label. Example: VALI = {1, -3, 2} gives
                    ' |-3| > 1 and |-3| > 2, so station 1 is labelled -3 rounded to iR places,
                    ' followed by MyUnit.
                    For i = 1 To jEnd - 1
                        If Math.Abs(VALI(i)) > Math.Abs(VALI(i - 1)) And Math.Abs(VALI(i)) > Math.Abs(VALI(i + 1)) Then
                            Y = Yo + (MyG.Ymax - W.y(i)) * Ys + VALI(i) * SCLDraw * Math.Sin(angGLB) + Offset * Math.Sin(angGLB) * Ys
                            X = Xo + (W.x(i) - MyG.Xmin) * Xs - VALI(i) * SCLDraw * Math.Cos(angGLB) - Offset * Math.Cos(angGLB) * Xs
                            CMDstr = CStr(Math.Round(VALI(i), iR)) + MyUnit
                            g.DrawString(CMDstr, MyFontSmall, Brushes.Black, X, Y)
                        End If
                    Next i
                Else
                    ' The first station is labelled with VALJ, the value just after the start.
                    i = 0
                    Y = Yo + (MyG.Ymax - W.y(i)) * Ys + VALJ(i) * SCLDraw * Math.Sin(angGLB) + Offset * Math.Sin(angGLB) * Ys
                    X = Xo + (W.x(i) - MyG.Xmin) * Xs - VALJ(i) * SCLDraw * Math.Cos(angGLB) - Offset * Math.Cos(angGLB) * Xs
                    CMDstr = CStr(Math.Round(VALJ(i), iR)) + MyUnit
                    g.DrawString(CMDstr, MyFontSmall, Brushes.Black, X, Y)

                    ' A station where VALI and VALJ differ holds a jump, so both sides are
                    ' labelled, each at its own tip.
                    For i = 1 To jEnd - 1
                        If VALI(i) <> VALJ(i) Then
                            Y = Yo + (MyG.Ymax - W.y(i)) * Ys + VALI(i) * SCLDraw * Math.Sin(angGLB) + Offset * Math.Sin(angGLB) * Ys
                            X = Xo + (W.x(i) - MyG.Xmin) * Xs - VALI(i) * SCLDraw * Math.Cos(angGLB) - Offset * Math.Cos(angGLB) * Xs
                            CMDstr = CStr(Math.Round(VALI(i), iR)) + MyUnit
                            g.DrawString(CMDstr, MyFontSmall, Brushes.Black, X, Y)

                            Y = Yo + (MyG.Ymax - W.y(i)) * Ys + VALJ(i) * SCLDraw * Math.Sin(angGLB) + Offset * Math.Sin(angGLB) * Ys
                            X = Xo + (W.x(i) - MyG.Xmin) * Xs - VALJ(i) * SCLDraw * Math.Cos(angGLB) - Offset * Math.Cos(angGLB) * Xs
                            CMDstr = CStr(Math.Round(VALJ(i), iR)) + MyUnit
                            g.DrawString(CMDstr, MyFontSmall, Brushes.Black, X, Y)
                        End If
                    Next i

                    ' The last station is labelled with VALI, the value just before the end.
                    i = jEnd
                    Y = Yo + (MyG.Ymax - W.y(i)) * Ys + VALI(i) * SCLDraw * Math.Sin(angGLB) + Offset * Math.Sin(angGLB) * Ys
                    X = Xo + (W.x(i) - MyG.Xmin) * Xs - VALI(i) * SCLDraw * Math.Cos(angGLB) - Offset * Math.Cos(angGLB) * Xs
                    CMDstr = CStr(Math.Round(VALI(i), iR)) + MyUnit
                    g.DrawString(CMDstr, MyFontSmall, Brushes.Black, X, Y)
                End If

            Catch MyC As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Keeps WL_Index when it appears in LST and otherwise resets it to 0, so a null or empty
        ''' LST gives 0. Example: with LST = {2, 5}, WL_Index 5 stays 5 while WL_Index 3 becomes 0.
        ''' WLS is not read.
        ''' </summary>
        Public Sub CheckWaleSectionIndex(ByRef LST() As Integer, ByRef WLS As List(Of WaleSection))
            If LST IsNot Nothing Then
                For i = 0 To LST.GetUpperBound(0)
                    If LST(i) = WL_Index Then
                        WL_Index = LST(i)
                        Exit Sub  '### QUIT
                    End If
                Next
            End If
            WL_Index = 0 'Default
        End Sub
        ''' <summary>
        ''' Applies the check to each segment in W3; the segment it is called on changes only if it
        ''' is itself in W3, and a null W3 changes nothing.
        ''' </summary>
        Public Sub CheckWaleSectionIndex(ByRef LST() As Integer, ByRef WLS As List(Of WaleSection), ByRef W3 As List(Of WaleSegment))
            If W3 IsNot Nothing Then
                For iW3 = 0 To W3.Count - 1
                    W3(iW3).CheckWaleSectionIndex(LST, WLS)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Picks the section at WL_Index from the list that WalerSectionType selects: 0 uses WSEC,
        ''' 1 HydraulicWalers and 2 TimberWalerSections, while any other type returns an empty
        ''' string.
        ''' </summary>
        Public Function GetSectionDescription(ByVal WSEC As List(Of WaleSection), ByRef HydraulicWalers As List(Of HydraulicWale), ByRef TimberWalerSections As List(Of TimberSection), ByRef MyI As ProjectInformation) As String
            GetSectionDescription = ""
            Dim iSec As Integer = WL_Index
            Select Case WalerSectionType
                Case 0
                    ' Only type 0 clamps the index to the last section, e.g. WL_Index 8 with 5
                    ' sections reads section 4; types 1 and 2 use WL_Index as it is.
                    iSec = Math.Min(iSec, WSEC.Count - 1)
                    GetSectionDescription = GetSectionDescription(WSEC.Item(iSec), MyI)
                Case 1
                    GetSectionDescription = HydraulicWalers.Item(iSec).Name
                Case 2
                    GetSectionDescription = TimberWalerSections.Item(iSec).Name
            End Select
        End Function

        ''' <summary>
        ''' Bare name of this segment's section. Type 2 is looked up in TimberWalerSections, any
        ''' other non-zero type in HydraulicWalers and type 0 in WaleSections.
        ''' </summary>
        Public Function GetSectionName(ByRef P3 As Project3D_Deep) As String
            If WalerSectionType = 2 Then Return P3.TimberWalerSections.Item(WL_Index).Name
            If WalerSectionType <> 0 Then Return P3.HydraulicWalers.Item(WL_Index).Name
            Return P3.WaleSections.Item(WL_Index).Name
        End Function

        ''' <summary>
        ''' Builds display text from the section's own Type. A beam (type 0) gives its section name,
        ''' prefixed with the beam count, e.g. "2x" before the name for two beams. Type 1 gives "RE"
        ''' followed by H and Bf rounded to RoundDX places, e.g. H 12.345, Bf 6.1 and RoundDX 1 give
        ''' "RE12.3x6.1". Other types give "".
        ''' </summary>
        Public Function GetSectionDescription(ByRef Wsec As WaleSection, ByRef MyI As ProjectInformation) As String
            GetSectionDescription = ""
            Select Case Wsec.Type

                Case 0
                    GetSectionDescription = Wsec.BM.Section
                    ' And evaluates both sides; the prefix needs UseMultipleBeams set and more
                    ' than one beam.
                    If Wsec.UseMultipleBeams And Wsec.nBeams > 1 Then GetSectionDescription = CStr(Wsec.nBeams) & "x" & GetSectionDescription
                Case 1
                    GetSectionDescription = "RE" & Math.Round(Wsec.SL.H, MyI.RoundDX) & "x" & Math.Round(Wsec.SL.Bf, MyI.RoundDX)
            End Select
        End Function

        ''' <summary>
        ''' Fills S with one row per stage of this segment: 7 columns (stage, moment, shear, axial
        ''' and three ratios) and one row per stage, plus 2 header rows when OptHeaderB is set.
        ''' ReDim discards whatever S held; for example, 3 stages with headers give S(6, 4).
        ''' </summary>
        Public Sub GenerateSummaryTable(ByRef S As String(,), ByRef OptHeaderB As Boolean, ByRef MyI As ProjectInformation)
            'Check bounds
            Dim StopIndex As Integer = Me.IsActive.GetUpperBound(0)
            Dim HeaderL As Integer = 0
            If OptHeaderB Then HeaderL = 2
            ReDim S(6, StopIndex + HeaderL)

            Dim Row, iStage As Integer
            If OptHeaderB Then
                Row = 0
                S(0, Row) = "Stage"
                S(1, Row) = "Moment"
                S(2, Row) = "Shear"
                S(3, Row) = "Axial"
                S(4, Row) = "RAT"
                S(5, Row) = "RAT M"
                S(6, Row) = "RAT V"

                Row = 1
                S(0, Row) = "Number"
                S(1, Row) = "(" & MyI.UnitM & ")"
                S(2, Row) = "(" & MyI.UnitF & ")"
                S(3, Row) = "(" & MyI.UnitF & ")"
                S(4, Row) = "-"
                S(5, Row) = "-"
                S(6, Row) = "-"
            End If
            For iStage = 0 To StopIndex
                Row = iStage + HeaderL
                S(0, Row) = "Stage " & iStage
                ' Inactive stages, and active ones with no results, show "-" in every value
                ' column; only the stage label is filled.
                If IsActive(iStage) Then
                    If Me.MyWaler.RES Is Nothing Then
                        For c = 1 To S.GetUpperBound(0)
                            S(c, Row) = "-"
                        Next
                    Else
                        ' Numbers go into String cells by implicit conversion; moment and forces
                        ' use the project rounding, while ratios are fixed at 3 decimals.
                        S(1, Row) = Math.Round(Me.MyWaler.RES(iStage).Mmax, MyI.RoundM)
                        S(2, Row) = Math.Round(Me.MyWaler.RES(iStage).Vmax, MyI.RoundF)
                        S(3, Row) = Math.Round(Me.MyWaler.RES(iStage).Pmax, MyI.RoundF)
                        S(4, Row) = Math.Round(Me.MyWaler.RES(iStage).StressCheckMax, 3)
                        S(5, Row) = Math.Round(Me.MyWaler.RES(iStage).StressCheckMaxM, 3)
                        S(6, Row) = Math.Round(Me.MyWaler.RES(iStage).StressCheckMaxV, 3)
                    End If
                Else
                    For c = 1 To S.GetUpperBound(0)
                        S(c, Row) = "-"
                    Next
                End If
            Next iStage
        End Sub
        ''' <summary>
        ''' Fills S with one row per segment in W: 11 columns from name and elevation through
        ''' forces, ratios, length and weight to section. S is Nothing on return when W is null or
        ''' empty. OptShowAll lists every segment; otherwise only those within 0.5 of Zlowest are
        ''' listed.
        ''' </summary>
        Public Sub GenerateSummaryTable(ByRef S As String(,), ByRef OptHeaderB As Boolean, ByRef W As List(Of WaleSegment), ByRef OptShowAll As Boolean, ByRef Zlowest As Double, ByRef P3 As Project3D_Deep)
            S = Nothing
            Dim HeaderL As Integer = 0
            If OptHeaderB Then HeaderL = 2
            If W IsNot Nothing Then
                If W.Count <> 0 Then


                    Dim StopIndex, Row, iWale As Integer
                    If OptShowAll Then
                        StopIndex = W.Count - 1
                        ReDim S(10, StopIndex + HeaderL)
                        If OptHeaderB Then
                            Row = 0
                            S(0, Row) = "Waler"
                            S(1, Row) = "Elev."
                            S(2, Row) = "Moment"
                            S(3, Row) = "Shear"
                            S(4, Row) = "Axial"
                            S(5, Row) = "RAT"
                            S(6, Row) = "RAT M"
                            S(7, Row) = "RAT V"
                            S(8, Row) = "Length"
                            S(9, Row) = "Weight"
                            S(10, Row) = "Section"

                            Row = 1
                            S(0, Row) = "Name"
                            S(1, Row) = "(" & P3.GeneralInfo.UnitL & ")"
                            S(2, Row) = "(" & P3.GeneralInfo.UnitM & ")"
                            S(3, Row) = "(" & P3.GeneralInfo.UnitF & ")"
                            S(4, Row) = "(" & P3.GeneralInfo.UnitF & ")"
                            S(5, Row) = "-"
                            S(6, Row) = "-"
                            S(7, Row) = "-"
                            S(8, Row) = "(" & P3.GeneralInfo.UnitL & ")"
                            S(9, Row) = "(" & P3.GeneralInfo.UnitF & ")"
                            S(10, Row) = " "

                        End If
                        For iWale = 0 To StopIndex
                            Row = iWale + HeaderL
                            S(0, Row) = W.Item(iWale).Name
                            ' Elevation and length are rounded to 3 decimals whatever the project
                            ' settings.
                            S(1, Row) = Math.Round(W.Item(iWale).Z, 3)
                            S(2, Row) = Math.Round(W.Item(iWale).MyWaler.MMax, P3.GeneralInfo.RoundM)
                            S(3, Row) = Math.Round(W.Item(iWale).MyWaler.Vmax, P3.GeneralInfo.RoundF)
                            S(4, Row) = Math.Round(W.Item(iWale).MyWaler.Pmax, P3.GeneralInfo.RoundF)
                            S(5, Row) = Math.Round(W.Item(iWale).MyWaler.StressCheckMax, 3)
                            S(6, Row) = Math.Round(W.Item(iWale).MyWaler.StressCheckMaxM, 3)
                            S(7, Row) = Math.Round(W.Item(iWale).MyWaler.StressCheckMaxV, 3)
                            S(8, Row) = Math.Round(W.Item(iWale).ReturnLength(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True), 3)
                            ' Weight from TotalWeight is converted by ConvWLtoF and kept to two
                            ' more decimals than forces, e.g. RoundF 1 gives 3 decimals.
                            S(9, Row) = Math.Round(W.Item(iWale).TotalWeight(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSections, P3.Timber, P3.HydraulicWalers, P3.TimberWalerSections, P3.GeneralInfo, P3.WaleSegments) * P3.GeneralInfo.ConvWLtoF, P3.GeneralInfo.RoundF + 2)
                            ' In this mode the column uses GetSectionDescription, so beams carry
                            ' their count and type-1 sections their dimensions.
                            S(10, Row) = W.Item(iWale).GetSectionDescription(P3.WaleSections, P3.HydraulicWalers, P3.TimberWalerSections, P3.GeneralInfo)
                        Next iWale
                    Else
                        ' Filtered mode makes two passes with the same test: the first counts
                        ' matches to size S and the second fills rows, so both passes must keep
                        ' the same tolerance. Starting at -1 makes StopIndex the last data row
                        ' index, e.g. 3 matches give 2.
                        StopIndex = -1
                        Dim ELEVtol As Double = 0.5
                        For iWale = 0 To W.Count - 1
                            If VAL_IsWithinTolerance(W.Item(iWale).Z, Zlowest, ELEVtol) Then StopIndex = StopIndex + 1
                        Next iWale
                        ReDim S(10, StopIndex + HeaderL)
                        ' Row starts at -1 so that, without headers, the first match lands on row
                        ' 0; with headers Row ends the header block at 1 and the first match lands
                        ' on row 2.
                        Row = -1
                        If OptHeaderB Then
                            Row = 0
                            S(0, Row) = "Waler"
                            S(1, Row) = "Elev."
                            S(2, Row) = "Moment"
                            S(3, Row) = "Shear"
                            S(4, Row) = "Axial"
                            S(5, Row) = "RAT"
                            S(6, Row) = "RAT M"
                            S(7, Row) = "RAT V"
                            S(8, Row) = "Length"
                            S(9, Row) = "Weight"
                            S(10, Row) = "Section"

                            Row = 1
                            S(0, Row) = "Name"
                            S(1, Row) = "(" & P3.GeneralInfo.UnitL & ")"
                            S(2, Row) = "(" & P3.GeneralInfo.UnitM & ")"
                            S(3, Row) = "(" & P3.GeneralInfo.UnitF & ")"
                            S(4, Row) = "(" & P3.GeneralInfo.UnitF & ")"
                            S(5, Row) = "-"
                            S(6, Row) = "-"
                            S(7, Row) = "-"
                            S(8, Row) = "(" & P3.GeneralInfo.UnitL & ")"
                            S(9, Row) = "(" & P3.GeneralInfo.UnitF & ")"
                            S(10, Row) = " "

                        End If
                        For iWale = 0 To W.Count - 1
                            If VAL_IsWithinTolerance(W.Item(iWale).Z, Zlowest, ELEVtol) Then
                                Row = Row + 1
                                S(0, Row) = W.Item(iWale).Name
                                S(1, Row) = Math.Round(W.Item(iWale).Z, 3)
                                S(2, Row) = Math.Round(W.Item(iWale).MyWaler.MMax, P3.GeneralInfo.RoundM)
                                S(3, Row) = Math.Round(W.Item(iWale).MyWaler.Vmax, P3.GeneralInfo.RoundF)
                                S(4, Row) = Math.Round(W.Item(iWale).MyWaler.Pmax, P3.GeneralInfo.RoundF)
                                S(5, Row) = Math.Round(W.Item(iWale).MyWaler.StressCheckMax, 3)
                                S(6, Row) = Math.Round(W.Item(iWale).MyWaler.StressCheckMaxM, 3)
                                S(7, Row) = Math.Round(W.Item(iWale).MyWaler.StressCheckMaxV, 3)
                                S(8, Row) = Math.Round(W.Item(iWale).ReturnLength(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True), 3)
                                S(9, Row) = Math.Round(W.Item(iWale).TotalWeight(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSections, P3.Timber, P3.HydraulicWalers, P3.TimberWalerSections, P3.GeneralInfo, P3.WaleSegments) * P3.GeneralInfo.ConvWLtoF, P3.GeneralInfo.RoundF + 2)

                                ' This column takes the bare section name rather than
                                ' GetSectionDescription.
                                S(10, Row) = W.Item(iWale).GetSectionName(P3)
                            End If
                        Next iWale
                    End If


                End If
            End If
        End Sub

        ''' <summary>
        ''' Lists the input of each segment in W: name, elevation, section name, end node names,
        ''' wall perimeter name, support index and the names of the start and end walers. Two header
        ''' rows are always written, so S is sized (8, count + 1). S is Nothing when W is null or
        ''' empty.
        ''' </summary>
        Public Sub GenerateInputTable(ByRef S As String(,), ByRef W As List(Of WaleSegment), ByRef P3 As Project3D_Deep)
            S = Nothing
            If W IsNot Nothing Then
                If W.Count <> 0 Then

                    Dim StopIndex, Row, iWale As Integer
                    StopIndex = W.Count - 1
                    ReDim S(8, StopIndex + 2)
                    Row = 0
                    S(0, Row) = "Wale"
                    S(1, Row) = "Elev."
                    S(2, Row) = "Wale"
                    S(3, Row) = "From"
                    S(4, Row) = "To"
                    S(5, Row) = "Wall"
                    S(6, Row) = "Support"
                    S(7, Row) = "Start"
                    S(8, Row) = "End"

                    Row = 1
                    S(0, Row) = "Name"
                    S(1, Row) = "(" & P3.GeneralInfo.UnitL & ")"
                    S(2, Row) = "Section"
                    S(3, Row) = "Node"
                    S(4, Row) = "Node"
                    S(5, Row) = "Perimeter"
                    S(6, Row) = "Index"
                    S(7, Row) = "Waler"
                    S(8, Row) = "Waler"

                    For iWale = 0 To StopIndex
                        Row = 2 + iWale
                        S(0, Row) = W.Item(iWale).Name
                        S(1, Row) = Math.Round(W.Item(iWale).Z, 3)
                        S(2, Row) = W.Item(iWale).GetSectionName(P3)
                        ' N1, N2, WP_Index and the start and end indices are used directly as
                        ' positions in the P3 lists and in W, so they must be in range.
                        S(3, Row) = P3.NODES.Item(W.Item(iWale).N1()).Name
                        S(4, Row) = P3.NODES.Item(W.Item(iWale).N2()).Name
                        S(5, Row) = P3.WallPerimeters.Item(W.Item(iWale).WP_Index).Name
                        S(6, Row) = CStr(W.Item(iWale).SP_Index)
                        ' A negative index means no adjoining waler and shows "N/A"; otherwise the
                        ' cell shows the name of the segment at that position in W.
                        If W.Item(iWale).StartWalerIndex >= 0 Then
                            S(7, Row) = W.Item(W.Item(iWale).StartWalerIndex).Name
                        Else
                            S(7, Row) = "N/A"
                        End If
                        If W.Item(iWale).EndWalerIndex >= 0 Then
                            S(8, Row) = W.Item(W.Item(iWale).EndWalerIndex).Name
                        Else
                            S(8, Row) = "N/A"
                        End If
                    Next iWale
                End If
            End If
        End Sub
        ''' <summary>
        ''' Gives each segment that shares its section index with another segment of the same type
        ''' its own clone of that section. After each split the scan restarts from the first
        ''' segment, because the split changes indices that earlier checks relied on.
        ''' </summary>
        Public Sub Explode_All(ByRef W As List(Of WaleSegment), ByRef WS As List(Of WaleSection))
            If W IsNot Nothing Then
                If W.Count <> 0 Then

                    Dim StopIndex, iWale As Integer
                    StopIndex = W.Count - 1
                    Dim IsUnique(StopIndex) As Boolean
TEST_AGAIN:
                    For iWale = 0 To StopIndex
                        IsUnique(iWale) = W.Item(iWale).IsUnique(W, iWale)
                        If IsUnique(iWale) = False Then
                            Call ExlodeSameWalerList(iWale, W, WS)
                            GoTo TEST_AGAIN
                        End If
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' Returns True when no other segment in W of the same section type uses this segment's WL_Index. It compares
        ''' against Me, so it must be called on W(MyIndx).
        ''' </summary>
        Private Function IsUnique(ByRef W As List(Of WaleSegment), ByRef MyIndx As Integer) As Boolean
            IsUnique = True
            For i = 0 To W.Count - 1
                If i <> MyIndx Then
                    If W.Item(i).WL_Index = Me.WL_Index And W.Item(i).WalerSectionType = Me.WalerSectionType Then
                        IsUnique = False
                        Exit Function  '###QUIT
                    End If
                End If
            Next i
        End Function
        ''' <summary>
        ''' Each type-isHYD segment sharing section iWS, except MyIndx, gets a fresh clone of that
        ''' section appended to WS and named after its new position; MyIndx keeps the original.
        ''' Example: WS holds 5 sections and segments 1, 3 and 4 share section 2 with MyIndx 3, so
        ''' segment 1 gets "WL5" at index 5 and segment 4 gets "WL6" at index 6.
        ''' </summary>
        Private Sub ExlodeSameWalerList(ByRef MyIndx As Integer, ByRef W As List(Of WaleSegment), ByRef WS As List(Of WaleSection), Optional ByRef isHYD As Integer = 0)
            'find same waler list...
            Dim LST() As Integer
            ' iWS is read before any index changes, so every clone copies the same source section.
            Dim iWS As Integer = W.Item(MyIndx).WL_Index
            Call ReturnSameWalerIndexes(iWS, W, LST, isHYD)

            Dim Last As Integer = WS.Count - 1
            For i = 0 To LST.GetUpperBound(0)
                If LST(i) <> MyIndx Then
                    Last = Last + 1
                    WS.Add(WS.Item(iWS).Clone)
                    Last = WS.Count - 1
                    WS.Item(Last).Name = "WL" & Last
                    'New waler section added at the end of MyWale list:
                    W.Item(LST(i)).WL_Index = Last

                End If
            Next i
        End Sub
        ''' <summary>
        ''' Collects, in ascending order, the positions in W of segments whose WL_Index equals
        ''' iWaleSec and whose WalerSectionType equals isHYD. LST is Nothing when none match and
        ''' grows one element at a time with ReDim Preserve.
        ''' </summary>
        Private Sub ReturnSameWalerIndexes(ByRef iWaleSec As Integer, ByRef W As List(Of WaleSegment), ByRef LST() As Integer, ByRef isHYD As Integer)
            LST = Nothing
            Dim CNT As Integer = -1
            For i = 0 To W.Count - 1
                If W.Item(i).WL_Index = iWaleSec And W.Item(i).WalerSectionType = isHYD Then
                    CNT = CNT + 1
                    ReDim Preserve LST(CNT)
                    LST(CNT) = i
                End If
            Next i
        End Sub
        Public Sub Explode_ByLength(ByRef W As List(Of WaleSegment))
            Dim L(W.Count - 1) As Double
            For i = 0 To W.Count - 1

            Next i
        End Sub
        ''' <summary>
        ''' Array form of the elevation search: returns the positions in W whose Z is within 0.5 of
        ''' the Z of W(MyIndex), in ascending order, or Nothing when none match.
        ''' </summary>
        Public Sub ReturnSameElevationWalerList(ByRef W() As WaleSegment, ByRef MyIndex As Integer, ByRef LST() As Integer)
            LST = Nothing
            Dim CNT As Integer = -1

            Dim ELEVtol As Double = 0.5
            Dim e As Double = W(MyIndex).Z
            For i = 0 To W.GetUpperBound(0)
                If VAL_IsWithinTolerance(W(i).Z, e, ELEVtol) Then
                    CNT = CNT + 1
                    ReDim Preserve LST(CNT)
                    LST(CNT) = i
                End If
            Next i
        End Sub
        ''' <summary>
        ''' For each elevation in ELs, groups the segments within 0.5 of it and makes the group
        ''' share one section. Elevations are handled in order, and each one sees the indices set by
        ''' earlier ones.
        ''' </summary>
        Public Sub Exlode_ByElevations(ByRef W As List(Of WaleSegment), ByRef ELs() As Double, ByRef WSEC As List(Of WaleSection))
            If W IsNot Nothing And ELs IsNot Nothing Then
                Dim LST() As Integer = Nothing
                Dim Tstop As Integer
                Dim LST2() As Integer
                Dim uIndx() As Boolean
                Dim MIDindex As Integer
                Dim IsUniques As Boolean = False
                Dim Last As Integer = WSEC.Count - 1
                For i = 0 To ELs.GetUpperBound(0)
                    Call ReturnWalerListAtElevation(W, LST, ELs(i))

                    If LST IsNot Nothing Then
                        '## Determine if any is Unique
                        Tstop = LST.GetUpperBound(0)
                        ReDim uIndx(Tstop)
                        IsUniques = False
                        ' The first member whose section no other same-type segment uses gives
                        ' that section to the whole group. For example, member A owns section 3
                        ' alone, and member B uses section 5, which C at another elevation also
                        ' uses; A and B both end on 3 while C keeps 5.
                        For jj = 0 To Tstop
                            uIndx(jj) = W(LST(jj)).IsUnique(W, LST(jj))
                            If uIndx(jj) Then
                                IsUniques = True
                                MIDindex = LST(jj)
                                Exit For
                            End If
                        Next jj
                        If IsUniques Then
                            For jj = 0 To Tstop
                                W(LST(jj)).WL_Index = W(MIDindex).WL_Index
                            Next
                        Else
                            ' No member owns its section, so the code finds which type-0 segments
                            ' use the first member's section.
                            Call ReturnSameWalerIndexes(W(LST(0)).WL_Index, W, LST2, 0)
                            ' If the type-0 segments using the first segment's section are
                            ' exactly the group members, that
                            ' section is reused for the group. Otherwise the group gets a new
                            ' clone, so segments at other elevations keep the original.
                            If LST2 IsNot Nothing AndAlso LST2.GetUpperBound(0) = Tstop AndAlso Array.TrueForAll(LST2, Function(k) Array.IndexOf(LST, k) >= 0) Then
                                For jj = 0 To Tstop
                                    W(LST(jj)).WL_Index = W(LST(0)).WL_Index
                                Next
                            Else
                                'Create New WaleSection:
                                Last = Last + 1
                                ' Example: segments 0 and 1 at -3.0 and segment 2 at -6.0 share
                                ' section 4, with 7 sections present. LST2 = {0, 1, 2} has 3
                                ' entries against 2 in the group, so section 4 is cloned to index
                                ' 7 named "WL7" and given to segments 0 and 1, while segment 2
                                ' keeps 4.
                                WSEC.Add(WSEC.Item(W(LST(0)).WL_Index).Clone)
                                Last = WSEC.Count - 1
                                WSEC.Item(Last).Name = "WL" & Last
                                'New waler section added at the end of MyWale list for the given elevation:
                                W(LST(0)).WL_Index = Last
                                For jj = 0 To Tstop
                                    W(LST(jj)).WL_Index = Last
                                Next jj
                            End If
                        End If
                    End If
                Next i
            End If
        End Sub
        ''' <summary>
        ''' Returns the positions of segments in W whose Z is within 0.5 of MyZ, in ascending order;
        ''' LST is Nothing when none match.
        ''' </summary>
        Public Sub ReturnWalerListAtElevation(ByRef W As List(Of WaleSegment), ByRef LST() As Integer, ByRef MyZ As Double)
            LST = Nothing
            Dim CNT As Integer = -1
            Dim ELEVtol As Double = 0.5
            For i = 0 To W.Count - 1
                If VAL_IsWithinTolerance(W.Item(i).Z, MyZ, ELEVtol) Then
                    CNT = CNT + 1
                    ReDim Preserve LST(CNT)
                    LST(CNT) = i
                End If
            Next i
        End Sub
    End Class
End Module
