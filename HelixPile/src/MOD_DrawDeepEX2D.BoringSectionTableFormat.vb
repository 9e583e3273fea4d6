' Draws a boring as a column of coloured rectangles on a Graphics surface, one per soil layer,
' with each layer's height taken from its elevation span times the graph's vertical scale.
' DrawBoringSectionTableFormat works in two passes over the layers. The first builds each layer's
' text (unit weight, strength, friction angle, stiffness) and measures it to get one shared cell
' width and each layer's text-block height. The second fills and outlines the cells, centres the
' text block in each cell and labels the layer boundaries with their elevations.
' DrawBoringSectionTableCustomX is a leaner form that prints only soil names. Both methods report
' the final cell width through MyBoringTableWidth and dispose their pen and brushes when done.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports HelixPile.MODgraphs
Imports Microsoft.Office.Interop

Partial Module MOD_DrawDeepEX2D


    Partial Class DrawDeepEX2D
        ''' <summary>
        ''' MyN picks the step inside stage 0 whose UndrainedAnalysis setting decides how clay
        ''' strength is shown. Layers are read from index 1 to Nlayers, and each layer's LayerIndx
        ''' points into Soils. Xo and Yo are the pixel origin of the graph; the table is drawn from
        ''' Xo, or ends at Xo when placed at the right.
        ''' </summary>
        Public Shared Sub DrawBoringSectionTableFormat(ByRef g As Graphics, ByRef MyB As MOD_BoringClass.Boring, MyG As GraphSetting, Xo As Double, Yo As Double, MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font, ByRef MyFontC As Font, ByRef PlaceAtRightIfApplicableB As Boolean, ByRef MyBoringTableWidth As Integer, ByRef Soils As List(Of MODsoils.Soil))
            Dim myPen As Pen = New Pen(Drawing.Color.Black)
            myPen.Width = 1
            Dim i As Integer, jj As Integer, y2 As Integer, L1 As Integer, y12 As Integer
            Dim mysb As New SolidBrush(Drawing.Color.Black)
            Dim mysb2 As New SolidBrush(Drawing.Color.Black)
            Dim ss As String
            Dim ScaleY As Double = MyG.ScaleY
            Dim NLayers As Integer = MyB.Nlayers
            Dim LayH As Integer
            Dim CellW As Integer = 10
            Dim S1 As Double, S2 As Double
            Dim S3 As String, S4 As String
            Dim mysubscript As String
            ' FRINT sets the rounding of cohesion. Measuring uses FRINT-1 decimals and display
            ' uses FRINT, so with the default of 1 a cohesion of 12.64 first becomes 13. Unit
            ' system 4 raises FRINT to 3.
            Dim FRINT As Integer = 1
            Dim DYFontC As Integer, DYFont As Integer 'Space for each layer for Text
            If (DS.ProjectInfo.UnitSystem = 4) Then FRINT = 3
            ' Line heights are the font size in points plus 4, stored as Integer. For example, a
            ' 10 pt font gives a 14 px step and 8 pt gives 12 px.
            DYFont = MyFont.Size + 4
            DYFontC = MyFontC.Size + 4

            ' VB array bounds are inclusive, so each array holds NLayers+1 slots. Slot 0 stays
            ' unused because layers are numbered from 1.
            Dim mydatas3() As String = New String(NLayers) {}
            Dim mydatas2() As String = New String(NLayers) {}
            Dim mydatas() As String = New String(NLayers) {}
            Dim soilsMydatas() As String = New String(NLayers) {}
            Dim contains() As String = New String(NLayers) {}
            Dim cy() As Double = New Double(NLayers) {}
            Dim frsr() As Double = New Double(NLayers) {}
            Dim InfoALine() As Integer = New Integer(NLayers) {}
            mysubscript = ""

            If DS.UseSprings Then mysubscript = ".max"

            ' True whenever springs or finite elements are used. It decides whether a stiffness
            ' line is reserved and drawn for each layer.
            Dim FE_SettlementAnalysis As Boolean
            If DS.UseSprings Then FE_SettlementAnalysis = True
            If DS.UseFE Then FE_SettlementAnalysis = True
            Dim ESP_Analyses As Boolean = DS.UseSprings
            Dim i_cvText As String
            ' When the boring is shown both on the side and as a table, the property text is
            ' switched off, leaving only names and colours in the table.
            Dim ShowColumns_CF As Boolean = Show_Soil_CF
            If ShowBoringOnSide = BoringShow_OnSideAndTable Then
                ShowColumns_CF = False
            End If
            ' Every measuring and drawing step is inside this branch, so a graph without ReverseY
            ' only creates and disposes the drawing objects. L1 is the graph's bottom pixel. For
            ' example, Ymax 100, Ymin 60, ScaleY 5 and Yo 20 give L1 = 220.
            If MyG.ReverseY Then
                y12 = Yo - (MyG.Ymax - MyB.MyLayers(1).EL) * (ScaleY)
                L1 = Math.Abs(MyG.Ymax - MyG.Ymin) * (ScaleY) + Yo
                i = Xo
                For li = 1 To NLayers
                    ' These defaults, cohesion c and friction FR, stand for every soil type except
                    ' 1. Type-1 soils replace them below according to the step's undrained
                    ' setting.
                    S1 = Math.Round(Soils(MyB.MyLayers(li).LayerIndx).c, FRINT - 1)
                    S2 = Math.Round(Soils(MyB.MyLayers(li).LayerIndx).FR, 2)
                    S3 = "c= "
                    contains(li) = ""
                    i_cvText = ""
                    If (Soils(MyB.MyLayers(li).LayerIndx).SoilType = 1) Then
                        ' Case 0 shows drained c' with φ. Case 1 shows Su with φ set to 0. Case 2
                        ' follows each soil's IsUndrained flag. Case 3 shows Su together with the
                        ' undrained friction FRu, tagged ".cu".
                        Select Case DS.Staging(0).S(MyN).UndrainedAnalysis
                            Case 0 'Drained
                                S3 = "c'= "
                                S1 = Soils(MyB.MyLayers(li).LayerIndx).c
                                S2 = Soils(MyB.MyLayers(li).LayerIndx).FR
                                ' FE_SettlementAnalysis is already true whenever UseSprings is
                                ' set, so this test is met by springs alone. In that case cohesion
                                ' becomes 0, which hides its line later, and the critical-state
                                ' angle FRcv is shown instead.
                                If FE_SettlementAnalysis And DS.UseSprings Then
                                    S1 = 0
                                    S2 = Soils(MyB.MyLayers(li).LayerIndx).FRcv
                                    i_cvText = ".cv"
                                End If
                                contains(li) = " (DR.)"
                            Case 1 'undrained (Su=c)
                                S3 = "Su" & mysubscript & "= "
                                S1 = Soils(MyB.MyLayers(li).LayerIndx).Su
                                S2 = 0
                                contains(li) = " (UND.)"
                            Case 2
                                S3 = "Su" & mysubscript & "= "
                                S1 = Soils(MyB.MyLayers(li).LayerIndx).Su
                                If Soils(MyB.MyLayers(li).LayerIndx).IsUndrained = True Then
                                    S2 = 0
                                    contains(li) = " (UND.)"
                                Else
                                    contains(li) = " (DR.)"
                                    S3 = "c'= "
                                    S1 = Soils(MyB.MyLayers(li).LayerIndx).c
                                    If FE_SettlementAnalysis And DS.UseSprings Then
                                        S1 = 0
                                        S2 = Soils(MyB.MyLayers(li).LayerIndx).FRcv
                                        i_cvText = ".cv"
                                    End If
                                End If
                            Case 3
                                S3 = "Su" & mysubscript & "= "
                                S1 = Soils(MyB.MyLayers(li).LayerIndx).Su
                                S2 = Soils(MyB.MyLayers(li).LayerIndx).FRu
                                i_cvText = ".cu"
                        End Select
                    End If
                    mydatas2(li) = "γt= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).gt, 3) & " " & DS.ProjectInfo.UnitDS
                    ' The strength line is built only for a positive value. Otherwise mydatas(li)
                    ' stays Nothing, and the drawing pass skips it through the same test on cy.
                    If S1 > 0 Then
                        mydatas(li) = S3 & Math.Round(S1, FRINT) & " " & DS.ProjectInfo.UnitC
                        If ESP_Analyses = False Then
                            ' Without spring analysis, an undrained-strength clay with
                            ' UseClaySVEslope (outside case 3) shows Su as SuStart plus a slope
                            ' times σ'vo, capped by Su on a second line. S1 takes SuStart, so the
                            ' drawing pass prints this text only when SuStart is positive.
                            If Soils(MyB.MyLayers(li).LayerIndx).SoilType = 1 And S3.StartsWith("Su") Then
                                If Not DS.Staging(0).S(MyN).UndrainedAnalysis = 3 Then
                                    If Soils(MyB.MyLayers(li).LayerIndx).UseClaySVEslope Then
                                        S1 = Soils(MyB.MyLayers(li).LayerIndx).SuStart
                                        mydatas(li) = S3 & Math.Round(S1, FRINT) & DS.ProjectInfo.UnitC & " + " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).fClaySVEslope, 3) & Mod_Math.GREEK_Sigma & "'vo " + vbCrLf + _
                                            "Su<" & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).Su, FRINT) & DS.ProjectInfo.UnitC
                                    End If
                                End If
                            End If
                        End If

                    End If
                    ' Language 1 spells the angle unit "grad" and every other language spells it
                    ' "deg". The text is always built but only drawn when the angle is positive.
                    If LangNumber <> 1 Then
                        mydatas3(li) = "ɸ'" & i_cvText & "= " & Math.Round(S2, 3) & " deg"
                    Else
                        mydatas3(li) = "ɸ'" & i_cvText & "= " & Math.Round(S2, 3) & " grad"
                    End If
                    ' CellW becomes the widest measured text over all layers. Names are measured
                    ' with MyFont, property lines with MyFontC, so every layer shares one column
                    ' width.
                    CellW = Math.Max(CellW, g.MeasureString(Soils(MyB.MyLayers(li).LayerIndx).Name & contains(li), MyFont).Width)
                    CellW = Math.Max(CellW, g.MeasureString(mydatas2(li), MyFontC).Width)
                    ' Rock (type 5) with a strength model of 1 or higher prints Hoek-Brown values
                    ' in the drawing pass. The σci line is measured here so those values fit the
                    ' cell.
                    If Soils(MyB.MyLayers(li).LayerIndx).SoilType = 5 Then
                        If Soils(MyB.MyLayers(li).LayerIndx).RockStrengthModel >= 1 Then
                            CellW = Math.Max(CellW, g.MeasureString(Mod_Math.GREEK_Sigma & ".ci= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).sci, 2) & (DS.ProjectInfo.UnitS), MyFontC).Width)
                        End If
                    End If
                    ' The final strength and friction values are kept so the drawing pass repeats
                    ' the same positive-value tests used here for sizing.
                    cy(li) = S1
                    frsr(li) = S2
                    ' InfoALine(li) adds up the pixel height of the layer's text block for
                    ' vertical centring. For example, with DYFont 14 and DYFontC 12, a sand with c
                    ' = 0 and φ = 30 and columns shown gets 12 + 14 + 24 = 50.
                    If S1 > 0 Then
                        CellW = Math.Max(CellW, g.MeasureString(mydatas(li), MyFontC).Width)
                        If ShowColumns_CF Then InfoALine(li) += DYFontC
                    End If
                    If S2 > 0 Then
                        InfoALine(li) += DYFontC
                        If ShowColumns_CF Then CellW = Math.Max(CellW, g.MeasureString(mydatas3(li), MyFontC).Width)
                    End If
                    InfoALine(li) += DYFont
                    If ShowColumns_CF Then
                        InfoALine(li) += 2 * DYFontC
                    End If
                    ' One DYFontC is reserved for the stiffness text even though it can span
                    ' several lines. A soil Model outside 0–4 leaves soilsMydatas(li) as Nothing.
                    If ShowColumns_CF And FE_SettlementAnalysis Then
                        InfoALine(li) += DYFontC
                        If DS.UseSprings Then
                            Select Case Soils(MyB.MyLayers(li).LayerIndx).Model
                                Case 0
                                    soilsMydatas(li) = "E= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).E, 0) & " " & DS.ProjectInfo.UnitS & vbCrLf & "rEur= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).rEur, 1)
                                Case 1
                                    soilsMydatas(li) = "E= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).E, 0) & " " & DS.ProjectInfo.UnitS & vbCrLf & "rEur=" & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).rEur, 1) & " e= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).m, 3)
                                Case 2
                                    soilsMydatas(li) = "kvc= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).f, 0) & " " & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & "3" & vbCrLf & _
                                        "rkur= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).rkur, 1)
                                Case 3
                                    soilsMydatas(li) = "E= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).E, 0) & " " & DS.ProjectInfo.UnitS & vbCrLf & _
                                        "Go= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).Go, 0) & " " & DS.ProjectInfo.UnitS & " " & Mod_Math.GREEK_GAMMA & "70= " & Soils(MyB.MyLayers(li).LayerIndx).g70 & vbCrLf & _
                                        "rEur=" & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).rEur, 1) & " e= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).m, 3)
                                Case 4
                                    soilsMydatas(li) = "E= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).E, 0)
                            End Select
                        End If
                        'Factors for Settlement of Foundations 
                        If DS.UseFE Then 'i.e: finite element analysis
                            Select Case Soils(MyB.MyLayers(li).LayerIndx).Model
                                Case 0, 2
                                    soilsMydatas(li) = "E= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).E, 0) & " " & DS.ProjectInfo.UnitS
                                Case 1
                                    soilsMydatas(li) = "E= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).E, 0) & " " & DS.ProjectInfo.UnitS & vbCrLf & _
                                        "rEur=" & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).rEur, 1) & " e= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).m, 3)
                                Case 3
                                    soilsMydatas(li) = "E= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).E, 0) & " " & DS.ProjectInfo.UnitS & vbCrLf & _
                                        "Go= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).Go, 0) & " " & DS.ProjectInfo.UnitS & " " & Mod_Math.GREEK_GAMMA & "70= " & Soils(MyB.MyLayers(li).LayerIndx).g70 & vbCrLf & _
                                        "rEur=" & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).rEur, 1) & " e= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).m, 3)
                                Case 4
                                    soilsMydatas(li) = "E= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).E, 0)
                            End Select
                        End If
                        ' With spring analysis and ControlESP, an undrained type-1 soil has its
                        ' stiffness text replaced by Eu (SimpleClayType 0) or Kwu (SimpleClayType
                        ' 1). Under setting 2 this happens only for soils marked IsUndrained.
                        If DS.UseSprings And DS.ControlESP Then
                            If DS.Staging(0).S(MyN).UndrainedAnalysis >= 1 And Soils(MyB.MyLayers(li).LayerIndx).SoilType = 1 Then
                                If Soils(MyB.MyLayers(li).LayerIndx).SimpleClayType = 0 Then
                                    If DS.Staging(0).S(MyN).UndrainedAnalysis = 1 Then
                                        soilsMydatas(li) = "Eu= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).Eu, 0) & " " & DS.ProjectInfo.UnitS
                                    ElseIf DS.Staging(0).S(MyN).UndrainedAnalysis = 2 And Soils(MyB.MyLayers(li).LayerIndx).IsUndrained Then
                                        soilsMydatas(li) = "Eu= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).Eu, 0) & " " & DS.ProjectInfo.UnitS
                                    End If
                                ElseIf Soils(MyB.MyLayers(li).LayerIndx).SimpleClayType = 1 Then
                                    If DS.Staging(0).S(MyN).UndrainedAnalysis = 1 Then
                                        soilsMydatas(li) = "Kwu= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).Kwu, 0) & " " & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & "3"
                                    ElseIf DS.Staging(0).S(MyN).UndrainedAnalysis = 2 And Soils(MyB.MyLayers(li).LayerIndx).IsUndrained Then
                                        soilsMydatas(li) = "Kwu= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).Kwu, 0) & " " & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & "3"
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next li

                ' 20 px of padding is added to the width. The width is reported out before any
                ' shift for right placement.
                CellW += 20
                MyBoringTableWidth = CellW

                ' When placed at the right, the table extends leftward so that Xo becomes its
                ' right edge.
                If PlaceAtRightIfApplicableB Then
                    i = i - CellW
                End If
                For li = 1 To NLayers
                    ' Top pixel of the layer. For example, Ymax 100, EL 95, ScaleY 5 and Yo 20
                    ' give 45.
                    y12 = Yo + (MyG.Ymax - MyB.MyLayers(li).EL) * (ScaleY)
                    jj = y12
                    mysb.Color = Soils(MyB.MyLayers(li).LayerIndx).Color
                    If ShowTransparentB Then mysb.Color = System.Drawing.Color.FromArgb(TranLevel, mysb.Color.R, mysb.Color.G, mysb.Color.B)
                    If li < NLayers Then
                        ' Height is the drop to the next layer's top, clipped at Ymin when the
                        ' next layer starts below the graph. For example, EL 95 with the next at
                        ' 50 and Ymin 60 gives (95−60)·5 = 175 px, not 225. The last layer runs to
                        ' L1, and Max(0) keeps any height from going negative.
                        LayH = Math.Max(0, ((MyB.MyLayers(li).EL - MyB.MyLayers(li + 1).EL)) * (ScaleY))
                        If MyB.MyLayers(li).EL > MyG.Ymin And MyB.MyLayers(li + 1).EL < MyG.Ymin Then LayH = Math.Max(0, ((MyB.MyLayers(li).EL) - MyG.Ymin) * (ScaleY))
                    Else
                        LayH = Math.Max(0, (L1 - y12))
                    End If
                    ' A layer whose top lies below the graph bottom is not drawn at all, including
                    ' its text.
                    If MyB.MyLayers(li).EL >= MyG.Ymin Then
                        g.FillRectangle(mysb, i, y12, CellW, LayH)
                        g.DrawRectangle(myPen, i, y12, CellW, LayH)
                        ' The top layer gets no elevation label. The others are labelled just
                        ' outside the cell, raised by the font size so the text sits on the
                        ' boundary line.
                        If li > 1 Then
                            If ShowColumns_CF Then
                                S4 = Math.Round(MyB.MyLayers(li).EL, 2) & " " & DS.ProjectInfo.UnitL
                                If PlaceAtRightIfApplicableB = False Then
                                    g.DrawString(S4, MyFontC, mysb2, i + CellW + 2, y12 - MyFontC.Size)
                                Else
                                    g.DrawString(S4, MyFontC, mysb2, i - g.MeasureString(S4, MyFontC).Width - 2, y12 - MyFontC.Size)
                                End If
                            End If
                        End If
                        ' The text block is centred in the cell but never starts above the layer
                        ' top. For example, y12 45, LayH 175 and InfoALine 50 give 107.5, which
                        ' Math.Round turns to 108. A block taller than its cell runs down past it.
                        jj = Math.Round(y12 + (LayH - InfoALine(li)) * 0.5, 0)
                        jj = Math.Max(jj, y12)
                        ss = Soils(MyB.MyLayers(li).LayerIndx).Name & contains(li)
                        g.DrawString(ss, MyFont, mysb2, i + CellW / 2 - 0.5 * g.MeasureString(ss, MyFont).Width, jj)
                        jj = jj + DYFont
                        Dim DrawOtherInfo As Boolean = True
                        ' Rock with a strength model of 1 or higher prints GSI, mi, d.hb and σci
                        ' at double line spacing, 10 px left of centre, and hides the c and φ
                        ' lines. This part is drawn even when property columns are off.
                        If Soils(MyB.MyLayers(li).LayerIndx).SoilType = 5 Then
                            If Soils(MyB.MyLayers(li).LayerIndx).RockStrengthModel >= 1 Then
                                DrawOtherInfo = False
                                ss = "GSI= " & Soils(MyB.MyLayers(li).LayerIndx).GSI
                                g.DrawString(ss, MyFontC, mysb2, i - 10 + CellW / 2 - 0.5 * g.MeasureString(ss, MyFontC).Width, jj)
                                jj = jj + 2 * DYFontC
                                ss = "mi= " & Soils(MyB.MyLayers(li).LayerIndx).mi
                                g.DrawString(ss, MyFontC, mysb2, i - 10 + CellW / 2 - 0.5 * g.MeasureString(ss, MyFontC).Width, jj)
                                jj = jj + 2 * DYFontC
                                ss = "d.hb= " & Soils(MyB.MyLayers(li).LayerIndx).Dhb
                                g.DrawString(ss, MyFontC, mysb2, i - 10 + CellW / 2 - 0.5 * g.MeasureString(ss, MyFontC).Width, jj)
                                jj = jj + 2 * DYFontC
                                ss = Mod_Math.GREEK_Sigma & ".ci= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).sci, 2) & (DS.ProjectInfo.UnitS)
                                g.DrawString(ss, MyFontC, mysb2, i - 10 + CellW / 2 - 0.5 * g.MeasureString(ss, MyFontC).Width, jj)
                                jj = jj + 2 * DYFontC
                            End If
                        End If
                        If ShowColumns_CF Then
                            If Not (mydatas2(li) = "") Then
                                g.DrawString(mydatas2(li), MyFontC, mysb2, i + CellW / 2 - 0.5 * g.MeasureString(mydatas2(li), MyFontC).Width, jj)
                                jj = jj + DYFontC
                            End If
                            If DrawOtherInfo Then
                                If cy(li) > 0 Then
                                    g.DrawString(mydatas(li), MyFontC, mysb2, i + CellW / 2 - 0.5 * g.MeasureString(mydatas(li), MyFontC).Width, jj)
                                    ' jj moves down by the number of lines in the text, so the
                                    ' two-line Su expression moves it two rows.
                                    jj = jj + DYFontC * mydatas(li).Split(ControlChars.Lf).Length
                                End If

                                If frsr(li) > 0 Then
                                    g.DrawString(mydatas3(li), MyFontC, mysb2, i + CellW / 2 - 0.5 * g.MeasureString(mydatas3(li), MyFontC).Width, jj)
                                    jj = jj + DYFontC
                                End If
                            End If
                            ' The stiffness text can hold two or three lines, and jj advances
                            ' by at least two text lines.
                            If FE_SettlementAnalysis Then
                                g.DrawString(soilsMydatas(li), MyFontC, mysb2, i - 10 + CellW / 2 - 0.5 * g.MeasureString(soilsMydatas(li), MyFontC).Width, jj)
                                jj = jj + Math.Max(2, If(soilsMydatas(li), "").Split(ControlChars.Lf).Length) * DYFontC
                            End If
                            ' Any exception from the soil-change lookup is swallowed, so a failure
                            ' only drops the note. A non-empty note is drawn 100 px right of the
                            ' cell's left edge, 2 px below its top.
                            Try
                                ss = RETURN_SoilChangeString(DS.Soil_Changes, MyB.MyLayers(li).LayerIndx, MyN, DS.ProjectInfo.UnitSystem, Soils, li, MyB, DS.ProjectInfo)
                                If Not ss = "" Then g.DrawString(ss, MyFontC, mysb2, i + 100, y12 + 2)
                            Catch ex As Exception
                            End Try
                            ' Model 1 prints the ratio, rounded to 3 decimals, and model 2 prints
                            ' "Discrete". Any other positive model prints nothing but still moves
                            ' jj down one row.
                            If Soils(MyB.MyLayers(li).LayerIndx).AnisotropyModel > 0 Then
                                Select Case Soils(MyB.MyLayers(li).LayerIndx).AnisotropyModel
                                    Case 1
                                        g.DrawString("Anis: m.h= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).AnisotropyRatio, 3), MyFontC, mysb2, i + CellW / 2 - 0.5 * g.MeasureString("Anis. m.h= " & Math.Round(Soils(MyB.MyLayers(li).LayerIndx).AnisotropyRatio, 3), MyFontC).Width, jj)
                                    Case 2
                                        g.DrawString("Anis: Discrete", MyFontC, mysb2, i + CellW / 2 - 0.5 * g.MeasureString("Anis: Discrete", MyFontC).Width, jj)
                                End Select
                                jj = jj + DYFontC
                            End If
                        End If
                    End If
                Next li
                ' The boring name sits 15 px above the graph bottom. It is centred by an estimate
                ' of 2.8 px per character rather than a measured width, and is left out in paper
                ' style.
                If OptionDrawPaperStyle = False Then
                    ss = MyB.Name
                    y2 = Yo + (MyG.Ymax - MyG.Ymin) * (ScaleY)
                    g.DrawString(ss, MyFont, mysb2, i + CellW / 2 - ss.Length * 2.8, y2 - 15)
                End If
            End If
            ' The pen and brushes hold GDI handles and are disposed here. The caller keeps
            ' ownership of g and the fonts.
            myPen.Dispose()
            mysb.Dispose()
            mysb2.Dispose()
        End Sub

        ''' <summary>
        ''' Draws only layer colours, names and boundary elevations, with no ReverseY check. The
        ''' cell width comes from the boring name alone, not from the soil names. Units come from
        ''' MyI rather than a design section, and elevation labels always go on the right.
        ''' </summary>
        Public Shared Sub DrawBoringSectionTableCustomX(ByRef g As Graphics, ByRef MyB As MOD_BoringClass.Boring, MyG As GraphSetting, Xo As Double, Yo As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font, ByRef MyFontC As Font, ByRef MyBoringTableWidth As Integer, ByRef Soils As List(Of MODsoils.Soil), ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim myPen As Pen = New Pen(Drawing.Color.Black)
            myPen.Width = 1
            Dim i As Integer, jj As Integer, y2 As Integer, L1 As Integer, y12 As Integer
            Dim mysb As New SolidBrush(Drawing.Color.Black)
            Dim mysb2 As New SolidBrush(Drawing.Color.Black)
            Dim ss As String
            Dim ScaleY As Double = MyG.ScaleY
            Dim NLayers As Integer = MyB.Nlayers
            Dim LayH As Integer
            Dim CellW As Integer = 10
            Dim UnitSystem As Integer = MyI.UnitSystem
            Dim DYFont As Integer, DYFontC As Integer 'Space for each layer for Text
            DYFont = MyFont.Size + 4
            DYFontC = MyFontC.Size + 4

            ' Nothing in this method writes to this array, so every entry stays 0. The centring
            ' below therefore puts the top of each name at the middle of its layer.
            Dim InfoBlowRateALine() As Integer = New Integer(NLayers) {}

            y12 = Yo - (MyG.Ymax - MyB.MyLayers(1).EL) * (ScaleY)
            L1 = Math.Abs(MyG.Ymax - MyG.Ymin) * (ScaleY) + Yo
            i = Xo
            ' CellW ends up as the larger of 10 and the boring name's width, plus 20 px of
            ' padding.
            CellW = Math.Max(CellW, g.MeasureString(MyB.Name, MyFont).Width)

            CellW += 20
            MyBoringTableWidth = CellW

            For li = 1 To NLayers
                y12 = Yo + (MyG.Ymax - MyB.MyLayers(li).EL) * (ScaleY)
                jj = y12
                mysb.Color = Soils(MyB.MyLayers(li).LayerIndx).Color
                If ShowTransparentB Then mysb.Color = System.Drawing.Color.FromArgb(TranLevel, mysb.Color.R, mysb.Color.G, mysb.Color.B)
                If li < NLayers Then
                    LayH = Math.Max(0, ((MyB.MyLayers(li).EL - MyB.MyLayers(li + 1).EL)) * (ScaleY))
                    ' The same clipping rule as in the table method: a layer crossing Ymin is cut
                    ' at the graph bottom, and the last layer runs to L1.
                    If MyB.MyLayers(li).EL > MyG.Ymin And MyB.MyLayers(li + 1).EL < MyG.Ymin Then LayH = Math.Max(0, ((MyB.MyLayers(li).EL) - MyG.Ymin) * (ScaleY))
                Else
                    LayH = Math.Max(0, (L1 - y12))
                End If
                ' Layers that start below Ymin are skipped, along with their name and elevation
                ' label.
                If MyB.MyLayers(li).EL >= MyG.Ymin Then
                    g.FillRectangle(mysb, i, y12, CellW, LayH)
                    g.DrawRectangle(myPen, i, y12, CellW, LayH)
                    If li > 1 Then
                        ss = Math.Round(MyB.MyLayers(li).EL, 2) & " " & MyI.UnitL
                        g.DrawString(ss, MyFontC, mysb2, i + CellW + 2, y12 - MyFontC.Size)
                    End If
                    ' With the offset at 0, jj is the layer midpoint rounded to a whole pixel, and
                    ' it is never above the layer top.
                    jj = Math.Round(y12 + (LayH - InfoBlowRateALine(li)) * 0.5, 0)
                    jj = Math.Max(jj, y12)
                    ss = Soils(MyB.MyLayers(li).LayerIndx).Name
                    g.DrawString(ss, MyFont, mysb2, i + CellW / 2 - 0.5 * g.MeasureString(ss, MyFont).Width, jj)
                    jj = jj + DYFont

                End If
            Next li
            ' The name is placed as in the table method, 15 px above the graph bottom, and is left
            ' out in paper style.
            If OptionDrawPaperStyle = False Then
                ss = MyB.Name
                y2 = Yo + (MyG.Ymax - MyG.Ymin) * (ScaleY)
                g.DrawString(ss, MyFont, mysb2, i + CellW / 2 - ss.Length * 2.8, y2 - 15)
            End If
            myPen.Dispose()
            mysb.Dispose()
            mysb2.Dispose()
        End Sub
    End Class
End Module
