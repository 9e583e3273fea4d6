' Holds one floor slab of a building model: its outline points, per-side beam, wall and support
' data, and per-stage loads, window values and activity flags. The arrays come in three shapes,
' all sized together by Redim_ForStages: per stage (upper bound nST), per side (upper bound
' nSIDES), and two-dimensional side-by-stage matrices. Copy, CopyStage and the text reader all
' depend on that sizing having run first. ToString and String_ToBuildingFLoor are a matched pair
' that write and read a delimited text record in the same field order. WriteToXML emits the data
' as XML, ModifyUnits rescales values in place, and the two Draw methods paint the slab as a
' filled rectangle in a 2D elevation.
Imports System.IO
Imports System.Xml
Imports HelixPile.MODgraphs
Partial Module MOD_Buildings
    Partial Public Class Floor
        Public name As String
        Public Level_N As Integer
        Public n As Integer ' Number of columns
        ''' <summary>
        ''' The upper bound of X is what Copy and ModifyUnits take as the last side index, so X must
        ''' be sized alongside the other side arrays.
        ''' </summary>
        Public X() As Double 'n columns
        Public Y() As Double 'n columns

        Public Z As Double
        Public T As Double
        'INDIVIDUAL COLUMN WEIGHTS
        '...each element represent a side between two columns
        'it is used to account for the beam self weights 
        'has at each side
        Public HasBeam(,) As Boolean
        ''' <summary>
        ''' Indexed (side, stage), like HasBeam, as Redim_ForStages sizes it.
        ''' </summary>
        Public HasWall(,) As Boolean
        ''' <summary>
        ''' BeamIndex, WallIndex and the Sup_ColIndex arrays hold one entry per side and have no
        ''' stage dimension.
        ''' </summary>
        Public BeamIndex() As Integer
        Public WallIndex() As Integer
        'Sup_ means that the columns or walls on top are supporting the slab
        Public IsSupportedOnWall(,) As Boolean
        'In case of T wall, one element of the floor may be supported on many walll
        Public Sup_WallIndex(,) As Integer
        ''' <summary>
        ''' Indexed (side, stage), so a support can change from one stage to the next.
        ''' </summary>
        Public IsSupportedOnCol(,) As Boolean
        Public Sup_ColIndexI() As Integer
        Public Sup_ColIndexJ() As Integer
        Public Sup_ColIndexK() As Integer

        Public IsSupportedOnFooting() As Boolean
        'the loads
        Public LL() As Double 'n loads for each stage
        Public DL() As Double 'n loads for each stage
        'WINDOWS DIMENSIONS
        'W a single element of the array correspond to a side between two columns
        Public W() As Double
        Public WLL() As Double
        Public WDL() As Double 'windows

        'Only for chemical plant
        Public Type As Integer ' 1 - RC, 2 - STEEL, 3 -  GRATING
        ''' <summary>
        ''' Copy, ToString and ModifyUnits take the last stage index from the upper bound of
        ''' IsActive, and the Draw methods use it to skip stages where the floor is absent.
        ''' </summary>
        Public IsActive() As Boolean
        ''' <summary>
        ''' Neither constructor allocates arrays, so Redim_ForStages must run before any array
        ''' member is used, either directly or through Copy or String_ToBuildingFLoor.
        ''' </summary>
        Public Sub New()

        End Sub
        Public Sub New(ByVal nST)

        End Sub
        Public Sub Copy(ByRef F2 As Floor)
            Copy(Me, F2)
        End Sub
        Public Sub Copy(ByRef F1 As Floor, ByRef F2 As Floor)
            Dim i, j As Integer
            ' nST and nSIDES are upper bounds, not counts, taken from F1.IsActive and F1.X, so F1
            ' must already be sized.
            Dim nST = F1.IsActive.GetUpperBound(0)
            Dim nSIDES = F1.X.GetUpperBound(0)

            ' F2 is reshaped to F1's bounds first; after that every index below is overwritten, so
            ' F2 keeps no stale entries from its earlier shape.
            F2.Redim_ForStages(nST, nSIDES)
            ' Redim_ForStages does not size Sup_WallIndex, so F1's array (when it has one) is cloned whole.
            If F1.Sup_WallIndex IsNot Nothing Then F2.Sup_WallIndex = CType(F1.Sup_WallIndex.Clone(), Integer(,))

            F2.Level_N = F1.Level_N

            F2.n = F1.n
            F2.name = F1.name
            F2.T = F1.T
            F2.Type = F1.Type
            F2.Z = F1.Z

            
            ' The outer loop copies per-stage scalars, and the inner loop copies that stage's
            ' column of each side-by-stage matrix.
            For i = 0 To nST
                F2.DL(i) = F1.DL(i)
                F2.IsActive(i) = F1.IsActive(i)
                F2.LL(i) = F1.LL(i)
                F2.W(i) = F1.W(i)
                F2.WDL(i) = F1.WDL(i)
                F2.WLL(i) = F1.WLL(i)
                For j = 0 To nSIDES
                    F2.HasBeam(j, i) = F1.HasBeam(j, i)
                    F2.HasWall(j, i) = F1.HasWall(j, i)
                    F2.IsSupportedOnCol(j, i) = F1.IsSupportedOnCol(j, i)
                    F2.IsSupportedOnWall(j, i) = F1.IsSupportedOnWall(j, i)
                    
                Next j
            Next i

            ' Side-only arrays do not depend on stage, so they are copied once, outside the stage
            ' loop.
            For j = 0 To nSIDES
                F2.BeamIndex(j) = F1.BeamIndex(j)
                F2.IsSupportedOnFooting(j) = F1.IsSupportedOnFooting(j)
                F2.Sup_ColIndexI(j) = F1.Sup_ColIndexI(j)
                F2.Sup_ColIndexJ(j) = F1.Sup_ColIndexJ(j)
                F2.Sup_ColIndexK(j) = F1.Sup_ColIndexK(j)
                F2.WallIndex(j) = F1.WallIndex(j)
                F2.X(j) = F1.X(j)
                F2.Y(j) = F1.Y(j)
            Next j

        End Sub
        ''' <summary>
        ''' Duplicates stage N1 into stage N2 of this same floor. For example, CopyStage(0, 3) gives
        ''' stage 3 the loads, window values, activity and side flags of stage 0. Side-only arrays
        ''' such as X, Y and the index arrays are left alone because they have no stage dimension.
        ''' </summary>
        Public Sub CopyStage(ByRef N1 As Integer, ByRef N2 As Integer)
            DL(N2) = DL(N1)
            LL(N2) = LL(N1)
            ' The side count comes from the first dimension of HasBeam.
            Dim nSIDES = HasBeam.GetUpperBound(0)
            W(N2) = W(N1)
            WDL(N2) = WDL(N1)
            WLL(N2) = WLL(N1)
            IsActive(N2) = IsActive(N1)

            Dim j As Integer
            For j = 0 To nSIDES
                HasBeam(j, N2) = HasBeam(j, N1)
                HasWall(j, N2) = HasWall(j, N1)
                IsSupportedOnCol(j, N2) = IsSupportedOnCol(j, N1)
                IsSupportedOnWall(j, N2) = IsSupportedOnWall(j, N1)

            Next j
        End Sub
        ''' <summary>
        ''' Both arguments are upper bounds: nST = 2 and nSIDES = 3 give three stages, four sides
        ''' and 4 x 3 matrices. Preserve keeps values in the overlapping range, and new slots start
        ''' at 0 or False. Once a two-dimensional array exists, ReDim Preserve may change only its
        ''' last (stage) dimension, and a different nSIDES makes it throw. The side count is
        ''' therefore fixed after the first call.
        ''' </summary>
        Public Sub Redim_ForStages(ByRef nST As Integer, ByRef nSIDES As Integer)
            ReDim Preserve IsActive(nST)
            ReDim Preserve DL(nST)
            ReDim Preserve HasBeam(nSIDES, nST)
            ReDim Preserve HasWall(nSIDES, nST)

            ReDim Preserve BeamIndex(nSIDES)
            ReDim Preserve WallIndex(nSIDES)
            ReDim Preserve Sup_ColIndexI(nSIDES)
            ReDim Preserve Sup_ColIndexJ(nSIDES)
            ReDim Preserve Sup_ColIndexK(nSIDES)

            ReDim Preserve IsSupportedOnCol(nSIDES, nST)
            ReDim Preserve IsSupportedOnWall(nSIDES, nST)

            ReDim Preserve IsSupportedOnFooting(nSIDES)

            ReDim Preserve LL(nST)
            ReDim Preserve W(nST)
            ReDim Preserve WLL(nST)
            ReDim Preserve WDL(nST)
            ReDim Preserve X(nSIDES)
            ReDim Preserve Y(nSIDES)

        End Sub
        Public Sub ToString(ByRef e As String, ByRef DIVS As String)
            '--------------------
            Dim s As String
            s = Me.name
            ' An empty name is written as a single space, so it reads back as " " rather than "".
            If s = "" Then s = " "
            e = e & s & vbCrLf
            e = e & Level_N & DIVS
            e = e & Me.n & DIVS
            e = e & T & DIVS


            e = e & Type & DIVS
            e = e & Z & vbCrLf

            Dim nST, n As Integer
            nST = Me.IsActive.GetUpperBound(0)

            ' The side bound comes from Sup_ColIndexI, which has the same bound as X when both
            ' were sized by Redim_ForStages.
            n = Me.Sup_ColIndexI.GetUpperBound(0)
            e = e & CStr(nST) & DIVS & CStr(n) & vbCrLf

            Dim i, j As Integer
            ' Each stage line holds DL, IsActive, LL and W in that order; WLL and WDL are not part
            ' of the text record.
            For i = 0 To nST
                e = e & DL(i) & DIVS
                e = e & IsActive(i) & DIVS
                e = e & LL(i) & DIVS
                e = e & W(i) & vbCrLf
            Next i

            For i = 0 To n
                e = e & BeamIndex(i) & DIVS
                e = e & IsSupportedOnFooting(i) & DIVS
                e = e & Sup_ColIndexI(i) & DIVS
                e = e & Sup_ColIndexJ(i) & DIVS
                e = e & Sup_ColIndexK(i) & DIVS
                e = e & WallIndex(i) & DIVS
                e = e & X(i) & DIVS
                e = e & Y(i) & vbCrLf
            Next i

            ' Side is the outer loop and stage the inner loop; String_ToBuildingFLoor reads the
            ' matrix in this same order.
            For j = 0 To n
                For i = 0 To nST

                    e = e & HasBeam(j, i) & DIVS
                    e = e & HasWall(j, i) & DIVS
                    e = e & IsSupportedOnCol(j, i) & DIVS
                    e = e & IsSupportedOnWall(j, i) & vbCrLf
                Next i
            Next j

        End Sub

        ''' <summary>
        ''' Reads a ToString record starting at position n of e and leaves n just past it, so
        ''' several floors can be read one after another. Each field ends at the next DIVS or
        ''' vbCrLf, and n then moves on by the field length plus 1 for DIVS or plus 2 for vbCrLf.
        ''' DIVS must therefore be one character. Example: e = "Slab" &amp; vbCrLf &amp; "2..." with
        ''' n = 0 gives p1 = 4, s1 = "Slab" and n = 6.
        ''' </summary>
        Public Sub String_ToBuildingFLoor(ByRef e As String, ByRef n As Integer, ByRef DIVS As String)
            '-----------------
            Dim s1 As String
            Dim p1 As Integer


            ' The name ends only at vbCrLf, so it may contain DIVS but not a line break. If a
            ' delimiter is missing, IndexOf returns -1 and Substring throws.
            p1 = e.IndexOf(vbCrLf, n)
            s1 = e.Substring(n, p1 - n)
            Me.name = s1
            n = n + s1.Length + 2

            p1 = e.IndexOf(DIVS, n)
            s1 = e.Substring(n, p1 - n)
            Me.Level_N = CInt(s1)
            n = n + s1.Length + 1

            p1 = e.IndexOf(DIVS, n)
            s1 = e.Substring(n, p1 - n)
            Me.n = CInt(s1)
            n = n + s1.Length + 1

            p1 = e.IndexOf(DIVS, n)
            s1 = e.Substring(n, p1 - n)
            T = CDbl(s1)
            n = n + s1.Length + 1

            p1 = e.IndexOf(DIVS, n)
            s1 = e.Substring(n, p1 - n)
            Me.Type = CInt(s1)
            n = n + s1.Length + 1

            p1 = e.IndexOf(vbCrLf, n)
            s1 = e.Substring(n, p1 - n)
            Z = CDbl(s1)
            n = n + s1.Length + 2

            Dim nST, nSIDES As Integer

            ' The stage bound comes before the side bound, matching the header line ToString
            ' writes.
            p1 = e.IndexOf(DIVS, n)
            s1 = e.Substring(n, p1 - n)
            nST = CInt(s1)
            n = n + s1.Length + 1

            p1 = e.IndexOf(vbCrLf, n)
            s1 = e.Substring(n, p1 - n)
            nSIDES = CInt(s1)
            n = n + s1.Length + 2
            'Now that the number of stages is known, redim before reading them

            Redim_ForStages(nST, nSIDES)

            Dim i, j As Integer

            ' WLL and WDL are not read here, so they keep whatever values ReDim Preserve left in
            ' place.
            For i = 0 To nST
                p1 = e.IndexOf(DIVS, n)
                s1 = e.Substring(n, p1 - n)
                DL(i) = CDbl(s1)
                n = n + s1.Length + 1

                p1 = e.IndexOf(DIVS, n)
                s1 = e.Substring(n, p1 - n)
                ' CBool accepts the "True" and "False" text that ToString produced.
                IsActive(i) = CBool(s1)
                n = n + s1.Length + 1

                p1 = e.IndexOf(DIVS, n)
                s1 = e.Substring(n, p1 - n)
                LL(i) = CDbl(s1)
                n = n + s1.Length + 1

                p1 = e.IndexOf(vbCrLf, n)
                s1 = e.Substring(n, p1 - n)
                W(i) = CDbl(s1)
                n = n + s1.Length + 2

            Next i

            For j = 0 To nSIDES

                p1 = e.IndexOf(DIVS, n)
                s1 = e.Substring(n, p1 - n)
                BeamIndex(j) = CInt(s1)
                n = n + s1.Length + 1

                p1 = e.IndexOf(DIVS, n)
                s1 = e.Substring(n, p1 - n)
                IsSupportedOnFooting(j) = CBool(s1)
                n = n + s1.Length + 1

                p1 = e.IndexOf(DIVS, n)
                s1 = e.Substring(n, p1 - n)
                Sup_ColIndexI(j) = CInt(s1)
                n = n + s1.Length + 1

                p1 = e.IndexOf(DIVS, n)
                s1 = e.Substring(n, p1 - n)
                Sup_ColIndexJ(j) = CInt(s1)
                n = n + s1.Length + 1

                p1 = e.IndexOf(DIVS, n)
                s1 = e.Substring(n, p1 - n)
                Sup_ColIndexK(j) = CInt(s1)
                n = n + s1.Length + 1

                p1 = e.IndexOf(DIVS, n)
                s1 = e.Substring(n, p1 - n)
                WallIndex(j) = CInt(s1)
                n = n + s1.Length + 1

                p1 = e.IndexOf(DIVS, n)
                s1 = e.Substring(n, p1 - n)
                Me.X(j) = CDbl(s1)
                n = n + s1.Length + 1

                p1 = e.IndexOf(vbCrLf, n)
                s1 = e.Substring(n, p1 - n)
                Me.Y(j) = CDbl(s1)
                n = n + s1.Length + 2

            Next j
            'stream the matrix

            For j = 0 To nSIDES
                ' Stage is the inner loop, as in ToString; swapping the two loops would put flags
                ' into the wrong cells.
                For i = 0 To nST
                    p1 = e.IndexOf(DIVS, n)
                    s1 = e.Substring(n, p1 - n)
                    Me.HasBeam(j, i) = CBool(s1)
                    n = n + s1.Length + 1

                    p1 = e.IndexOf(DIVS, n)
                    s1 = e.Substring(n, p1 - n)
                    Me.HasWall(j, i) = CBool(s1)
                    n = n + s1.Length + 1

                    p1 = e.IndexOf(DIVS, n)
                    s1 = e.Substring(n, p1 - n)
                    Me.IsSupportedOnCol(j, i) = CBool(s1)
                    n = n + s1.Length + 1

                    p1 = e.IndexOf(vbCrLf, n)
                    s1 = e.Substring(n, p1 - n)
                    Me.IsSupportedOnWall(j, i) = CBool(s1)
                    n = n + s1.Length + 2

                Next i
            Next j

        End Sub

        ''' <summary>
        ''' Multiplies in place: DL and LL by U.S, W, WDL and WLL by U.F, and T, X, Y and Z by U.L.
        ''' Each call applies the factors again, so calling it twice scales twice. Example: with U.L
        ''' = 100, X(0) = 2.5 becomes 250.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            Dim i As Integer
            Dim nST As Integer = IsActive.GetUpperBound(0)
            Dim nSIDES As Integer

            For i = 0 To nST
                DL(i) = DL(i) * U.S
                LL(i) = LL(i) * U.S
                W(i) = W(i) * U.F
                WDL(i) = WDL(i) * U.F
                WLL(i) = WLL(i) * U.F
            Next i
            T = T * U.L

            nSIDES = X.GetUpperBound(0)
            For i = 0 To nSIDES
                X(i) = X(i) * U.L
                Y(i) = Y(i) * U.L
            Next i
            Z = Z * U.L

            ' Rounding happens only after all values are scaled, using U.rS, U.rF and U.rL digits;
            ' Math.Round sends exact midpoints to the even digit.
            If DoRound Then
                For i = 0 To nST
                    DL(i) = Math.Round(DL(i), U.rS)
                    LL(i) = Math.Round(LL(i), U.rS)
                    W(i) = Math.Round(W(i), U.rF)
                    WDL(i) = Math.Round(WDL(i), U.rF)
                    WLL(i) = Math.Round(WLL(i), U.rF)
                Next i
                T = Math.Round(T, U.rL)
                For i = 0 To nSIDES
                    X(i) = Math.Round(X(i), U.rL)
                    Y(i) = Math.Round(Y(i), U.rL)
                Next i
                Z = Math.Round(Z, U.rL)
            End If
        End Sub
       
        ''' <summary>
        ''' Draws the slab for stage MyN. Only points 0 and 1 of X set its horizontal extent, and
        ''' the rectangle runs from level Z down by thickness T.
        ''' </summary>
        Public Sub Draw_Floor2D(ByRef MyN As Integer, ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef SCLx As Double, ByRef SCLz As Double, ByRef Xo As Integer, ByRef Zo As Integer, ByRef DrawWithinLimits As Boolean)

            If Me.IsActive(MyN) = False Then Exit Sub

            If DrawWithinLimits Then
                ' The limit check looks only at Z, so the thickness may still reach below Ymin.
                If Me.Z > MyG.Ymax Or Z < MyG.Ymin Then Exit Sub
            End If

            Dim myPen As Drawing.Pen
            Dim myF As Drawing.Font
            myPen = New Pen(Drawing.Color.Black)

            myPen.Width = 1

            myF = New Drawing.Font("Arial", 8, Drawing.FontStyle.Regular)

            Dim SB As System.Drawing.SolidBrush

            SB = New System.Drawing.SolidBrush(System.Drawing.Color.LightGray)
            Dim XX As Integer
            Dim YY As Integer
            Dim ww As Integer
            Dim h As Integer

            ' Screen y grows downward, so the vertical axis is flipped from Ymax. Example: Ymax =
            ' 10, Z = 6, SCLz = 20 and Zo = 5 give YY = 85. T = 0.3 gives h = 6, so the rectangle
            ' covers 85 to 91. Double results are rounded when assigned to Integer.
            XX = Xo + (Math.Min(Me.X(0), Me.X(1)) - MyG.Xmin) * SCLx
            YY = Zo + (MyG.Ymax - Me.Z) * SCLz
            ww = Math.Abs(Me.X(1) - Me.X(0)) * SCLx
            h = Me.T * SCLz

            g.FillRectangle(SB, XX, YY, ww, h)
            g.DrawRectangle(myPen, XX, YY, ww, h)
            myPen.Dispose()
            myF.Dispose()
            SB.Dispose()

        End Sub
        ''' <summary>
        ''' Draws the slab where the floor outline, after rotation by THETAdeg about (xWall, yWall),
        ''' meets yWall. The vertical mapping is the same as in Draw_Floor2D.
        ''' </summary>
        Public Sub Draw_Floor2D_RotatedAxis(ByRef MyN As Integer, ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef SCLx As Double, ByRef SCLz As Double, ByRef Xo As Integer, ByRef Zo As Integer, ByRef DrawWithinLimits As Boolean,
                                    ByRef xWall As Double, ByRef yWall As Double, ByRef THETAdeg As Double)
            If Me.IsActive(MyN) = False Then Exit Sub

            If DrawWithinLimits Then
                If Me.Z > MyG.Ymax Or Z < MyG.Ymin Then Exit Sub
            End If

            Dim myPen As Drawing.Pen
            Dim myF As Drawing.Font
            Dim SB As System.Drawing.SolidBrush

            Dim XX As Integer
            Dim YY As Integer
            Dim ww As Integer
            Dim h As Integer
            Dim Xf() As Double
            Dim yf() As Double
            Dim xmin, xmax As Double
            Call Mod_Math.Array_Copy(X, Xf, -1)
            Call Mod_Math.Array_Copy(Y, yf, -1)
            ' The outline is cut to points 0 to 3 and closed by repeating point 0 at index 4,
            ' giving a five-point closed path.
            ReDim Preserve Xf(4)
            ReDim Preserve yf(4)

            Xf(4) = Xf(0)
            yf(4) = yf(0)

            ' Rotation is skipped when THETAdeg is 0.
            If THETAdeg <> 0 Then Call Mod_Math.TransformCoordinatesXref(Xf, yf, xWall, yWall, THETAdeg, False)
            ' Inter_ClosedPath_Y fills xmin and xmax from the closed path and yWall. When it
            ' returns False nothing is drawn, and this happens before any pen, font or brush is
            ' created.
            If Inter_ClosedPath_Y(Xf, yf, xmin, xmax, yWall) = False Then Exit Sub

            myPen = New Pen(Drawing.Color.Black)

            myPen.Width = 1

            myF = New Drawing.Font("Arial", 8, Drawing.FontStyle.Regular)

            SB = New System.Drawing.SolidBrush(System.Drawing.Color.LightGray)

            ' Horizontal extent comes from xmin and xmax rather than X(0) and X(1); the vertical
            ' placement matches Draw_Floor2D.
            XX = Xo + (Math.Min(xmin, xmax) - MyG.Xmin) * SCLx
            YY = Zo + (MyG.Ymax - Me.Z) * SCLz
            ww = Math.Abs(xmax - xmin) * SCLx
            h = Me.T * SCLz

            g.FillRectangle(SB, XX, YY, ww, h)
            g.DrawRectangle(myPen, XX, YY, ww, h)
            myPen.Dispose()
            myF.Dispose()
            SB.Dispose()

        End Sub
        ''' <summary>
        ''' Writes one element named GENNAME with an ID attribute and children in a fixed order.
        ''' Arrays go through helpers that take the element name and "array" as the item name.
        ''' Unlike the text record, this output includes Sup_WallIndex, WLL and WDL.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("name", name)
            wn.WriteElementString("Level_N", Level_N)
            wn.WriteElementString("n", n)
            wn.WriteElementString("Z", Z)
            wn.WriteElementString("T", T)
            WriteBoolean2ArrayToXML(wn, "HasBeam", HasBeam, "array")
            WriteBoolean2ArrayToXML(wn, "HasWall", HasWall, "array")
            WriteIntegerArrayToXML(wn, "BeamIndex", BeamIndex, "array")
            WriteIntegerArrayToXML(wn, "WallIndex", WallIndex, "array")
            WriteBoolean2ArrayToXML(wn, "IsSupportedOnWall", IsSupportedOnWall, "array")
            WriteInteger2ArrayToXML(wn, "Sup_WallIndex", Sup_WallIndex, "array")
            WriteBoolean2ArrayToXML(wn, "IsSupportedOnCol", IsSupportedOnCol, "array")
            WriteIntegerArrayToXML(wn, "Sup_ColIndexI", Sup_ColIndexI, "array")
            WriteIntegerArrayToXML(wn, "Sup_ColIndexJ", Sup_ColIndexJ, "array")
            WriteIntegerArrayToXML(wn, "Sup_ColIndexK", Sup_ColIndexK, "array")
            WriteBooleanArrayToXM(wn, "IsSupportedOnFooting", IsSupportedOnFooting, "array")
            WriteDoubleArrayToXM(wn, "LL", LL, "array")
            WriteDoubleArrayToXM(wn, "DL", DL, "array")
            WriteDoubleArrayToXM(wn, "W", W, "array")
            WriteDoubleArrayToXM(wn, "WLL", WLL, "array")
            WriteDoubleArrayToXM(wn, "WDL", WDL, "array")
            wn.WriteElementString("Type", Type)
            WriteBooleanArrayToXM(wn, "IsActive", IsActive, "array")
            WriteDoubleArrayToXM(wn, "X", X, "array")
            WriteDoubleArrayToXM(wn, "Y", Y, "array")
            wn.WriteEndElement()
        End Sub

    End Class

End Module
