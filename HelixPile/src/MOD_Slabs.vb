''' <summary>
''' Handles concrete slab sections held as ConcreteSection objects: it prints them as a table, saves
''' them to and loads them from a delimited text format, draws them in plan, fills a grid, parses
''' rectangle size codes and collects which slabs the design sections use. SlabToString and
''' StringToSlab must stay mirror images, because the reader walks a cursor through the text in the
''' same field order the writer emits, and both gate later fields on the same version thresholds.
''' Both use SlabResetReinforcementLayers to size the top and bottom layer arrays. The printing,
''' grid and shear routines read only layer 0 of those arrays. UsedSlabsInAllDesignSections calls
''' UsedSlabs once per design section and then cleans the shared index list.
''' </summary>
Module MOD_Slabs
    ''' <summary>
    ''' Field set for a slab record; none of the routines in this module take a Slab, they all work
    ''' on ConcreteSection.
    ''' </summary>
    Structure Slab
        Dim Name As String
        Dim Section As String
        Dim IsRect As Boolean
        Dim IsTbeam As Boolean
        Dim IsCustom As Boolean

        Dim MyColor As Color


        Dim E, Ixx, Iyy, A As Double
        Dim Tf, Tw, Bf, Bw, D As Double
        Dim Ctop() As Double  'Rebar top location from edge
        Dim Cbot() As Double  'Rebar bottom location from edge
        Dim NRtop() As Double    'Rebar top number of bars
        Dim NRbot() As Double    'Rebar bottom number of bars
        Dim RTop() As Rebar     'Rebar top
        Dim RBot() As Rebar     'Rebar bottom
        Dim AsTop() As Double    'Rebar top total area
        Dim AsBot() As Double    'Rebar bottom total area
        Dim UseMultipleLayers As Boolean   'True if use multiple layers of rebars
        Dim nLtop As Integer '' Number of layers for the top rebars
        Dim nLbot As Integer '' Nnumber of layers for the bottom rebars
        Dim W As Double    'Weight
        Dim Fc, Fy, Fall, Fmax, Mmax As Double
        Dim Rv As Rebar  'Shear stirrups
        Dim Sv, Sh As Double  'Rebars Spacing
        Dim IsSpiral As Boolean  'Shear stirrups
        Dim ConcMatIndex As Integer

        Dim RebarMatIndex As Integer
        Dim Menv() As Double '' Moment of the envelop interaction diagram 
        Dim Nenv() As Double '' Normal force on the envetop interaction diagram

        Dim TreatAsSlab As Boolean
    End Structure

    Function PrintSlabs(ByVal MySL() As ConcreteSection, ByVal MyXo As Integer, ByVal MyYo As Integer, ByRef ev As System.Drawing.Printing.PrintPageEventArgs, ByRef MyI As ProjectInformation) As Integer

        ' Row 0 holds headers, row 1 holds units and rows 2 onward hold sections. For example,
        ' three sections give an upper bound of 2, mySlabRow 4, and rows 2 to 4 for sections 0 to
        ' 2.
        Dim mySlabRow As Integer = MySL.GetUpperBound(0) + 2
        Dim I As Integer
        Dim J As Integer
        Dim nS As Integer

        Dim MyFont As Font
        Dim FontSize As Byte = 14
        Dim Xo, Yo As Double
        Dim Pen1 As New Pen(Color.Black)
        Dim X, Y, W, H As Single
        Dim Ycell As Single
        Dim S As String
        Dim Xtext As Integer
        Dim Buffer As Integer
        Dim myBrush1 As New SolidBrush(Color.Black)
        ' Column 0 is never filled; columns 1 to 15 match the headers below.
        Dim myDataArray(15, mySlabRow) As String
        Dim Cellwidth(15) As Integer


        Yo = MyYo
        Xo = MyXo


        'Define the font
        MyFont = New System.Drawing.Font("Arial", FontSize, FontStyle.Bold)

        '' Define The Table Name


        myDataArray(1, 0) = "Name"

        myDataArray(2, 0) = "Shape"
        myDataArray(3, 0) = "Fy "
        myDataArray(4, 0) = "Fc'"
        myDataArray(5, 0) = "D"
        myDataArray(6, 0) = "B"
        myDataArray(7, 0) = "Bw" 'Web width
        myDataArray(8, 0) = "tf" 'Flange thickness
        myDataArray(9, 0) = "Ctop"
        myDataArray(10, 0) = "Cbot"
        myDataArray(11, 0) = "AsTop"
        myDataArray(12, 0) = "AsBot"
        myDataArray(13, 0) = "A"
        myDataArray(14, 0) = "Pmax"
        myDataArray(15, 0) = "Mmax"
        ' Only the unit labels change with the unit system; the numbers are printed as stored,
        ' with no conversion here.
        Select Case MyI.UnitSystem
            Case SInt.English
                myDataArray(1, 1) = "  "
                myDataArray(2, 1) = " "
                myDataArray(3, 1) = "(ksi)"
                myDataArray(4, 1) = "(ksi)"
                myDataArray(5, 1) = "(in)"
                myDataArray(6, 1) = "(in)"
                myDataArray(7, 1) = "(in)"
                myDataArray(8, 1) = "(in)"
                myDataArray(9, 1) = "(in)"
                myDataArray(10, 1) = "(in)"
                myDataArray(11, 1) = "(in2)"
                myDataArray(12, 1) = "(in2)"
                myDataArray(13, 1) = "(in2) "
                myDataArray(14, 1) = "(k) "
                myDataArray(15, 1) = "(k-ft)"
            Case SInt.SI
                myDataArray(1, 1) = "  "
                myDataArray(2, 1) = " "
                myDataArray(3, 1) = "(MPa)"
                myDataArray(4, 1) = "(MPa)"
                myDataArray(5, 1) = "(cm)"
                myDataArray(6, 1) = "(cm)"
                myDataArray(7, 1) = "(cm)"
                myDataArray(8, 1) = "(cm)"
                myDataArray(9, 1) = "(cm)"
                myDataArray(10, 1) = "(cm)"
                myDataArray(11, 1) = "(cm2)"
                myDataArray(12, 1) = "(cm2)"
                myDataArray(13, 1) = "(cm2) "
                myDataArray(14, 1) = "(kN) "
                myDataArray(15, 1) = "(kN-m)"
        End Select



        For I = 2 To mySlabRow

            nS = I - 2
            myDataArray(1, I) = MySL(nS).Name

            S = " "
            ' Type 0, 1 and 5 get a label; any other type prints a blank.
            If MySL(nS).Type = 0 Then S = "Rect"
            If MySL(nS).Type = 1 Then S = "T-beam"
            If MySL(nS).Type = 5 Then S = "Custom"
            myDataArray(2, I) = S
            ' Math.Round returns a Double, which is converted implicitly to text when it is stored
            ' in the String array.
            myDataArray(3, I) = Math.Round(MySL(nS).Fy, 1)
            myDataArray(4, I) = Math.Round(MySL(nS).Fc, 1)
            myDataArray(5, I) = Math.Round(MySL(nS).H, 1)
            myDataArray(6, I) = Math.Round(MySL(nS).Bf, 1)
            ' Web width and flange thickness apply only to type 1 and are printed unrounded; other
            ' shapes show N/A.
            If MySL(nS).Type = 1 Then
                myDataArray(7, I) = MySL(nS).Tw
                myDataArray(8, I) = MySL(nS).Tf
            Else
                myDataArray(7, I) = "N/A"
                myDataArray(8, I) = "N/A"
            End If
            ' Only layer 0 of the top and bottom reinforcement is printed, even when more layers
            ' exist.
            myDataArray(9, I) = Math.Round(MySL(nS).RStop(0).C, 1)
            myDataArray(10, I) = Math.Round(MySL(nS).RSbot(0).C, 1)
            myDataArray(11, I) = Math.Round(MySL(nS).RStop(0).Ast, 1)
            myDataArray(12, I) = Math.Round(MySL(nS).RSbot(0).Ast, 1)
            myDataArray(13, I) = Math.Round(MySL(nS).A, 1)
            myDataArray(14, I) = Math.Round(MySL(nS).Fmax, 1)
            myDataArray(15, I) = Math.Round(MySL(nS).Mmax, 1)


        Next

        Cellwidth(1) = 80
        For J = 2 To 15
            Cellwidth(J) = 40
        Next

        MyFont = New System.Drawing.Font("Times New Roman", 12, FontStyle.Underline)
        S = "Table: Concrete Slab Data"
        ev.Graphics.DrawString(S, MyFont, myBrush1, Xo, Yo)

        Yo = Yo + 25
        X = Xo
        Buffer = Xo
        ' Cellwidth(0) is zero so the first column starts exactly at Xo. Column J then starts at
        ' Xo plus the widths of columns 1 to J-1, e.g. column 3 at Xo + 80 + 40 = Xo + 120.
        Cellwidth(0) = 0

        For J = 1 To 15 '1 = Name
            W = Cellwidth(J)
            H = 40
            Buffer = Buffer + Cellwidth(J - 1)
            X = Buffer
            Y = Yo

            ' Header cells are 40 high; each data cell below is 20 high.
            ev.Graphics.DrawRectangle(Pen1, X, Y, W, H)
            'Text Format
            MyFont.Dispose()
            MyFont = New System.Drawing.Font("Times New Roman", 8, FontStyle.Italic)
            ' Text is centred by about 2.5 units per character. For example, "Name" in the 80-wide
            ' column starts at X + 40 - 10 = X + 30.
            Xtext = X + W / 2 - myDataArray(J, 0).Length * 2.5
            ev.Graphics.DrawString(myDataArray(J, 0), MyFont, myBrush1, Xtext, Yo + 10)

            MyFont.Dispose()
            MyFont = New System.Drawing.Font("Times New Roman", 8, FontStyle.Regular)
            Xtext = X + W / 2 - myDataArray(J, 1).Length * 2.5
            ev.Graphics.DrawString(myDataArray(J, 1), MyFont, myBrush1, Xtext, Yo + 25)
            For I = 2 To mySlabRow

                Ycell = Y + H + 20 * (I - 2)
                ev.Graphics.DrawRectangle(Pen1, X, Ycell, W, 20)
                ' Data text uses 3 units per character for centring, wider than the header's 2.5.
                Xtext = X + W / 2 - myDataArray(J, I).Length * 3
                ev.Graphics.DrawString(myDataArray(J, I), MyFont, myBrush1, Xtext, Ycell + 5)
            Next
        Next
        MyFont.Dispose()
        ' Returns 40 plus 20 per value of mySlabRow, e.g. 120 for three sections.
        PrintSlabs = H + 20 * mySlabRow
    End Function

    ''' <summary>
    ''' Negative counts are clamped to 0, so each array keeps at least one layer, RStop(0) and
    ''' RSbot(0). The counts are upper bounds, so nT = 2 gives three top layers. ReDim Preserve
    ''' keeps existing layers up to the new size, and the side layers are cleared.
    ''' </summary>
    Sub SlabResetReinforcementLayers(ByRef S As ConcreteSection, ByRef nT As Integer, ByRef nB As Integer)
        nT = Math.Max(nT, 0)
        nB = Math.Max(nB, 0)

        ReDim Preserve S.RStop(nT)
        ReDim Preserve S.RSbot(nB)
        S.RSleft = Nothing
        S.RSright = Nothing
    End Sub
    ''' <summary>
    ''' Appends one section to e and also changes the caller's section: blank names become a single
    ''' space, and the layer counts and UseMultipleLayers are reset from the array sizes.
    ''' </summary>
    Sub SlabToString(ByRef e As String, ByRef S As ConcreteSection, ByRef DIVS As String, ByRef MyVER As Double)

        ' Empty texts are written as a single space so that each line still holds a token for the
        ' reader.
        If S.Name = "" Then S.Name = " "
        If S.Section = "" Then S.Section = " "
        e = e & S.Name & vbNewLine
        e = e & S.Section & vbNewLine

        ' Tw is written here and again near the end of the line; StringToSlab reads both copies
        ' into S.Tw, so the later one wins.
        e = e & S.A & DIVS & S.RSbot(0).Ast & DIVS & S.RStop(0).Ast & DIVS & S.Bf & DIVS & S.Tw & DIVS & S.RSbot(0).C & DIVS & S.RStop(0).C & DIVS & S.H & DIVS & S.E & DIVS & S.Fc & DIVS & S.Fy & DIVS

        e = e & S.Fall & DIVS & S.Fmax & DIVS
        ' These three fixed flags fill the slots StringToSlab reads as IsCustomTbeam,
        ' IsrebarTbeamOld and IsCustomRebarsTbeamOld. Reading them back sets Type to 0, which the
        ' Type line written for version 11.001 and later then overrides.
        e = e & "False" & DIVS & "True" & DIVS & "false" & DIVS
        e = e & S.Ixx & DIVS & S.Iyy & DIVS & S.Mmax & DIVS & S.MyColor.ToArgb() & DIVS & S.RSbot(0).N & DIVS & S.RStop(0).N & DIVS

        If S.RSbot(0).R.Name = "" Then S.RSbot(0).R.Name = " "
        If S.RStop(0).R.Name = "" Then S.RStop(0).R.Name = " "
        If S.Rv.Name = "" Then S.Rv.Name = " "

        e = e & S.RSbot(0).R.Ast & DIVS & S.RSbot(0).R.D & DIVS & S.RSbot(0).R.Name & DIVS
        e = e & S.RStop(0).R.Ast & DIVS & S.RStop(0).R.D & DIVS & S.RStop(0).R.Name & DIVS
        e = e & S.Tf & DIVS & S.Tw & DIVS & S.W & vbNewLine

        e = e & S.ConcMatIndex & DIVS & S.RebarMatIndex & vbNewLine
        e = e & S.TreatAsSlab & vbNewLine

        '' Add rebar mutiple layers
        Dim nLTop As Double
        Dim nLbot As Double
        ' Layer counts are stored as upper bounds. For example, three top layers give nLTop 2 and
        ' switch UseMultipleLayers on, while one layer on each face gives 0, 0 and False.
        nLTop = S.RStop.GetUpperBound(0)
        nLbot = S.RSbot.GetUpperBound(0)
        S.nLtop = nLTop
        S.nLbot = nLbot
        If nLTop > 0 Or nLbot > 0 Then
            S.UseMultipleLayers = True
        Else
            S.UseMultipleLayers = False
        End If
        e = e & nLTop & DIVS & nLbot & DIVS & S.UseMultipleLayers & vbNewLine
        Dim I As Integer
        '' Top
        For I = 0 To nLTop
            e = e & S.RStop(I).C & DIVS & S.RStop(I).R.Name & DIVS & S.RStop(I).R.Ast & DIVS & S.RStop(I).R.D & DIVS & S.RStop(I).N & DIVS & S.RStop(I).Ast & vbNewLine
        Next
        For I = 0 To nLbot
            e = e & S.RSbot(I).C & DIVS & S.RSbot(I).R.Name & DIVS & S.RSbot(I).R.Ast & DIVS & S.RSbot(I).R.D & DIVS & S.RSbot(I).N & DIVS & S.RSbot(I).Ast & vbNewLine
        Next
        e = e & S.Rv.Ast & DIVS & S.Rv.D & DIVS & S.Rv.Name & vbNewLine

        e = e & S.Sh & DIVS & S.Sv & vbNewLine


        ' Each version gate here must match the threshold and order used in StringToSlab, or the
        ' reader will drift out of step with the data.
        If MyVER >= 11.001 Then
            e = e & S.Type & vbNewLine
        End If
        If MyVER >= 12.01 Then
            e = e & S.Tsection_DefineSideBars & DIVS & S.Tsection_HasInnerFlangeReinf & DIVS & S.Tsection_UseWeb2ndLayer & vbNewLine
            e = e & S.Tsection_RBspace & vbNewLine
            e = e & RebarToString(S.Tsection_RBside, DIVS)
            e = e & S.ReinforcementLayerToString(S.Tsection_Web2ndLayer, DIVS)
            e = e & S.ReinforcementLayerToString(S.Tsection_InnerFlange, DIVS)
        End If
        If MyVER >= 12.03 Then
            '' Ver 12.03 add N_stirrup_legs
            e = e & S.N_stirrup_legs & vbNewLine
        End If
        If MyVER >= 12.41 Then
            e = e & S.UserRebarsToString(S, MyVER, DIVS)
        End If
        If MyVER >= 12.76 Then
            e = e & S.Dinside & vbNewLine
            e = e & S.HasSteelBeams & DIVS & S.SteelSecHasConc & vbNewLine
            Dim nSB As Integer = -1
            ' -1 marks an absent or empty steel beam list, so the reader's loop from 0 to -1 adds
            ' nothing.
            If S.SteelBMS IsNot Nothing Then nSB = S.SteelBMS.Count - 1
            e = e & nSB & vbNewLine
            If nSB >= 0 Then
                For I = 0 To nSB
                    e = e & S.PositionedSteelBeamToString(DIVS, S.SteelBMS(I), MyVER)
                Next
            End If
        End If
        If MyVER >= 20.05 Then
            e = e & S.PrestressType & vbNewLine
            e = e & S.PrestressMatIndex & vbNewLine
            e = e & S.PRS.ToString(MyVER, DIVS)
        End If

    End Sub
    Function StringToSlab(ByRef e As String, ByVal nST As Integer, ByRef S As ConcreteSection, ByRef DIVS As String, ByRef MyVER As Double, ByRef MyI As ProjectInformation) As Integer
        Dim a As String
        Dim L As Integer
        Dim I As Integer
        Dim nL As Integer, nC As Integer
        L = e.Length - 1


        ' A Nothing section is replaced by a new one, which the caller receives because S is
        ' passed ByRef.
        If S Is Nothing Then S = New ConcreteSection(0)
        S.nLbot = 0
        S.nLtop = 0
        S.UseMultipleLayers = False
        ' The section is reset to a single top and bottom layer first, so RStop(0) and RSbot(0)
        ' exist before the fixed fields are read into them.
        SlabResetReinforcementLayers(S, 0, 0)
        I = nST

        '' Name
        a = GetTextToChar(e, I, L, vbNewLine, True)
        S.Name = a
        I = I + a.Length + 2

        '' Section
        a = GetTextToChar(e, I, L, vbNewLine, True)
        S.Section = a
        I = I + a.Length + 2

        ''Area
        a = GetTextToChar(e, I, L, DIVS, True)
        S.A = a
        I = I + a.Length + 1

        ''  S.RSbot(0).Ast
        a = GetTextToChar(e, I, L, DIVS, True)
        S.RSbot(0).Ast = a
        I = I + a.Length + 1


        ''  S.RStop(0).Ast
        a = GetTextToChar(e, I, L, DIVS, True)
        S.RStop(0).Ast = a
        I = I + a.Length + 1

        ''Width 
        a = GetTextToChar(e, I, L, DIVS, True)
        S.Bf = a
        I = I + a.Length + 1


        ''Width web
        a = GetTextToChar(e, I, L, DIVS, True)
        S.Tw = a
        I = I + a.Length + 1

        ''   S.RSbot(0).C
        a = GetTextToChar(e, I, L, DIVS, True)
        S.RSbot(0).C = a
        I = I + a.Length + 1

        ''  S.RStop(0).C
        a = GetTextToChar(e, I, L, DIVS, True)
        S.RStop(0).C = a
        I = I + a.Length + 1

        ''Depth 
        a = GetTextToChar(e, I, L, DIVS, True)
        S.H = a
        I = I + a.Length + 1

        ''Modulus of elasticity
        a = GetTextToChar(e, I, L, DIVS, True)
        S.E = a
        I = I + a.Length + 1

        ''S.Fc 
        a = GetTextToChar(e, I, L, DIVS, True)
        S.Fc = a
        I = I + a.Length + 1

        ''Fy 
        a = GetTextToChar(e, I, L, DIVS, True)
        S.Fy = a
        I = I + a.Length + 1

        ''Fall 
        a = GetTextToChar(e, I, L, DIVS, True)
        S.Fall = a
        I = I + a.Length + 1

        ''Fmax 
        a = GetTextToChar(e, I, L, DIVS, True)
        S.Fmax = a
        I = I + a.Length + 1

        ''  IsCustom
        Dim IsCustomTbeam As Boolean
        ' The cursor step uses the Boolean's text form, which has the same length as the written
        ' token "False".
        IsCustomTbeam = GetTextToChar(e, I, L, DIVS, True)
        a = IsCustomTbeam.ToString
        I = I + a.Length + 1

        '' IsReinBar
        Dim IsrebarTbeamOld As Boolean
        a = GetTextToChar(e, I, L, DIVS, True)
        IsrebarTbeamOld = CBool(a)
        I = I + a.Length + 1

        ''  IsCustomRebarsTbeamOld
        Dim IsCustomRebarsTbeamOld As Boolean
        a = GetTextToChar(e, I, L, DIVS, True)
        IsCustomRebarsTbeamOld = CBool(a)
        I = I + a.Length + 1
        ' The last matching assignment wins: if the first flag is true, Type ends as 1; otherwise,
        ' if the second flag is true, Type is 0; otherwise Type is left unchanged.
        If IsCustomTbeam = True Then S.Type = 5
        If IsrebarTbeamOld = True Then S.Type = 0
        If IsCustomTbeam = True Then S.Type = 1

        '' S.Ixx As Double
        a = GetTextToChar(e, I, L, DIVS, True)
        S.Ixx = a
        I = I + a.Length + 1

        '' S.Iyy As Double
        a = GetTextToChar(e, I, L, DIVS, True)
        S.Iyy = a
        I = I + a.Length + 1


        ''Mmax 
        a = GetTextToChar(e, I, L, DIVS, True)
        S.Mmax = a
        I = I + a.Length + 1

        ''Color
        S.MyColor = Color.FromArgb(GetTextToChar(e, I, L, DIVS, True))
        Dim AA As Integer = S.MyColor.ToArgb
        a = AA.ToString
        I = I + a.Length + 1

        ''  Number of bottom bars
        a = GetTextToChar(e, I, L, DIVS, True)
        S.RSbot(0).N = a
        I = I + a.Length + 1
        '' Number of top bars
        a = GetTextToChar(e, I, L, DIVS, True)
        S.RStop(0).N = a
        I = I + a.Length + 1

        ''Type bottom 
        a = GetTextToChar(e, I, L, DIVS, True)
        S.RSbot(0).R.Ast = a
        I = I + a.Length + 1

        '' Diameter bottom
        a = GetTextToChar(e, I, L, DIVS, True)
        S.RSbot(0).R.D = a
        I = I + a.Length + 1
        S.RSbot(0).R.Name = GetTextToChar(e, I, L, DIVS, True) '' Name of the bar


        a = S.RSbot(0).R.Name.ToString
        I = I + a.Length + 1

        ''Type top 
        a = GetTextToChar(e, I, L, DIVS, True)
        S.RStop(0).R.Ast = a
        I = I + a.Length + 1

        '' Diameter top
        a = GetTextToChar(e, I, L, DIVS, True)
        S.RStop(0).R.D = a
        I = I + a.Length + 1
        S.RStop(0).R.Name = GetTextToChar(e, I, L, DIVS, True)

        '' Name of the bar
        a = S.RStop(0).R.Name.ToString
        I = I + a.Length + 1

        '' Thickness
        a = GetTextToChar(e, I, L, DIVS, True)
        S.Tf = a
        I = I + a.Length + 1

        '' Thickness web
        a = GetTextToChar(e, I, L, DIVS, True)
        S.Tw = a
        I = I + a.Length + 1

        ''Weight 
        a = GetTextToChar(e, I, L, vbNewLine, True)
        S.W = a
        I = I + a.Length + 2

        ' Fields that older data lacks keep their defaults, e.g. TreatAsSlab becomes True before
        ' 8.122.
        If MyVER >= 8.08 Then
            a = GetTextToChar(e, I, L, DIVS, True)
            S.ConcMatIndex = a
            I = I + a.Length + 1
            a = GetTextToChar(e, I, L, vbNewLine, True)
            S.RebarMatIndex = a
            I = I + a.Length + 2
        End If

        If MyVER >= 8.122 Then
            a = GetTextToChar(e, I, L, vbNewLine, True)
            S.TreatAsSlab = a
            I = I + a.Length + 2
        Else
            S.TreatAsSlab = True
        End If

        If MyVER >= 8.151 Then
            '' Add rebar mutiple layers
            a = GetTextToChar(e, I, L, DIVS, True)
            S.nLtop = a
            I = I + a.Length + 1
            a = GetTextToChar(e, I, L, DIVS, True)
            S.nLbot = a
            I = I + a.Length + 1
            a = GetTextToChar(e, I, L, vbNewLine, True)
            S.UseMultipleLayers = a
            I = I + a.Length + 2

            ' The arrays are resized to the counts just read. Preserve keeps the layer-0 values
            ' read above, and the loops below then overwrite them with the per-layer lines.
            SlabResetReinforcementLayers(S, S.nLtop, S.nLbot)


            nL = S.nLtop
            '' Bars At top 
            For nC = 0 To nL
                a = GetTextToChar(e, I, L, DIVS, True)
                S.RStop(nC).C = a
                I = I + a.Length + 1

                a = GetTextToChar(e, I, L, DIVS, True)

                ' A name starting with "D" has every "D" replaced by GREEK_PHI. The cursor then
                ' steps by the new length, so the step stays aligned only while GREEK_PHI is as
                ' long as "D".
                If a.StartsWith("D") Then a = a.Replace("D", GREEK_PHI)
                S.RStop(nC).R.Name = a
                I = I + a.Length + 1

                a = GetTextToChar(e, I, L, DIVS, True)
                S.RStop(nC).R.Ast = a
                I = I + a.Length + 1
                a = GetTextToChar(e, I, L, DIVS, True)
                S.RStop(nC).R.D = a
                I = I + a.Length + 1

                a = GetTextToChar(e, I, L, DIVS, True)
                S.RStop(nC).N = a
                I = I + a.Length + 1
                a = GetTextToChar(e, I, L, vbNewLine, True)
                S.RStop(nC).Ast = a
                I = I + a.Length + 2
            Next
            nL = S.nLbot
            '' Bars At bottom 
            For nC = 0 To nL
                a = GetTextToChar(e, I, L, DIVS, True)
                S.RSbot(nC).C = a
                I = I + a.Length + 1

                a = GetTextToChar(e, I, L, DIVS, True)

                If a.StartsWith("D") Then a = a.Replace("D", GREEK_PHI)
                S.RSbot(nC).R.Name = a
                I = I + a.Length + 1

                a = GetTextToChar(e, I, L, DIVS, True)
                S.RSbot(nC).R.Ast = a
                I = I + a.Length + 1
                a = GetTextToChar(e, I, L, DIVS, True)
                S.RSbot(nC).R.D = a
                I = I + a.Length + 1


                a = GetTextToChar(e, I, L, DIVS, True)
                S.RSbot(nC).N = a
                I = I + a.Length + 1

                a = GetTextToChar(e, I, L, vbNewLine, True)
                S.RSbot(nC).Ast = a
                I = I + a.Length + 2
            Next
        End If


        If MyVER >= 8.152 Then
            '' Ast
            a = GetTextToChar(e, I, L, DIVS, True)
            S.Rv.Ast = a
            I = I + a.Length + 1
            a = GetTextToChar(e, I, L, DIVS, True)
            S.Rv.D = a
            I = I + a.Length + 1


            a = GetTextToChar(e, I, L, vbNewLine, True)

            If a.StartsWith("D") Then a = a.Replace("D", GREEK_PHI)
            S.Rv.Name = a
            I = I + a.Length + 2

            a = GetTextToChar(e, I, L, DIVS, True)
            S.Sh = a
            I = I + a.Length + 1

            a = GetTextToChar(e, I, L, vbNewLine, True)
            S.Sv = a
            I = I + a.Length + 2
        Else
            S.Rv.Name = " "
            S.Rv.Ast = 0.0#
            S.Rv.D = 0.0#
            S.Sh = 0.0#
            S.Sv = 0.0#
        End If

        If MyVER >= 11.001 Then
            '' Type
            a = GetTextToChar(e, I, L, vbNewLine, True)
            S.Type = a
            I = I + a.Length + 2
        End If
        If MyVER >= 12.01 Then
            S.Tsection_DefineSideBars = GetTextToCharNew(e, I, DIVS)
            S.Tsection_HasInnerFlangeReinf = GetTextToCharNew(e, I, DIVS)
            S.Tsection_UseWeb2ndLayer = GetTextToCharNew(e, I, vbNewLine)
            S.Tsection_RBspace = GetTextToCharNew(e, I, vbNewLine)
            RebarFromString(e, S.Tsection_RBside, DIVS, I)
            S.ReinforcementLayerFromString(e, I, S.Tsection_Web2ndLayer, DIVS)
            S.ReinforcementLayerFromString(e, I, S.Tsection_InnerFlange, DIVS)
        Else
            S.Tsection_DefineSideBars = False
            S.Tsection_HasInnerFlangeReinf = False
            S.Tsection_UseWeb2ndLayer = False
            ' Defaults for data older than 12.01: the side bar is Rebars(0), spaced at 12 bar
            ' diameters rounded to RoundDX (a 0.5 diameter gives 6). The second web layer gets 2
            ' bars of the top bar type.
            S.Tsection_RBside = Rebars(0)
            S.Tsection_RBspace = Math.Round(Rebars(0).D * 12, MyI.RoundDX)
            S.Tsection_Web2ndLayer.nBars = 2
            S.Tsection_Web2ndLayer.R = S.RStop(0).R
        End If

        If MyVER >= 12.03 Then
            '' Ver 12.03 add N_stirrup_legs
            S.N_stirrup_legs = GetTextToCharNew(e, I, vbNewLine)
        Else
            ' Older data gets at least 2 stirrup legs.
            S.N_stirrup_legs = Math.Max(2.0#, S.N_stirrup_legs)
        End If
        If MyVER >= 12.41 Then
            S.UserRebarsFromString(e, I, S, MyVER, DIVS)
        Else
            S.UseUserRebars = False
            S.UserRebars.Clear()
        End If
        ' Steel beam data is cleared before the version check, so data older than 12.76 leaves
        ' none.
        S.HasSteelBeams = False
        S.SteelSecHasConc = False
        S.SteelBMS.Clear()
        If MyVER >= 12.76 Then
            S.Dinside = GetTextToCharNew(e, I, vbNewLine)
            S.HasSteelBeams = GetTextToCharNew(e, I, DIVS)
            S.SteelSecHasConc = GetTextToCharNew(e, I, vbNewLine)
            Dim nSB As Integer = GetTextToCharNew(e, I, vbNewLine)
            Dim J As Integer
            Dim PSB As New PositionedSteelBeam
            ' A count of -1 from the writer skips the loop, so no beam is added.
            If nSB >= 0 Then
                For J = 0 To nSB
                    S.PositionedSteelBeamFromString(e, DIVS, I, PSB, MyVER)
                    S.SteelBMS.Add(PSB)
                Next
            End If
        End If
        If MyVER >= 20.05 Then
            S.PRS.PrestressType = GetTextToCharNew(e, I, vbNewLine)
            S.PRS.PrestressMatIndex = GetTextToCharNew(e, I, vbNewLine)
            S.PRS.FromString(e, MyVER, DIVS, I)
        End If



        ' The returned index lets the caller continue parsing the next record from the same
        ' string.
        Return I

    End Function
    ''' <summary>
    ''' Draws one slab support in plan, either as a filled rectangle when THETArad is exactly 0 or
    ''' π, or through DrawPlan_ConcreteBeam for any other angle.
    ''' </summary>
    Sub DrawPlan_FloorSlab(ByRef g As Graphics,
                           ByRef MySP As Support,
                           ByRef MySlab As ConcreteSection,
                           ByRef MyStage As Integer,
                           ByVal Xo As Integer,
                           ByVal Yo As Integer,
                           ByRef Ycoord As Double,
                           ByRef MyG As GraphSetting,
                            ByRef MyI As ProjectInformation, ByVal SCLLOAD As Double,
                           ByRef Xcoord As Double,
                           ByRef THETArad As Double,
                            ByRef P3 As Project3D_Deep)
        Dim N As Integer
        Dim k1, L1, K2, L2 As Integer
        Dim J As Integer
        Dim MyPen As New Pen(Color.DimGray)
        Dim myBrush As New SolidBrush(Color.DimGray)

        Dim Uscale As Double = MyG.ScaleX
        Dim Vscale As Double = MyG.ScaleY
        Dim ksi As Integer
        Dim eta As Integer
        Dim MyX0 As Double

        ' Screen X is Xo + (x - reference) * ksi * ScaleX. A reversed axis measures from the
        ' maximum with sign -1. For example, Xo 50, x 3, Xmin 0 and scale 20 give 110.
        If MyG.ReverseX = False Then
            ksi = 1
            MyX0 = MyG.Xmin
        Else
            ksi = -1
            MyX0 = MyG.Xmax
        End If

        Dim MyY0 As Double
        If MyG.ReverseY = False Then
            eta = 1
            MyY0 = MyG.Ymin

        Else
            eta = -1
            MyY0 = MyG.Ymax
        End If

        '' Define width
        Dim S As String
        Dim X, Y As Single
        ' The drawn width is the smaller of the support spacing and the slab width converted by
        ' ConvDX, and it is centred on Ycoord.
        Dim myWidth As Double = Math.Min(MySP.S, MySlab.Bf * MyI.ConvDX)
        k1 = Xo + (MySP.X - MyX0) * ksi * Uscale
        L1 = Yo + (Ycoord + myWidth / 2 - MyY0) * eta * Vscale
        L2 = Yo + (Ycoord - myWidth / 2 - MyY0) * eta * Vscale

        K2 = Xo + (MySP.X + MySP.Lfree - MyX0) * ksi * Uscale
        MyPen.Color = Color.DimGray
        MyPen.DashStyle = Drawing2D.DashStyle.Dash

        Dim intCount As Double
        Dim h0 As Integer
        Dim h1, h2, h3 As Single
        Dim MySh As New Drawing2D.GraphicsPath

        ' Only exact 0 or π take this path; every other angle falls through to the beam drawing
        ' below.
        If THETArad = Math.PI Or THETArad = 0 Then
            ' The rectangle is filled only in stages where the support is active, using the slab's
            ' own colour.
            If MySP.IsActive(MyStage) = True Then

                MyPen.DashStyle = Drawing2D.DashStyle.Solid
                MyPen.Color = Color.Black
                MyPen.Width = 1
                myBrush.Color = MySlab.MyColor
                MySh.AddLine(k1, L1, K2, L1)
                MySh.AddLine(K2, L1, K2, L2)
                MySh.AddLine(K2, L2, k1, L2)
                MySh.AddLine(k1, L2, k1, L1)

                g.FillPath(myBrush, MySh)
                MySh.Reset()
            End If

            If MySP.UseCustomUnbraced = True Then
                MyPen.Color = Color.Green
                MyPen.Width = 2
                ' Ticks are spaced LuV apart along the span, with a spacing of at least 1 in the
                ' forward case. The step is negative when the span runs right to left, so the loop
                ' still runs from k1 to K2.
                If K2 > k1 Then
                    intCount = Math.Max(MySP.LuV, 1) * Uscale
                Else
                    intCount = -MySP.LuV * Uscale
                End If

                ' Each tick is drawn as two short strokes, from L1-6 to L1-2 and from L1+2 to
                ' L1+6, leaving a gap at the edge line.
                h0 = L1 - 6
                h1 = L1 - 1 * 2
                h2 = L1 + 1 * 2
                h3 = L1 + 2 * 3
                For J = k1 To K2 Step intCount
                    g.DrawLine(MyPen, J, h0, J, h1)
                    g.DrawLine(MyPen, J, h2, J, h3)
                Next
            End If

            If MySP.IsPrestressed(MyStage) = True Then
                Dim MyFont As New Font("Arial", 12, FontStyle.Bold)
                ' The label shows prestress per unit spacing, rounded. For example, 120 over a
                ' spacing of 4 gives "p 30 k/ft".
                If MyI.UnitSystem = SInt.English Then S = "p " & Math.Round(MySP.Prestress(MyStage) / MySP.S) & " k/ft" Else S = "p " & Math.Round(MySP.Prestress(MyStage) / MySP.S) & " kN/m"
                ' The label is roughly centred in the rectangle at about 5 units per character.
                X = (k1 + K2) / 2 - S.Length * 5
                Y = (L1 + L2) / 2 - 12
                myBrush.Color = Color.Black
                g.DrawString(S, MyFont, myBrush, X, Y)
            End If

            MyPen.Width = 2
            MyPen.Color = Color.DimGray
            Return
        End If

        Dim mySlabThk As Double
        ' The thickness factor depends on the unit system; it is multiplied by ScaleX below to
        ' give Dy.
        Select Case MyI.UnitSystem
            Case SInt.English
                mySlabThk = 12 / 144
            Case SInt.SI
                mySlabThk = 1 / 100
            Case Else
                mySlabThk = MyI.ConvDX
        End Select

        Dim beamRotation As Double
        Dim Ci As NODE
        Dim Cj As NODE
        Dim Dx, Dy As Double

        Dim MyPath As New Drawing2D.GraphicsPath

        If MySP.IsActive(MyStage) = True Then
            Ci.X = Xcoord
            Ci.Y = Ycoord

            Dx = MyG.ScaleX
            Dy = Dx * mySlabThk
            beamRotation = P3.Struts(N).BM.Rotation
            ' The end point projects the free length by the plan angle THETArad and by the cosine
            ' of the support Angle, given in degrees.
            Cj.X = Xcoord + MySP.Lfree * Math.Cos(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180)
            Cj.Y = Ycoord + MySP.Lfree * Math.Sin(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180)
            Dim pen1 As New SolidBrush(Color.FromArgb(125, Color.LightGray))
            DrawPlan_ConcreteBeam(g, MySlab, Xo, Yo, MyG, Dx, Dy, Ci, Cj, beamRotation, 0.0#, False, 0.0#, 0.0#, MyPath, pen1)
        End If


    End Sub

    ''' <summary>
    ''' Adds one grid row per section. When ResetRowsB is True the grid is cleared and filling
    ''' starts at row 0; otherwise rows are appended after the existing ones. For example, 3
    ''' existing rows and 2 sections fill rows 3 and 4.
    ''' </summary>
    Sub UpdateMultipleSlabsGrid(ByRef D As DataGridView, ByRef SL() As ConcreteSection, ByRef Lsect() As Double, ByRef ResetRowsB As Boolean)

        D.SuspendLayout()

        Dim I, J, N, L As Integer
        If ResetRowsB = True Then
            Try
                D.Rows.Clear()
                N = -1
            Catch ex As Exception
                N = -1
            End Try
        Else
            Try
                N = D.Rows.Count - 1
            Catch ex As Exception
                N = -1
            End Try

        End If
        ' All the rows are added before any is filled. An exception stops the filling silently,
        ' and ResumeLayout still runs because it sits outside the Try.
        Try
            L = SL.GetUpperBound(0)

            For I = 0 To L
                D.Rows.Add()
            Next
            For I = 0 To L
                J = N + I + 1
                ' Column 0 holds the section position from Lsect; the slab fields start at column
                ' 1.
                D.Item(0, J).Value = Lsect(I)
                UpdateDataGridRowFromSlab(D, J, SL(I))
            Next
        Catch ex As Exception

        End Try

        D.ResumeLayout()

    End Sub
    ''' <summary>
    ''' Writes 14 consecutive cells starting at column iC, columns 1 to 14 by default. Only layer 0
    ''' of the reinforcement reaches the grid.
    ''' </summary>
    Sub UpdateDataGridRowFromSlab(ByRef D As DataGridView, ByRef iR As Integer, ByRef SL As ConcreteSection, Optional ByRef iC As Integer = 1)  'This sub add or update a row in the multiplecol grid
        Dim J As Integer = iC

        D.Item(J, iR).Value = SL.RStop(0).R.Name : J = J + 1
        D.Item(J, iR).Value = SL.RStop(0).N.ToString : J = J + 1
        D.Item(J, iR).Value = SL.RStop(0).Ast.ToString : J = J + 1
        D.Item(J, iR).Value = SL.RStop(0).C.ToString : J = J + 1

        D.Item(J, iR).Value = SL.RSbot(0).R.Name : J = J + 1
        D.Item(J, iR).Value = SL.RSbot(0).N.ToString : J = J + 1
        D.Item(J, iR).Value = SL.RSbot(0).Ast.ToString : J = J + 1
        D.Item(J, iR).Value = SL.RSbot(0).C.ToString : J = J + 1

        ' The stirrup flag is 0 when the stirrup area is zero and 1 otherwise.
        If SL.Rv.Ast = 0 Then
            D.Item(J, iR).Value = 0 : J = J + 1
        Else
            D.Item(J, iR).Value = 1 : J = J + 1
        End If
        D.Item(J, iR).Value = SL.Rv.Name : J = J + 1
        D.Item(J, iR).Value = SL.Rv.Ast.ToString : J = J + 1

        D.Item(J, iR).Value = SL.Sh.ToString : J = J + 1
        D.Item(J, iR).Value = SL.Sv.ToString : J = J + 1
        If SL.UseMultipleLayers = True Then
            D.Item(J, iR).Value = 1 : J = J + 1
        Else
            D.Item(J, iR).Value = 0 : J = J + 1
        End If

    End Sub

    ''' <summary>
    ''' Parses a size code such as "RE20X12": the text between index 2 and the first "X" is the
    ''' depth, and the text after the "X" is the width. e is uppercased in the caller's variable
    ''' too, because it is passed ByRef.
    ''' </summary>
    Sub Slab_GetFromREString(ByRef S As ConcreteSection, ByRef e As String, ByRef MyI As ProjectInformation)
        Try
            e = e.ToUpper


            If e.StartsWith("RE") Then
                ' A missing "X" makes IndexOf return -1, Substring then throws, and the Catch
                ' leaves S with whatever was already set.
                Dim I As Integer = e.IndexOf("X", 1)
                Dim SI As String = e.Substring(2, I - 2)
                ' The value is scaled by the ratio of UnitConvert entries, entry 0 for an "RE"
                ' prefix and entry 1 otherwise, against the project system, then rounded to 2
                ' decimals.
                S.H = Math.Round((SI * UnitConvert(0).Dx / UnitConvert(MyI.UnitSystem - 1).Dx), 2)

                SI = e.Substring(I + 1, e.Length - I - 1)
                S.Bf = Math.Round((SI * UnitConvert(0).Dx / UnitConvert(MyI.UnitSystem - 1).Dx), 2)
                ' The web width is set equal to the width, and A and Ixx are those of a solid
                ' rectangle. For example, 20 by 12 with a ratio of 1 gives A = 240 and Ixx = 12 *
                ' 8000 / 12 = 8000.
                S.Tw = Math.Round((SI * UnitConvert(0).Dx / UnitConvert(MyI.UnitSystem - 1).Dx), 2)
                S.A = S.Bf * S.H
                S.Ixx = S.Bf * S.H ^ 3 / 12

            Else

                ' This branch also skips the first two characters, whatever they are.
                Dim I As Integer = e.IndexOf("X", 1)
                Dim SI As String = e.Substring(2, I - 2)
                S.H = Math.Round((SI * UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx), 2)

                SI = e.Substring(I + 1, e.Length - I - 1)
                S.Bf = Math.Round((SI * UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx), 2)
                S.Tw = Math.Round((SI * UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx), 2)
                S.A = S.Bf * S.H
                S.Ixx = S.Bf * S.H ^ 3 / 12

            End If

        Catch ex As Exception


        End Try

    End Sub


    ''' <summary>
    ''' Appends the slab indices used by every design section to Iused, which is not cleared first.
    ''' Returns True if any section has a slab support.
    ''' </summary>
    Function UsedSlabsInAllDesignSections(ByRef DS() As DesignSection, ByRef Iused() As Integer) As Boolean
        Dim I, nS As Integer
        Dim useThis As Boolean
        nS = DS.GetUpperBound(0)

        For I = 0 To nS
            If UsedSlabs(DS(I), Iused) Then
                useThis = True
            End If
        Next
        If useThis Then
            ' Duplicates and negative indices are removed only when something was found. For
            ' example, 2, -1, 2 and 5 leave one 2 and one 5.
            Array_removeDuplicates(Iused)

            '' Remove not designed elements:
            For I = Iused.GetUpperBound(0) To 0 Step -1
                If (Iused(I) < 0) Then Array_RemoveItem(Iused, I)
            Next I
        End If
        Return useThis
    End Function
    Function UsedSlabs(ByRef DS As DesignSection, ByRef Iused() As Integer) As Boolean
        Dim L As Integer
        Dim I, NewUbound As Integer
        ' A Nothing list starts at upper bound -1, so the first index found goes into element 0.
        If Iused Is Nothing Then
            NewUbound = -1
        Else
            NewUbound = Iused.GetUpperBound(0)
        End If
        Dim UsedThis As Boolean

        ' A nonzero count converts to True, so a section with no supports is skipped.
        If DS.Supports.Count Then

            L = DS.Supports.Count - 1
            For I = 0 To L
                If DS.Supports(I).Type = Enums.eSupport.Slab Then
                    NewUbound = NewUbound + 1

                    ' The array grows by one element for each slab support found, keeping earlier
                    ' entries.
                    ReDim Preserve Iused(NewUbound)
                    Iused(NewUbound) = DS.Supports(I).Index
                    UsedThis = True
                End If
            Next
        End If
        Return UsedThis
    End Function
    ''' <summary>
    ''' Returns stirrup bar area times stirrup length, using the layer-0 covers.
    ''' </summary>
    Function Slab_ShearAreaVolume(ByRef S As ConcreteSection, ByRef IsCircular As Boolean) As Double
        If IsCircular = False Then
            ' For example, Rv.Ast 0.2, H 20, Tw 12 and both covers 2 give 2 * 0.2 * 28 = 11.2.
            Slab_ShearAreaVolume = 2 * S.Rv.Ast * (S.H + S.Tw - (S.RStop(0).C + S.RSbot(0).C))
        Else
            ' For example, H 20, top cover 2 and Rv.Ast 0.2 give π * 18 * 0.2 ≈ 11.31.
            Slab_ShearAreaVolume = Math.PI * (S.H - S.RStop(0).C) * S.Rv.Ast '' Circumference x stirtrup area
        End If

    End Function
End Module
