' Turns the per-slice results of a critical slope surface into tables and provides the geometry
' helpers behind the stability sums. PrintSlopeSliceResults and GenerateSlopeSliceTable read the
' same SlopeSurface arrays over the node range nn1..nn2 into a string grid. In that grid the first
' index is the quantity and the second is the slice, with column 0 holding the label and column 1
' the unit. The first routine draws the grid on a print page; the second hands it back through
' TableS. Reset_SliceDimensions clears and resizes every array, so it has to come before they are
' filled. The shear and moment functions resolve a force into friction shear along a slice base
' and take moments about a rotation centre.
Imports System.Math

Partial Module MOD_SlopeStabl


    ''' <summary>
    ''' Draws a header line, then one 45-wide column per quantity, with the grid's rows laid
    ''' sideways: each quantity becomes a page column and each slice a 15-high cell going down. At
    ''' most 51 slices fit; when the range is longer, nn2 is lowered to the last node printed so the
    ''' caller can continue from there.
    ''' </summary>
    Function PrintSlopeSliceResults(ByRef SL As SlopeSurface, ByRef SLP As SlopePoint, ByVal MyN As Integer, ByRef nn1 As Integer, ByRef nn2 As Integer, ByRef MyREP As PrintReport, ByVal MyXo As Integer, ByVal MyYo As Integer, ByRef ev As System.Drawing.Printing.PrintPageEventArgs, ByRef DS As DesignSection) As Integer
        Dim TYPICALROWS As Integer = 15
        Dim MAXCOLS As Integer
        Dim ColUNITS As Integer = 14
        Dim Nslices As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim ROWHEIGHT As Single
        Dim RowPOS As Single
        Dim CellPOS As Single
        Dim ColWidth As Single
        Dim ColPos As Single
        Dim yo As Double = MyYo
        Dim xo As Double = MyXo
        Dim H As Integer

        Dim cellFONT As New System.Drawing.Font("Arial", ColUNITS, Drawing.FontStyle.Bold)
        Dim Pen As New System.Drawing.Pen(Drawing.Color.Black)
        Dim myBRUSH As New System.Drawing.SolidBrush(Drawing.Color.Black)
        Dim MyHEADER As String

        ' Capped at 16, but only rows 1 to 15 are filled here, because this printed version has no
        ' Nr row.
        TYPICALROWS = Math.Min(TYPICALROWS, 16)
        ' Sizes the grid for every slice of the surface plus the label and unit columns, not just
        ' for nn1..nn2.
        MAXCOLS = SL.Wn.GetUpperBound(0) + 2
        Dim MyS(TYPICALROWS, MAXCOLS) As String
        Dim h1 As Integer
        Dim nCOLS As Integer
        Dim ColWIDTHS(TYPICALROWS) As Integer

        MyS(1, 0) = "Node" : MyS(2, 0) = "x1" : MyS(3, 0) = "ys1" : MyS(4, 0) = "yt1" : MyS(5, 0) = "an" : MyS(6, 0) = "Fr" : MyS(7, 0) = "c" _
           : MyS(8, 0) = "Wn" : MyS(9, 0) = "ubF" : MyS(10, 0) = "utF" : MyS(11, 0) = "tr" : MyS(12, 0) = "TnL" _
           : MyS(13, 0) = "TnR" : MyS(14, 0) = "PnL" : MyS(15, 0) = "PnR"

        MyS(1, 1) = " # " : MyS(5, 1) = "deg" : MyS(6, 1) = "deg"
        ' Only unit systems 1 and 2 set units for rows 2 to 4 and 7 to 15; any other value leaves
        ' them blank, and they later print as "N/CC".
        Select Case DS.MyInfo.UnitSystem
            Case 1
                For i = 2 To 4
                    MyS(i, 1) = "ft"
                Next
                MyS(7, 1) = "ksf"
                For i = 8 To 15
                    MyS(i, 1) = "k/ft"
                Next
            Case 2
                For i = 2 To 4
                    MyS(i, 1) = "m"
                Next
                MyS(7, 1) = "kPA"
                For i = 8 To 15
                    MyS(i, 1) = "kN/m"
                Next
        End Select

        ' k starts at the Integer default of 0 and counts printed slices, while j is the grid
        ' column, two ahead of the slice count because of the label and unit columns.
        j = 2
        For i = nn1 To nn2
            k += 1
            MyS(1, j) = i
            MyS(2, j) = Math.Round(SL.xs(i), 1)
            MyS(3, j) = Math.Round(SL.ys(i), 1)
            MyS(4, j) = Math.Round(SL.ytL(i), 1)
            ' an is converted from radians to degrees for display; fra is shown as stored.
            MyS(5, j) = Math.Round(SL.an(i) * 180 / Math.PI, 1)
            MyS(6, j) = Math.Round(SL.fra(i), 1)
            MyS(7, j) = Math.Round(SL.ca(i), 2)
            MyS(8, j) = Math.Round(SL.Wn(i), 1)
            MyS(9, j) = Math.Round(SL.UbF(i), 1)
            MyS(10, j) = Math.Round(SL.UtF(i), 1)
            MyS(11, j) = Math.Round(SL.Tr(i), 1)
            MyS(12, j) = Math.Round(SL.Tn(i), 1)
            ' The left and right interslice values come from nodes i and i+1, so Tn and Pn need
            ' one more entry than the last node printed.
            MyS(13, j) = Math.Round(SL.Tn(i + 1), 1)
            MyS(14, j) = Math.Round(SL.Pn(i), 1)
            MyS(15, j) = Math.Round(SL.Pn(i + 1), 1)
            j = j + 1
            ' After the 51st slice, nn2 is written back through ByRef; for example, with nn1 = 10
            ' the loop stops at node 60.
            If (k = 51) Then
                nn2 = i
                Exit For
            End If
        Next

        ColWIDTHS(1) = 45
        For i = 2 To TYPICALROWS
            ColWIDTHS(i) = 45
        Next
        ' The last filled column is k + 1, so Nslices doubles as the upper column index, for
        ' example 52 for 51 slices.
        Nslices = 1 + k : Nslices = Math.Min(Nslices, 52)
        cellFONT.Dispose()
        cellFONT = New Font("Times New Roman", 12, FontStyle.Underline)
        MyHEADER = "Stage " & MyN & ": Slope Stability Critical Slice Results, " & "Rotation Point x= " & Math.Round(SLP.X, 2) & " y= " & Math.Round(SLP.Y, 2) & " FS= " & Math.Round(SLP.FSrot, 2)
        ev.Graphics.DrawString(MyHEADER, cellFONT, myBRUSH, xo, yo)
        yo += 25
        ' Any empty cell, including blank units or labels, becomes "N/CC" so that later calls to
        ' Length and DrawString see text.
        For i = 1 To TYPICALROWS
            nCOLS = Nslices
            j = 0
            While (j <= nCOLS)
                If (MyS(i, j) = "") Then MyS(i, j) = "N/CC"
                j = j + 1
            End While
        Next

        ' ColWIDTHS(0) is zero so that the first column starts at xo and each later one advances
        ' by the width of the column before it.
        ColPos = xo
        H = xo
        ColWIDTHS(0) = 0
        For i = 1 To TYPICALROWS
            ColWidth = ColWIDTHS(i)
            ROWHEIGHT = 40.0F
            H = H + ColWIDTHS(i - 1)
            ColPos = H
            RowPOS = yo
            ev.Graphics.DrawRectangle(Pen, ColPos, RowPOS, ColWidth, ROWHEIGHT)
            cellFONT.Dispose()
            cellFONT = New Font("Times New Roman", 8, FontStyle.Italic)
            ' Approximate centring: the text is shifted left 2.5 units per character. "Node" in a
            ' 45-wide column starts 22.5 - 10 = 12.5 from the column edge, stored in the Integer
            ' h1.
            h1 = ColPos + ColWidth / 2 - (MyS(i, 0).Length) * 2.5
            ev.Graphics.DrawString(MyS(i, 0), cellFONT, myBRUSH, h1, yo + 10)
            cellFONT.Dispose()
            cellFONT = New Font("Times New Roman", 8, FontStyle.Regular)
            h1 = ColPos + ColWidth / 2 - (MyS(i, 1).Length) * 2.5
            ev.Graphics.DrawString(MyS(i, 1), cellFONT, myBRUSH, h1, yo + 25)
            cellFONT.Dispose()
            cellFONT = New Font("Times New Roman", 6, FontStyle.Regular)
            For j = 2 To Nslices
                ' Data cells start below the 40-high header cell. Column j = 2 sits at RowPOS +
                ' 40, and each following slice sits 15 lower.
                CellPOS = RowPOS + ROWHEIGHT + 15 * (j - 2)
                ev.Graphics.DrawRectangle(Pen, ColPos, CellPOS, ColWidth, 15.0F)
                h1 = ColPos + ColWidth / 2 - (MyS(i, j).Length) * 3
                ev.Graphics.DrawString(MyS(i, j), cellFONT, myBRUSH, h1, CellPOS + 2)
            Next
        Next
        cellFONT.Dispose() : Pen.Dispose() : myBRUSH.Dispose()
        ' Reports the space used as 40 plus 20 per column index, for example 40 + 20 * 52 = 1080
        ' for a full page of 51 slices.
        Return ROWHEIGHT + 20 * Nslices
    End Function


    ''' <summary>
    ''' Fills the same grid as the print routine, with an extra Nr row at 12, so it spans rows 1 to
    ''' 16. It sets no page limit and does not change nn1 or nn2. The table is delivered through
    ''' TableS.
    ''' </summary>
    Function GenerateSlopeSliceTable(ByRef TableS As String(,), ByRef SL As SlopeSurface, ByRef SLP As SlopePoint, ByVal MyN As Integer,
                                     ByRef nn1 As Integer, ByRef nn2 As Integer, ByRef DS As DesignSection) As Integer
        Dim TYPICALROWS As Integer = 16
        Dim MAXCOLS As Integer
        Dim nCOLS As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        TYPICALROWS = Math.Min(TYPICALROWS, 16)
        ' One column per slice in range, plus two. With nn1 = 3 and nn2 = 7 (and enough slices on
        ' the surface), MAXCOLS = 4 + 2 = 6, and the slices fill columns 2 to 6.
        MAXCOLS = Math.Min(SL.Wn.GetUpperBound(0), nn2 - nn1) + 2
        ReDim TableS(TYPICALROWS, MAXCOLS)

        TableS(1, 0) = "Node" : TableS(2, 0) = "x1" : TableS(3, 0) = "ys1" : TableS(4, 0) = "yt1" : TableS(5, 0) = "an" : TableS(6, 0) = "Fr" : TableS(7, 0) = "c" _
           : TableS(8, 0) = "Wn" : TableS(9, 0) = "ubF" : TableS(10, 0) = "utF" : TableS(11, 0) = "tr" : TableS(12, 0) = "Nr" : TableS(13, 0) = "TnL" _
           : TableS(14, 0) = "TnR" : TableS(15, 0) = "PnL" : TableS(16, 0) = "PnR"

        TableS(1, 1) = " # " : TableS(5, 1) = "deg" : TableS(6, 1) = "deg"
        Select Case DS.MyInfo.UnitSystem
            Case 1
                For i = 2 To 4
                    TableS(i, 1) = "ft"
                Next
                TableS(7, 1) = "ksf"
                For i = 8 To 16
                    TableS(i, 1) = "k/ft"
                Next
            Case 2
                For i = 2 To 4
                    TableS(i, 1) = "m"
                Next
                TableS(7, 1) = "kPA"
                For i = 8 To 16
                    TableS(i, 1) = "kN/m"
                Next
        End Select

        j = 2
        For i = nn1 To nn2
            k += 1
            TableS(1, j) = i
            TableS(2, j) = Math.Round(SL.xs(i), 1)
            TableS(3, j) = Math.Round(SL.ys(i), 1)
            TableS(4, j) = Math.Round(SL.ytL(i), 1)
            TableS(5, j) = Math.Round(SL.an(i) * 180 / Math.PI, 1)
            TableS(6, j) = Math.Round(SL.fra(i), 1)
            TableS(7, j) = Math.Round(SL.ca(i), 2)
            TableS(8, j) = Math.Round(SL.Wn(i), 1)
            TableS(9, j) = Math.Round(SL.UbF(i), 1)
            TableS(10, j) = Math.Round(SL.UtF(i), 1)
            TableS(11, j) = Math.Round(SL.Tr(i), 1)
            TableS(12, j) = Math.Round(SL.Nr(i), 1)
            TableS(13, j) = Math.Round(SL.Tn(i), 1)
            TableS(14, j) = Math.Round(SL.Tn(i + 1), 1)
            TableS(15, j) = Math.Round(SL.Pn(i), 1)
            TableS(16, j) = Math.Round(SL.Pn(i + 1), 1)
            j = j + 1
        Next

        ' Blank cells, including the units left empty by an unknown unit system, are set to "N/CC"
        ' across every column up to MAXCOLS.
        For i = 1 To TYPICALROWS
            nCOLS = MAXCOLS
            j = 0
            While (j <= nCOLS)
                If (TableS(i, j) = "") Then TableS(i, j) = "N/CC"
                j = j + 1
            End While
        Next
    End Function

    ''' <summary>
    ''' ReDim without Preserve discards the old values. Node-based arrays, including Pn and Tn,
    ''' which the tables read at i+1, are sized by n1, and per-slice arrays are sized by n.
    ''' </summary>
    Sub Reset_SliceDimensions(ByRef S As SlopeSurface, n1 As Integer, ByVal n As Integer)
        ReDim S.c(n1), S.fr(n1), S.xt(n1), S.ytL(n1), S.ytR(n1), S.r(n1), S.ub(n1), S.ut(n1), S.st(n1)
        ReDim S.sve(n1), S.Pn(n1), S.Tn(n1)
        ReDim S.ca(n), S.fra(n), S.rs(n), S.an(n), S.Tr(n), S.TrSupU(n), S.Nr(n), S.Ln(n), S.Wn(n)
        ReDim S.PySUP(n), S.PxSUP(n)
        ReDim S.UbF(n), S.UtF(n), S.UlF(n), S.UlR(n), S.DT(n), S.DP(n)
        ReDim S.Qy(n), S.Qx(n)
    End Sub
    ''' <summary>
    ''' Each slice lies between surface points i and i+1, so rs gets one entry per pair. Its radius
    ''' is the distance from the slice midpoint to the centre (xc, Yc).
    ''' </summary>
    Sub Set_SliceRadii(ByRef S As SlopeSurface, ByRef xc As Double, ByRef Yc As Double)
        Dim i As Integer
        Dim x As Double, y As Double
        For i = 0 To S.xs.GetUpperBound(0) - 1
            x = (S.xs(i) + S.xs(i + 1)) / 2
            y = (S.ys(i) + S.ys(i + 1)) / 2
            ' Example: points (0,0) and (2,2) with the centre at (1,5) give the midpoint (1,1) and
            ' a radius of 4.
            S.rs(i) = Math.Sqrt((x - xc) ^ 2 + (y - Yc) ^ 2)
        Next
    End Sub


    ''' <summary>
    ''' Friction shear from force F at angle THETA, acting along the slice base at angle angleSlice
    ''' through (X, Y), expressed as a moment about (Xc, Yc). Any exception gives 0.
    ''' </summary>
    Function Moment_ForceShearAtSlice(ByRef F As Double, ByRef THETA As Double, ByRef X As Double, ByRef Y As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef angleSlice As Double, ByRef FR As Double)
        Dim MOMENT As Double = 0
        Dim ANGLEr1 As Double
        Dim TL As Double

        Try
            ' angleSlice - π/2 is the direction perpendicular to the base, so the cosine takes the
            ' part of F pressing across the base. For a flat base with F pointing straight down
            ' (THETA = -π/2), ANGLEr1 = 0 and the full F counts.
            ANGLEr1 = (angleSlice - (Math.PI / 2)) - THETA
            ' The normal part times tan(FR) gives the friction shear; FR is in radians because
            ' Math.Tan is used.
            TL = F * Math.Cos(ANGLEr1) * Math.Tan(FR)
            MOMENT = Moment_ForceAboutPoint(TL, angleSlice, X, Y, Xc, Yc)
        Catch ex As Exception
            MOMENT = 0
        End Try

        Return MOMENT
    End Function

    ''' <summary>
    ''' Same resolution as Moment_ForceShearAtSlice, but it returns the shear force itself rather
    ''' than its moment.
    ''' </summary>
    Function ForceShearAtSlice_DueToF(ByRef F As Double, ByRef THETA As Double, ByRef X As Double, ByRef Y As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef angleSlice As Double, ByRef FR As Double)
        Dim MOMENT As Double = 0
        Dim ANGLEr1 As Double
        Dim TL As Double

        Try
            ANGLEr1 = (angleSlice - (Math.PI / 2)) - THETA
            TL = F * Math.Cos(ANGLEr1) * Math.Tan(FR)
            MOMENT = TL

        Catch ex As Exception
            MOMENT = 0
        End Try

        Return MOMENT
    End Function
    'calculates moment about point xc,yc form a force F acting at ff applied at X,Y

    Function Moment_ForceAboutPoint(ByRef F As Double, ByRef Fangle As Double, ByRef Xf As Double, ByRef Yf As Double, ByRef Xc As Double, ByRef Yc As Double) As Double
        Dim MOMENT As Double
        Dim Fy As Double
        Dim Fx As Double
        Dim Y As Double, X As Double

        Try
            Fx = F * Math.Cos(Fangle)
            Fy = F * Math.Sin(Fangle)


            ' The lever arm runs from the force point to the centre. Fx * Y - Fy * X then equals
            ' the 2D cross product of (Xf - Xc, Yf - Yc) with the force, so counter-clockwise is
            ' positive.
            X = Xc - Xf
            Y = Yc - Yf   'distance to point

            ' Example: F = 10 at angle 0 applied at (0,0), with the centre at (0,1), gives Y = 1
            ' and a moment of +10. If an exception occurs, the unassigned result is returned as 0.
            MOMENT = (Fx * Y - Fy * X)
            Moment_ForceAboutPoint = MOMENT
        Catch ex As Exception

        End Try
    End Function


End Module
