' Renders a boring's soil layers for a design section in two ways: as a column of coloured layer
' rectangles drawn against a graph's elevation axis, and as a grid of soil properties passed to
' DrawTableGR. Both routines find each boring layer's soil through LayerIndx in the Soils list,
' and pick drained or undrained strength from the stage's UndrainedAnalysis and the soil's type.
' The column routine works in two passes: it first formats and measures every label to fix the
' column width and each layer's label height, then draws. The nested SurfaceLine class holds
' polyline points copied from a stage's ground surface and set to a flat or sloped elevation, and
' can rebuild the design section's layer lines from a boring.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports vb = Microsoft.VisualBasic
Partial Module ModBorings
    ''' <summary>
    ''' Draws only when MyG.ReverseY is set, and the pen and brushes are disposed either way. Layers
    ''' are 1-based, so every per-layer array below is sized NLayer1 and slot 0 is never used.
    ''' </summary>
    Public Sub DrawBoringSectionTableFormat(ByRef g As System.Drawing.Graphics, ByVal MyB As MOD_BoringClass.Boring, ByVal MyG As MODgraphs.GraphSetting, ByVal Xo As Double, ByVal Yo As Double, ByVal MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font, ByRef MyFontC As Font, ByRef PlaceAtRightIfApplicableB As Boolean, ByRef Soils As List(Of MODsoils.Soil))
        Dim YT As Integer, YB As Integer, xc As Integer
        Dim pnB As New Pen(Color.Black)
        Dim MyB1 As System.Drawing.SolidBrush = New SolidBrush(Color.Black)
        Dim MyB2 As SolidBrush = New SolidBrush(Color.Black)
        Dim sT As String
        Dim sCF As String
        Dim MyScaleY As Double
        Dim NLayer1 As Integer
        Dim MyHeight As Integer
        Dim I As Integer
        Dim myc As Double
        Dim myphi As Double
        Dim myCname As String
        Dim temp As SizeF
        Dim textI As Integer
        Dim sumCFI As Integer
        pnB.Width = 1
        MyScaleY = MyG.ScaleY

        NLayer1 = MyB.Nlayers

        ' Column width in pixels; it starts at 10 and only grows as labels are measured.
        Dim LineX1 As Integer = 10
        Dim HydroThickness As Integer
        ' Decimal places for the cohesion or Su value: 3 when the project unit system is 4,
        ' otherwise 1.
        Dim Ddist As Integer = 1
        If MOD_3D_Project.GeneralInfo().UnitSystem = 4 Then
            Ddist = 3
        End If
        ' Row heights are the font size plus 4 pixels, so a size 10 name font gives textI = 14 and
        ' a size 8 property font gives sumCFI = 12.
        textI = MyFont.Size + 4
        sumCFI = MyFontC.Size + 4

        Dim MyCname1(NLayer1) As String
        Dim Myphi1(NLayer1) As String
        Dim MyC1(NLayer1) As String
        Dim MyE1(NLayer1) As String
        Dim MyCF1(NLayer1) As String
        Dim MyQ1(NLayer1) As String
        Dim MyC2(NLayer1) As Double
        Dim MyPhi2(NLayer1) As Double
        Dim MyG2(NLayer1) As Double
        Dim MyK2(NLayer1) As Double
        Dim MyR2(NLayer1) As Double
        Dim MyUw2(NLayer1) As Double
        Dim MyDelta2(NLayer1) As Double
        Dim Mysumcf2(NLayer1) As Integer
        ' A bond (q) row is prepared only when the first pile support has a grouted shaft wider
        ' than its helical anchor's Dp and the stage uses soil bonds. Otherwise MyQ1 stays
        ' Nothing, which VB compares equal to "", so the row is never drawn.
        Dim HasGroutedResidual As Boolean = False
        If DS.PileSupports(0).MyPile.ShaftIsGrouted Then
            If DS.PileSupports(0).MyPile.ShaftGroutDiameter > MOD_3D_Project.HelicalAnchors(DS.PileSupports(0).MyPile.Index).Dp Then
                If DS.Stages(MyN).HelicalSettings.UseSoilBonds Then
                    HasGroutedResidual = True
                End If
            End If
        End If

        If MyG.ReverseY Then
            YB = CInt(Yo - (MyG.Ymax - MyB.EL(1)) * MyScaleY)
            YT = CInt(Math.Abs((MyG.Ymax - MyG.Ymin)) * MyScaleY + Yo)

            xc = CInt(Xo)
            ' First pass: build each layer's label strings, widen LineX1 to fit them, and total
            ' the label block height in Mysumcf2 for centring later.
            For I = 1 To NLayer1
                myc = Math.Round(Soils(MyB.MyLayers(I).LayerIndx).c, Ddist)
                myphi = Math.Round(Soils(MyB.MyLayers(I).LayerIndx).FR, 2)
                myCname = "c= "

                MyCF1(I) = ""
                If HasGroutedResidual Then
                    MyQ1(I) = "q= " & Math.Round(Soils(MyB.MyLayers(I).LayerIndx).Bond, 3) & DS.ProjectInfo.UnitQ
                End If
                ' For clay (SoilType 1), mode 0 shows drained c' and phi, mode 1 shows Su with phi
                ' 0, and mode 2 follows the soil's own IsUndrained flag. Any other mode keeps the
                ' rounded c and phi with a "c= " prefix and no tag.
                If Soils(MyB.MyLayers(I).LayerIndx).SoilType = 1 Then
                    Select Case DS.Stages(MyN).UndrainedAnalysis
                        Case 0
                            myCname = "c'= "
                            myc = Soils(MyB.MyLayers(I).LayerIndx).c
                            myphi = Soils(MyB.MyLayers(I).LayerIndx).FR
                            MyCF1(I) = " (DR.)"
                        Case 1
                            myCname = "Su= "
                            myc = Soils(MyB.MyLayers(I).LayerIndx).Su
                            myphi = 0
                            MyCF1(I) = " (UND.)"
                        Case 2
                            myCname = "Su= "
                            myc = Soils(MyB.MyLayers(I).LayerIndx).Su
                            If Soils(MyB.MyLayers(I).LayerIndx).IsUndrained Then
                                myphi = 0
                                MyCF1(I) = " (UND.)"
                            Else
                                myCname = "c'= "
                                myc = Soils(MyB.MyLayers(I).LayerIndx).c
                                MyCF1(I) = " (DR.)"
                            End If
                    End Select
                End If

                ' The unit-weight line is always built. The c line is built only when the strength
                ' is positive, so zero cohesion leaves MyC1 empty.
                MyCname1(I) = GREEK_GAMMA & "t= " & Math.Round(Soils(MyB.MyLayers(I).LayerIndx).gt, 3) & " " & DS.ProjectInfo.UnitDS
                If myc > 0 Then MyC1(I) = myCname & Math.Round(myc, Ddist) & " " & DS.ProjectInfo.UnitC
                ' Only the angle unit suffix depends on LangNumber: " grad" when it is 1, " deg"
                ' otherwise.
                If LangNumber <> 1 Then
                    Myphi1(I) = GREEK_PHI & "= " & Math.Round(myphi, 3) & " deg"
                Else
                    Myphi1(I) = GREEK_PHI & "= " & Math.Round(myphi, 3) & " grad"
                End If
                ' The soil name and unit-weight line are always measured. The c and phi lines are
                ' measured only when positive, and phi only when Show_Soil_CF is on.
                LineX1 = CInt(Math.Max(LineX1, (g.MeasureString(Soils(MyB.MyLayers(I).LayerIndx).Name & MyCF1(I), MyFont).Width)))
                LineX1 = CInt(Math.Max(LineX1, (g.MeasureString(MyCname1(I), MyFontC).Width)))
                MyC2(I) = myc
                MyPhi2(I) = myphi
                If myc > 0 Then
                    LineX1 = CInt(Math.Max(LineX1, (g.MeasureString(MyC1(I), MyFontC).Width)))
                    If Show_Soil_CF Then Mysumcf2(I) = sumCFI
                End If

                If myphi > 0 Then
                    Mysumcf2(I) = Mysumcf2(I) + sumCFI
                    If Show_Soil_CF Then
                        LineX1 = CInt(Math.Max(LineX1, (g.MeasureString(Myphi1(I), MyFontC).Width)))
                    End If
                End If
                ' Height example with Show_Soil_CF on, c > 0, phi > 0 and no settlement: 12 + 12 +
                ' 14 + 2*12 = 62 pixels.
                Mysumcf2(I) = Mysumcf2(I) + textI
                If Show_Soil_CF Then
                    Mysumcf2(I) = Mysumcf2(I) + 2 * sumCFI
                End If
                ' Settlement mode adds one more row, and the elastic text follows the soil's
                ' Model: E, E with e, E with e and eRF, kvc with kur in force per length cubed, or
                ' Eu.
                If Show_Soil_CF And DS.Stages(MyN).HelicalSettings.PerformSettlementAnalysis Then
                    Mysumcf2(I) = Mysumcf2(I) + sumCFI
                    Select Case Soils(MyB.MyLayers(I).LayerIndx).Model
                        Case 0
                            MyE1(I) = "E= " & Math.Round(Soils(MyB.MyLayers(I).LayerIndx).E, 0) & " " & DS.ProjectInfo.UnitS
                        Case 1
                            MyE1(I) = "E= " & Math.Round(Soils(MyB.MyLayers(I).LayerIndx).E, 0) & " " & DS.ProjectInfo.UnitS & vbCrLf & "e= " & Math.Round(Soils(MyB.MyLayers(I).LayerIndx).m, 3)
                        Case 2
                            MyE1(I) = "E= " & Math.Round(Soils(MyB.MyLayers(I).LayerIndx).E, 0) & " " & DS.ProjectInfo.UnitS & vbCrLf & "e= " & Math.Round(Soils(MyB.MyLayers(I).LayerIndx).m, 3) & "eRF= " & Math.Round(Soils(MyB.MyLayers(I).LayerIndx).eRF, 1)
                        Case 3
                            MyE1(I) = "kvc= " & Math.Round(Soils(MyB.MyLayers(I).LayerIndx).f, 0) & " " & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & "3" & vbCrLf & "kur= " & Math.Round(Soils(MyB.MyLayers(I).LayerIndx).f * Soils(MyB.MyLayers(I).LayerIndx).rEur, 0) & " " & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & "3"
                        Case 4
                            MyE1(I) = "Eu= " & Math.Round(Soils(MyB.MyLayers(I).LayerIndx).Eu, 0) & " " & DS.ProjectInfo.UnitS
                    End Select
                End If
            Next
            ' Add 20 pixels of padding to the widest label. With PlaceAtRightIfApplicableB the
            ' column is shifted left so its right edge, not its left edge, sits at Xo.
            LineX1 = LineX1 + 20
            If PlaceAtRightIfApplicableB Then
                xc = xc - LineX1
            End If
            For I = 1 To NLayer1
                ' Second pass: a layer's top elevation maps to YB = Yo + (Ymax - EL) * ScaleY, so
                ' Yo 50, Ymax 100, EL 90 and ScaleY 4 give YB = 90.
                YB = CInt(Yo + (MyG.Ymax - MyB.EL(I)) * MyScaleY)
                MyHeight = YB
                myB1.Color = Soils(MyB.MyLayers(I).LayerIndx).Color
                ' Transparency keeps the soil colour's RGB and replaces only its alpha with
                ' TranLevel.
                If ShowTransparentB Then
                    myB1.Color = Color.FromArgb(TranLevel, myB1.Color.R, myB1.Color.G, myB1.Color.B)
                End If
                ' A layer's height runs to the next layer's top, so EL 90 then 80 at scale 4 gives
                ' 40 pixels, floored at 0. It is cut at Ymin when the next top falls below the
                ' graph bottom. The last layer extends down to YT.
                If I < NLayer1 Then
                    HydroThickness = CInt(Math.Max(0, (((MyB.EL(I) - MyB.EL(I + 1)) * MyScaleY))))
                    If MyB.EL(I) > MyG.Ymin And MyB.EL(I + 1) < MyG.Ymin Then
                        HydroThickness = CInt(Math.Max(0, (((MyB.EL(I) - MyG.Ymin) * MyScaleY))))
                    End If
                Else
                    HydroThickness = Math.Max(0, YT - YB)
                End If
                ' Layers whose top is below the graph's Ymin are skipped entirely, including their
                ' labels.
                If MyB.EL(I) >= MyG.Ymin Then
                    'RECTANGLES !!!!!
                    g.FillRectangle(MyB1, xc, YB, LineX1, HydroThickness)
                    g.DrawRectangle(pnB, xc, YB, LineX1, HydroThickness)
                    ' The top layer gets no elevation label. Each later layer's top elevation is
                    ' printed beside its boundary: to the right of the column normally, or to its
                    ' left when the column is placed at the right.
                    If I > 1 Then
                        If Show_Soil_CF Then
                            sCF = Math.Round(MyB.EL(I), 2) & " " & MOD_3D_Project.GeneralInfo().UnitL
                            If Not PlaceAtRightIfApplicableB Then
                                g.DrawString(sCF, MyFontC, myB2, CInt(xc + LineX1 + 2), YB - MyFontC.Size)
                            Else
                                g.DrawString(sCF, MyFontC, myB2, CSng(xc - g.MeasureString(sCF, MyFontC).Width - 2), YB - MyFontC.Size)
                            End If
                        End If
                    End If
                    ' Centres the label block in the rectangle, clamped so it never starts above
                    ' the layer top. A 40 pixel layer with a 62 pixel block gives YB - 11, which
                    ' is raised to YB and lets the text spill downward.
                    MyHeight = CInt(YB + ((HydroThickness - Mysumcf2(I)) * 0.5))
                    MyHeight = Math.Max(MyHeight, YB)
                    'COLOR TYPE
                    sT = Soils(MyB.MyLayers(I).LayerIndx).Name & MyCF1(I)
                    'PRINT NAME
                    g.DrawString(sT, MyFont, myB2, CSng(xc + LineX1 / 2 - 0.5 * (g.MeasureString(sT, MyFont).Width)), MyHeight)
                    MyHeight = MyHeight + textI
                    ' The property lines are drawn only when no custom table position is set (a
                    ' negative value). The soil name above them is always drawn.
                    If Show_Soil_CF And DS.CustomSoilLineTablePosition < 0 Then
                        If MyCname1(I) <> "" Then
                            g.DrawString(MyCname1(I), MyFontC, MyB2, CSng(xc + LineX1 / 2 - 0.5 * (g.MeasureString(MyCname1(I), MyFontC).Width)), MyHeight)
                            MyHeight = MyHeight + sumCFI
                        End If

                        If MyC2(I) > 0 Then
                            'PRINT C
                            g.DrawString(MyC1(I), MyFontC, MyB2, CSng(xc + LineX1 / 2 - 0.5 * (g.MeasureString(MyC1(I), MyFontC).Width)), MyHeight)
                            MyHeight = MyHeight + sumCFI
                        End If
                        If MyPhi2(I) > 0 Then
                            'PRINT phi-----------
                            g.DrawString(Myphi1(I), MyFontC, MyB2, CSng(xc + LineX1 / 2 - 0.5 * (g.MeasureString(Myphi1(I), MyFontC).Width)), MyHeight)
                            MyHeight = MyHeight + sumCFI
                        End If
                        If MyQ1(I) <> "" Then
                            'PRINT q-----------
                            g.DrawString(MyQ1(I), MyFontC, MyB2, CSng(xc + LineX1 / 2 - 0.5 * (g.MeasureString(MyQ1(I), MyFontC).Width)), MyHeight)
                            MyHeight = MyHeight + sumCFI
                        End If

                        If DS.Stages(MyN).HelicalSettings.PerformSettlementAnalysis Then
                            'ELASTIC PARAMETERS
                            g.DrawString(MyE1(I), MyFontC, MyB2, CSng(xc + LineX1 / 2 - 0.5 * (g.MeasureString(MyE1(I), MyFontC).Width)), MyHeight)
                            MyHeight = MyHeight + 2 * sumCFI
                        End If
                    End If
                End If
            Next

            ' The boring name is centred under the column, placed 1.15 times its text height above
            ' the graph bottom.
            If Not OptionDrawPaperStyle Then
                'DRAW BORING NAME AT BOTTOM
                sT = MyB.Name
                YT = CInt(Yo + (MyG.Ymax - MyG.Ymin) * MyScaleY)
                temp = g.MeasureString(sT, MyFont)
                g.DrawString(sT, MyFont, myB2, CSng(xc + LineX1 / 2 - (temp.Width / 2)), CSng(YT - temp.Height * 1.15))
            End If
        End If
        pnB.Dispose()
        MyB1.Dispose()
        MyB2.Dispose()
    End Sub
    ''' <summary>
    ''' Fills a string grid S(column, row) and passes it, with one brush per row, to DrawTableGR.
    ''' Row 0 holds headers, row 1 holds units, and boring layer N goes to row N + 1.
    ''' </summary>
    Public Sub DrawSoilPropertyTableBoring(ByRef g As System.Drawing.Graphics, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByVal MyXo As Integer, ByVal MyZo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyG As MODgraphs.GraphSetting, ByRef MyFont As System.Drawing.Font, ByRef MyFcolor As Color, ByRef Borings As List(Of MOD_BoringClass.Boring), ByRef Soils As List(Of MODsoils.Soil))
        Dim S(,) As String
        Dim mytype As String, myc As String, mysu As String
        Dim myphi As String
        Dim CF As String
        Dim R As Integer, J As Integer, N As Integer, NC As Integer, NRR As Integer
        Dim rdsoil As Integer
        Dim myfont2 As New System.Drawing.Font(MyFont.FontFamily, 6, System.Drawing.FontStyle.Regular)
        Dim Dprecision As Integer = 2
        ' Column count, built up from the five fixed columns 0..4. One is added for settlement
        ' (checked on stage 0), one for soil bonds, one that can hold q.Bult, and five for the
        ' Ksub to krm block. With all options on this gives 12, enough for columns 0..12.
        Dim NR As Integer = 4
        Dim B() As Brush
        Dim DrawTable As Boolean

        If DS.Stages(0).HelicalSettings.PerformSettlementAnalysis Then
            NR = NR + 1
        End If
        If DS.Stages(MyN).HelicalSettings.UseSoilBonds Then
            NR = NR + 1
        End If
        ' The row bound is the layer collection's Count, and the brush array uses the same bound.
        J = Borings(DS.BoringIndex).MyLayers.Count

        NR = NR + 1
        DrawTable = True
        If DrawTable Then NR = NR + 5
        ReDim S(NR, J)
        ReDim B(J)
        ' The header and unit rows use the text colour; each layer row gets a brush in its soil's
        ' colour.
        B(0) = New SolidBrush(MyFcolor)
        R = 0
        S(0, R) = "Soil"
        S(1, R) = GREEK_GAMMA & "t"
        S(2, R) = "c'"
        S(3, R) = "Su"
        S(4, R) = GREEK_PHI & "'"
        R = 1
        B(1) = New SolidBrush(MyFcolor)
        S(0, R) = "Name"
        S(1, R) = "(" & DS.ProjectInfo.UnitDS & ")"
        S(2, R) = "(" & DS.ProjectInfo.UnitC & ")"
        S(3, R) = "(" & DS.ProjectInfo.UnitC & ")"
        S(4, R) = "(deg)"

        If DS.Stages(MyN).HelicalSettings.UseSoilBonds Then
            S(5, 0) = "qSkin"
            S(5, R) = "(" & DS.ProjectInfo.UnitQ & ")"
        End If
        ' The values are strings filled from rounded doubles under Option Strict Off, so myphi = 0
        ' shows as "0".
        For N = 1 To Borings(DS.BoringIndex).Nlayers
            R = N + 1
            rdsoil = Borings(DS.BoringIndex).MyLayers(N).LayerIndx
            B(R) = New SolidBrush(Soils(rdsoil).Color)
            myc = Math.Round(Soils(rdsoil).c, 2)
            mysu = Math.Round(Soils(rdsoil).Su, 2)
            myphi = Math.Round(Soils(rdsoil).FR, 1)
            mytype = ""

            ' Drained clay shows " - " for Su, undrained clay shows " - " for c' and 0 for phi,
            ' and any non-clay soil shows " - " for Su.
            If Soils(rdsoil).SoilType = 1 Then
                Select Case DS.Stages(MyN).UndrainedAnalysis
                    Case 0
                        mytype = " (DR.)"
                        mysu = " - "
                    Case 1
                        mytype = " (UND.)"
                        myc = " - "
                        myphi = 0
                    Case 2
                        If Soils(rdsoil).IsUndrained Then
                            myphi = 0
                            mytype = " (UND.)"
                            myc = " - "
                        Else
                            mytype = " (DR.)"
                            mysu = " - "
                        End If
                End Select
                ' Where Su is still shown and the mode is not 3, a soil using the SVE slope
                ' replaces the plain Su with the expression SuStart + slope times effective
                ' vertical stress, capped at Su.
                If DS.Stages(MyN).UndrainedAnalysis <> 3 And mysu <> " - " Then
                    'SVE UNDRAINED STRENGTH
                    If Soils(rdsoil).UseClaySVEslope Then
                        mysu = Math.Round(Soils(rdsoil).SuStart, Dprecision) & DS.ProjectInfo.UnitC & " + " & Math.Round(Soils(rdsoil).fClaySVEslope, 3) & GREEK_Sigma & "'vo <" & Math.Round(Soils(rdsoil).Su, Dprecision) & DS.ProjectInfo.UnitC
                    End If
                End If
            Else
                mysu = " - "
            End If
            S(0, R) = Soils(rdsoil).Name & mytype
            S(1, R) = Math.Round(Soils(rdsoil).gt, 2)
            S(2, R) = myc
            S(3, R) = mysu
            S(4, R) = myphi
            If DS.Stages(MyN).HelicalSettings.UseSoilBonds Then
                S(5, R) = Math.Round(Soils(rdsoil).Bond, 2)
            End If
        Next

        ' The next free column is 6 when qSkin occupies column 5, otherwise 5. It advances by one
        ' after q.Bult, which is filled only for bearing capacity formulation 6.
        If DS.Stages(MyN).HelicalSettings.UseSoilBonds Then
            NRR = 6
        Else
            NRR = 5
        End If
        If DS.Stages(MyN).HelicalSettings.BearingCapacityFormulation = 6 Then
            S(NRR, 0) = "q.Bult"
            S(NRR, 1) = "(" & DS.ProjectInfo.UnitS & ")"
            For N = 1 To Borings(DS.BoringIndex).Nlayers
                R = N + 1
                rdsoil = Borings(DS.BoringIndex).MyLayers(N).LayerIndx
                S(NRR, R) = Math.Round(Soils(rdsoil).qBearingULT, DS.ProjectInfo.RoundF + 1)
            Next
            NRR = NRR + 1
        End If
        ' NC marks the first column after the optional columns so far. The settlement column, when
        ' present, takes NC, and NC then moves past it.
        NC = NRR
        If DS.Stages(0).HelicalSettings.PerformSettlementAnalysis Then

            R = 0
            S(NRR, R) = "E , exp"

            R = 1
            S(NRR, R) = "E= " & DS.ProjectInfo.UnitS

            ' Each layer's elastic cell follows its soil Model: 0 gives E, 1 adds e, 2 adds e and
            ' eRF, 3 gives kvc, 4 gives Eu. Any other model leaves a single space.
            For N = 1 To Borings(DS.BoringIndex).Nlayers
                NRR = NC
                R = N + 1
                rdsoil = Borings(DS.BoringIndex).MyLayers(N).LayerIndx
                CF = " "
                Select Case Soils(rdsoil).Model
                    Case 0
                        CF = "E= " & Math.Round(Soils(rdsoil).E, 1) & ", - "
                    Case 1
                        'ELASTIC ISOTROPIC SOIL MODEL
                        CF = "E= " & Math.Round(Soils(rdsoil).E, 1) & ", e= " & Math.Round(Soils(rdsoil).m, 3)
                    Case 2
                        CF = "E= " & Math.Round(Soils(rdsoil).E, 1) & ", e= " & Math.Round(Soils(rdsoil).m, 3) & ", eRF= " & Math.Round(Soils(rdsoil).eRF, 1)
                    Case 3
                        'BOOWITH's MODEL
                        CF = "kvc= " & Math.Round(Soils(rdsoil).f, 0)
                    Case 4
                        CF = "Eu= " & Math.Round(Soils(rdsoil).Eu, 0) & " " & DS.ProjectInfo.UnitS
                End Select
                S(NRR, R) = CF
            Next
            NC = NC + 1
        End If

        If DrawTable Then
            NRR = NC

            R = 0
            S(NRR, R) = "Ksub"
            S(NRR + 1, R) = "e50"
            S(NRR + 2, R) = "Qu"
            S(NRR + 3, R) = "RQD"
            S(NRR + 4, R) = "krm"
            R = 1
            S(NRR, R) = "(" & DS.ProjectInfo.UnitFSUB & ")"
            S(NRR + 1, R) = "-"
            S(NRR + 2, R) = "(" & DS.ProjectInfo.UnitS & ")"
            S(NRR + 3, R) = "(%)"
            S(NRR + 4, R) = "-"
            ' Every cell of the five-column block starts as "-", and the soil's PYmodel then fills
            ' only the relevant cells. Models 0 to 2 give Ksub from kReese, 3, 4 and 6 give e50,
            ' and 5 gives Qu, RQD and krm.
            For N = 1 To Borings(DS.BoringIndex).Nlayers
                NRR = NC
                R = N + 1
                rdsoil = Borings(DS.BoringIndex).MyLayers(N).LayerIndx
                S(NRR, R) = "-"
                S(NRR + 1, R) = "-"
                S(NRR + 2, R) = "-"
                S(NRR + 3, R) = "-"
                S(NRR + 4, R) = "-"
                Select Case Soils(rdsoil).PYmodel
                    Case 0
                        S(NRR, R) = Math.Round(Soils(rdsoil).kReese, DS.ProjectInfo.RoundF)
                    Case 1
                        S(NRR, R) = Math.Round(Soils(rdsoil).kReese, DS.ProjectInfo.RoundF)
                    Case 2
                        S(NRR, R) = Math.Round(Soils(rdsoil).kReese, DS.ProjectInfo.RoundF)
                    Case 6
                        S(NRR + 1, R) = (Soils(rdsoil).e50)
                    Case 3
                        S(NRR + 1, R) = (Soils(rdsoil).e50)
                    Case 4
                        S(NRR + 1, R) = (Soils(rdsoil).e50)
                    Case 5
                        S(NRR + 2, R) = Math.Round(Soils(rdsoil).RockQu, 3)
                        S(NRR + 3, R) = (Soils(rdsoil).RQD)
                        S(NRR + 4, R) = (Soils(rdsoil).Krm)
                End Select
            Next
        End If

        ' After the table is drawn, the small font and each created brush are disposed; brush
        ' slots never assigned stay Nothing and are skipped.
        DrawTableGR(g, True, 0, 0, 1, MyXo, MyZo, S, False, "Soil properties", 6, 300, MyFont, myfont2, True, B, MyFcolor, DS.CustomSoilLineTablePosition)
        myfont2.Dispose()
        For N = 0 To B.GetUpperBound(0)
            If B(N) IsNot Nothing Then B(N).Dispose()
        Next
    End Sub
    Partial Public Class SurfaceLine
        Public MyName As String
        ''' <summary>
        ''' Polyline vertices, whose X values are copied from a stage's surface line by the
        ''' generators below.
        ''' </summary>
        Public PT() As MODgraphs.Dpoint
        Public DetectPath As MOD_NewDrawingFunctions.DetectionPath
        Public UseAllStages As Boolean
        Public Index As Integer
        Public IndexST() As Integer
        Public ParametersUsed As Integer
        Public PropertyNames(2) As String
        Public Property1() As Double
        Public Property2() As Double
        Public Property3() As Double
        Public GeneralType As Integer
        Public OCR As Double
        Public Sub New()
        End Sub
        Public Sub New(ByVal MyName As String)
        End Sub
        ''' <summary>
        ''' Flattens the line by setting every vertex's Y to NewEL; any error, such as PT not yet
        ''' allocated, ends the routine silently.
        ''' </summary>
        Public Sub ResetElevation(ByVal NewEL As Double)
            On Error GoTo err_
            Dim J As Integer

            For J = 0 To PT.GetUpperBound(0)
                PT(J).Y = NewEL
            Next
err_:
        End Sub

        ''' <summary>
        ''' Builds a horizontal line at NewEL with one vertex per point of stage MyN's surface line,
        ''' then resets per-stage property data for all stages and sets GeneralType to 1. An error
        ''' at any step leaves the later steps undone.
        ''' </summary>
        Public Sub GenerateFromDS(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByVal NewEL As Double)
            On Error GoTo err_
            Dim N As Integer, J As Integer
            N = DS.Stages(MyN).SurfaceL.GetUpperBound(0)
            ReDim PT(N)
            For J = 0 To N
                PT(J).X = DS.Stages(MyN).SurfaceL(J).X
                PT(J).Y = NewEL
            Next
            Call ResetPropertyNamesIndexST(DS.GetNumberOfStages)

            GeneralType = 1
err_:
        End Sub


        ''' <summary>
        ''' Same as the flat overload, but the line is then tilted about Xbase before the per-stage
        ''' reset.
        ''' </summary>
        Public Sub GenerateFromDS(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByVal NewEL As Double, ByRef Angle As Double, ByRef Xbase As Double)
            On Error GoTo err_
            Dim J As Integer, N As Integer

            N = DS.Stages(MyN).SurfaceL.GetUpperBound(0)
            ReDim PT(N)
            For J = 0 To N
                PT(J).X = DS.Stages(MyN).SurfaceL(J).X
                PT(J).Y = NewEL
            Next
            AllignToAngleFromPoint(Me, Angle, Xbase, NewEL)
            Call ResetPropertyNamesIndexST(DS.GetNumberOfStages)
            GeneralType = 1
err_:
        End Sub


        ''' <summary>
        ''' Rebuilds DS.LayerLines rather than this instance. Boring layer J + 1 becomes line J,
        ''' named after its soil, holding that layer's OCR and using the same soil index in every
        ''' stage slot 0..N. Each line is tilted through the boring's X at the layer's elevation.
        ''' </summary>
        Public Sub GenerateFromDSAndBorings(ByRef MyB As MOD_BoringClass.Boring, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef Angle As Double, ByRef UseBoring As Boolean, ByRef Soils As List(Of MODsoils.Soil))
            On Error GoTo err_
            Dim J As Integer, k As Integer, EL As Double, XB As Double, N As Integer
            Dim np As Integer = MyB.Nlayers() - 1
            XB = MyB.X
            ' Existing layer lines are discarded first, so an error partway through leaves only
            ' the lines already added.
            DS.LayerLines.Clear()
            N = DS.GetNumberOfStages()
            For J = 0 To np
                DS.LayerLines.Add(New SurfaceLine)
                ReDim DS.LayerLines(J).IndexST(N)
                DS.LayerLines(J).MyName = Soils(MyB.MyLayers(J + 1).LayerIndx).Name
                DS.LayerLines(J).Index = MyB.MyLayers(J + 1).LayerIndx
                DS.LayerLines(J).UseAllStages = False

                DS.LayerLines(J).OCR = MyB.MyLayers(J + 1).OCR
                For k = 0 To N
                    DS.LayerLines(J).IndexST(k) = DS.LayerLines(J).Index
                Next
                EL = MyB.MyLayers(J + 1).EL

                DS.LayerLines(J).GenerateFromDS(DS, MyN, EL, Angle, XB)
            Next
err_:
        End Sub
        ''' <summary>
        ''' Sets each vertex to NewEL + tan(Angle) * (X - Xbase), with Angle in degrees. For example
        ''' 45 degrees, Xbase 10, NewEL 100 and X 14 give Y = 104. Errors skip the failing statement
        ''' instead of stopping.
        ''' </summary>
        Public Sub AllignToAngleFromPoint(ByRef MEL As SurfaceLine, ByRef Angle As Double, ByRef Xbase As Double, ByRef NewEL As Double)
            Dim J As Integer, N As Integer
            Dim Myslope As Double
            Myslope = Math.Tan(Angle * Math.PI / 180)
            On Error Resume Next
            N = MEL.PT.GetUpperBound(0)
            For J = 0 To N
                MEL.PT(J).Y = NewEL + Myslope * (MEL.PT(J).X - Xbase)
            Next
        End Sub
        ''' <summary>
        ''' Builds a horizontal line at the stage's water elevation Water.Z across the X positions
        ''' of that stage's surface line, marks it as not used for all stages, and resets its
        ''' property data with -1 in place of a stage count.
        ''' </summary>
        Public Sub GenerateFromDSwater(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer)
            On Error GoTo err_
            Dim ZW As Double, Zex As Double, num2 As Integer
            Dim J As Integer, N As Integer

            ZW = DS.Stages(MyN).Water.Z
            Zex = DS.Stages(MyN).Water.Zexc

            num2 = DS.Stages(MyN).SurfaceL.GetUpperBound(0)

            N = num2
            ReDim PT(N)
            For J = 0 To num2
                PT(J).X = DS.Stages(MyN).SurfaceL(J).X
                PT(J).Y = ZW
            Next

            UseAllStages = False
            Call ResetPropertyNamesIndexST(-1)
err_:
        End Sub
    End Class
End Module
