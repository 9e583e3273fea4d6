' Writes building columns and beams to a delimited text form, reads them back, rescales them
' between unit systems and, for beams, draws a 2D elevation. Each writer and its matching reader
' must list the same fields in the same order. Fields on one line are separated by DIVS and lines
' end with vbCrLf. A shared ByRef cursor n moves past each token by its length plus 1 for DIVS or
' plus 2 for vbCrLf. Per-stage arrays are sized by Redim_ForStages before the reader fills them.
' The writer takes the stage count from the upper bound of IsActive, and section and material text
' are handled by module helpers in the same order on write and read.
Partial Module MOD_Buildings

    Partial Public Class BuildingColumn


        'NEW TO SUPPORT ELEVATED STRUCTURES

        Public Sub ToString(ByRef e As String, ByRef DIVS As String, ByRef MyVER As Double)
            'M9.000
            Dim N_ST As Integer = IsActive.GetUpperBound(0)
            ' A blank name is written as a single space, so the name line always holds a character
            ' and the reader loads " " rather than "".
            Dim s As String = Name
            If s = "" Then s = " "
            e &= s & vbCrLf
            ' The stage count is written twice, here and again before the stage rows; the reader
            ' uses this first copy to size arrays early and the second to drive the stage loop.
            e &= N_ST & vbCrLf
            '------new
            e &= Bot_ColIndexI & DIVS & Bot_ColIndexJ & DIVS & Bot_ColIndexK & vbCrLf
            e &= Top_ColIndexI & DIVS & Top_ColIndexJ & DIVS & Top_ColIndexK & vbCrLf

            '---------------CRITICAL TO MAKE SURE WHAT YOU ARE WRITING IS IN M! to avoid later confusion
            e &= W & DIVS & Xb & DIVS & Yb & DIVS & Zb & DIVS & Xt & DIVS & Yt & DIVS & Zt & vbCrLf
            ' Colour is stored as one ARGB integer; the reader turns it back into a colour with
            ' Color.FromArgb.
            e &= MyColor.ToArgb & vbCrLf
            ' Section text then material text follow the geometry; String_ToBuildingColumn parses
            ' them in this same order, so swapping them would misalign every later field.
            Section_ToString(Me.SEC, e, DIVS)
            ' Material_ToString returns its text instead of appending to e, so the result is
            ' appended on the next line.
            s = MOD_Materials.Material_ToString(Me.MAT, DIVS, MyVER)
            e &= s

            e &= N_ST & vbCrLf
            ' Each stage gets one line of six fields ending with Pt; for example N_ST = 1 writes
            ' two stage lines, for stages 0 and 1.
            For K As Integer = 0 To N_ST
                e &= IsActive(K) & DIVS
                e &= IsSupportedOnCol(K) & DIVS 'NEW VERSION!!!
                e &= IsSupportedOnFooting(K) & DIVS
                e &= IsSupportingCol(K) & DIVS
                e &= Pb(K) & DIVS
                e &= Pt(K) & vbCrLf
            Next
        End Sub
        ''' <summary>
        ''' Reads one column starting at cursor n and leaves n just past the last stage line, so the
        ''' caller can parse the next record from there. Each field's terminator must be present; if
        ''' IndexOf finds none it returns -1 and Substring raises an exception.
        ''' </summary>
        Public Sub String_ToBuildingColumn(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)

            Dim a As Integer = e.IndexOf(vbCrLf, n)
            Dim x As String = e.Substring(n, a - n)
            Name = x
            ' Adding 2 skips the CR and LF characters that end the name line.
            n += x.Length + 2
            a = e.IndexOf(vbCrLf, n)
            x = e.Substring(n, a - n)
            ' The string is converted to Integer implicitly, which depends on the project allowing
            ' implicit narrowing.
            Dim N_ST As Integer = x
            n += x.Length + 2

            ' Arrays are sized from the first stage count before any per-stage value is stored.
            Redim_ForStages(N_ST)


            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Bot_ColIndexI = x
            ' Adding 1 steps over the separator, so DIVS must be exactly one character for the
            ' cursor to stay aligned.
            n += x.Length + 1
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Bot_ColIndexJ = x
            n += x.Length + 1
            a = e.IndexOf(vbCrLf, n)
            x = e.Substring(n, a - n)
            Bot_ColIndexK = x
            n += x.Length + 2
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Top_ColIndexI = x
            n += x.Length + 1
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Top_ColIndexJ = x
            n += x.Length + 1
            a = e.IndexOf(vbCrLf, n)
            x = e.Substring(n, a - n)
            Top_ColIndexK = x
            n += x.Length + 2


            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            ' The width and the six end coordinates are read as Double in the order the writer
            ' emitted them: W, Xb, Yb, Zb, Xt, Yt, Zt.
            W = CDbl(x)
            n += x.Length + 1
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Xb = CDbl(x)
            n += x.Length + 1
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Yb = CDbl(x)
            n += x.Length + 1
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Zb = CDbl(x)
            n += x.Length + 1
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Xt = CDbl(x)
            n += x.Length + 1
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Yt = CDbl(x)
            n += x.Length + 1
            a = e.IndexOf(vbCrLf, n)
            x = e.Substring(n, a - n)
            Zt = CDbl(x)
            n += x.Length + 2


            a = e.IndexOf(vbCrLf, n)
            x = e.Substring(n, a - n)
            Dim Z As Integer = x
            ' The ARGB integer is turned back into a colour.
            MyColor = Drawing.Color.FromArgb(Z)
            n += x.Length + 2


            ' Both helpers receive n ByRef and move it past their own text, so the stage count
            ' that follows is read from the right place.
            String_ToBuildingSection(Me.SEC, e, n, DIVS)
            String_ToMaterial(Me.MAT, e, n, DIVS, MyVER)


            a = e.IndexOf(vbCrLf, n)
            x = e.Substring(n, a - n)
            ' This second stage count governs the loop below and the final array size.
            N_ST = CInt(x)
            n += x.Length + 2

            ' A negative count means no stages, so the stage rows are skipped and the arrays keep
            ' the size set earlier.
            If N_ST >= 0 Then
                Redim_ForStages(N_ST)
                For K As Integer = 0 To N_ST


                    a = e.IndexOf(DIVS, n)
                    x = e.Substring(n, a - n)
                    IsActive(K) = CBool(x)
                    n += x.Length + 1

                    a = e.IndexOf(DIVS, n)
                    x = e.Substring(n, a - n)
                    IsSupportedOnCol(K) = CBool(x)
                    n += x.Length + 1

                    a = e.IndexOf(DIVS, n)
                    x = e.Substring(n, a - n)
                    IsSupportedOnFooting(K) = CBool(x)
                    n += x.Length + 1
                    a = e.IndexOf(DIVS, n)
                    x = e.Substring(n, a - n)
                    IsSupportingCol(K) = CBool(x)
                    n += x.Length + 1
                    a = e.IndexOf(DIVS, n)
                    x = e.Substring(n, a - n)
                    Pb(K) = CDbl(x)
                    n += x.Length + 1
                    a = e.IndexOf(vbCrLf, n)
                    x = e.Substring(n, a - n)
                    Pt(K) = CDbl(x)
                    ' Pt ends the stage line, so the cursor skips 2 characters and lands at the
                    ' start of the next stage.
                    n += x.Length + 2
                Next
            End If

        End Sub
        ''' <summary>
        ''' Rescales the column in place. Forces, meaning Pb, Pt and W, are multiplied by U.F and
        ''' coordinates by U.L. For example, U.L = 1000 turns Xb = 2.5 into 2500. Material and
        ''' section are rescaled by their own helpers.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            ModifyUnits_STRMaterial(MAT, U, DoRound)
            For K As Integer = 0 To Pb.GetUpperBound(0)
                Pb(K) *= U.F
                Pt(K) *= U.F
            Next
            ModifyUnits_BuildingSection(Me.SEC, U, DoRound)

            W *= U.F


            Xb *= U.L
            Xt *= U.L
            Yb *= U.L
            Yt *= U.L
            Zb *= U.L
            Zt *= U.L


            ' Rounding is applied only on request, W to U.rF digits and coordinates to U.rL
            ' digits; Pb and Pt are scaled but not rounded here.
            If DoRound = True Then
                W = Math.Round(W, U.rF)
                Xb = Math.Round(Xb, U.rL)
                Yb = Math.Round(Yb, U.rL)
                Zb = Math.Round(Zb, U.rL)
                Xt = Math.Round(Xt, U.rL)
                Yt = Math.Round(Yt, U.rL)
                Zt = Math.Round(Zt, U.rL)
            End If


        End Sub

    End Class
    Partial Public Class BuildingBeam
        ''' <summary>
        ''' Holds one flag per stage; its upper bound is the stage count used by ToString and Copy.
        ''' </summary>
        Public IsActive() As Boolean
        Public SEC As Section
        Public MAT As StructuralMaterial

        ''' <summary>
        ''' End coordinates of the beam, scaled by U.L in ModifyUnits_BuildingBeam and used as X and
        ''' Z by the 2D drawing.
        ''' </summary>
        Public X1, Y1, Z1 As Double '1 = I, the left node
        Public X2, Y2, Z2 As Double '2 = J, the right node
        ''' <summary>
        ''' Holds one value per stage for each end; it is scaled with the force factor U.F.
        ''' </summary>
        Public R1z() As Double
        Public R2z() As Double
        Public W As Double
        Public Level_N As Integer
        ''' <summary>
        ''' The first index is the support item and the second is the stage, so only the stage
        ''' dimension can change under ReDim Preserve once filled.
        ''' </summary>
        Public SupportsItems(,) As Boolean 'nSupItem by nStages
        Public SupType() As Integer 'nNodes -> 1/Column, 2/Ramp, 3/foundationLeveL
        Public SupFL_I(,) As Integer 'nSupItem by nStages
        Public SupFL_J(,) As Integer 'nSupItem by nStages
        Public SupFL_K(,) As Integer 'nSupItem by nStages
        Public SupIndex(,) As Integer 'nSupItem by nStages
        Public IsSupportedOnCol() As Boolean
        ''' <summary>
        ''' Two I, J, K index triples are stored, one per end, and written and read as six
        ''' consecutive fields.
        ''' </summary>
        Public Sup_ColIndex1I As Integer
        Public Sup_ColIndex1J As Integer
        Public Sup_ColIndex1K As Integer
        Public Sup_ColIndex2I As Integer
        Public Sup_ColIndex2J As Integer
        Public Sup_ColIndex2K As Integer
        ''' <summary>
        ''' Unlike the column's per-stage array, this is a single flag for the whole beam.
        ''' </summary>
        Public IsSupportedOnFooting As Boolean

        ''' <summary>
        ''' Both constructors leave every array as Nothing; Redim_ForStages or String_ToBuildingBeam
        ''' must run before any per-stage element is used.
        ''' </summary>
        Public Sub New()

        End Sub
        Public Sub New(ByVal nST As Integer) 'constructor

        End Sub
        ''' <summary>
        ''' ReDim Preserve keeps existing values that fall within the new bounds. For the
        ''' two-dimensional arrays, the language lets Preserve change only the last, stage,
        ''' dimension once an array exists.
        ''' </summary>
        Public Sub Redim_ForStages(ByRef nST As Integer, ByRef nSupItems As Integer)
            ReDim Preserve Me.IsActive(nST)
            ReDim Preserve Me.IsSupportedOnCol(nST)
            ReDim Preserve Me.R1z(nST)
            ReDim Preserve Me.R2z(nST)


            ' A negative item count leaves SupType and all support arrays as they were, possibly
            ' Nothing.
            If nSupItems >= 0 Then
                ReDim Preserve Me.SupType(nSupItems)
                ReDim Preserve Me.SupportsItems(nSupItems, nST)
                ReDim Preserve Me.SupFL_I(nSupItems, nST)
                ReDim Preserve Me.SupFL_J(nSupItems, nST)
                ReDim Preserve Me.SupFL_K(nSupItems, nST)
                ReDim Preserve Me.SupIndex(nSupItems, nST)
            End If


        End Sub
        ''' <summary>
        ''' Copies this beam's fields into B2, resizing B2's arrays to this beam's stage and support
        ''' counts first. MAT and SEC are assigned as they stand rather than field by field.
        ''' </summary>
        Public Sub Copy(ByRef B2 As BuildingBeam)
            Dim ii As Integer
            Dim jj As Integer
            Dim NumOfStages As Integer
            Dim ex As Exception
            Try
                ' If IsActive has never been sized, reading its bound throws, and the stage count
                ' is treated as -1 so the stage loop is skipped.
                NumOfStages = Me.IsActive.GetUpperBound(0)
            Catch ex
                NumOfStages = -1
            End Try

            B2.IsSupportedOnFooting = Me.IsSupportedOnFooting
            B2.Level_N = Me.Level_N
            B2.MAT = Me.MAT
            B2.SEC = Me.SEC
            B2.Sup_ColIndex1I = Me.Sup_ColIndex1I
            B2.Sup_ColIndex1J = Me.Sup_ColIndex1J
            B2.Sup_ColIndex1K = Me.Sup_ColIndex1K
            B2.Sup_ColIndex2I = Me.Sup_ColIndex2I
            B2.Sup_ColIndex2J = Me.Sup_ColIndex2J
            B2.Sup_ColIndex2K = Me.Sup_ColIndex2K
            B2.W = Me.W
            B2.X1 = Me.X1
            B2.X2 = Me.X2
            B2.Y1 = Me.Y1
            B2.Y2 = Me.Y2
            B2.Z1 = Me.Z1
            B2.Z2 = Me.Z2

            ' The support count comes from SupType's bound, and B2 is resized with both counts
            ' before any element is copied.
            Dim N As Integer = Me.SupType.GetUpperBound(0)
            B2.Redim_ForStages(NumOfStages, N)


            If NumOfStages >= 0 Then
                For ii = 0 To NumOfStages 'do each stage below

                    B2.IsActive(ii) = Me.IsActive(ii)
                    B2.R1z(ii) = Me.R1z(ii)
                    B2.R2z(ii) = Me.R2z(ii)
                    B2.IsSupportedOnCol(ii) = Me.IsSupportedOnCol(ii)

                    For jj = 0 To N
                        B2.SupFL_I(jj, ii) = Me.SupFL_I(jj, ii)
                        B2.SupFL_J(jj, ii) = Me.SupFL_J(jj, ii)
                        B2.SupFL_K(jj, ii) = Me.SupFL_K(jj, ii)
                        B2.SupIndex(jj, ii) = Me.SupIndex(jj, ii)
                        B2.SupportsItems(jj, ii) = Me.SupportsItems(jj, ii)

                    Next jj
                Next ii
            End If

            ' SupType has one entry per support item, so it is copied once, outside the stage
            ' loop.
            For jj = 0 To N
                B2.SupType(jj) = Me.SupType(jj)
            Next jj

        End Sub
        ''' <summary>
        ''' Writes one beam. The first line holds Level_N, the footing flag, six column indices and
        ''' W; the second holds both end coordinates; then come the section, the material and a line
        ''' with the stage and support-item counts. Each stage line holds IsActive,
        ''' IsSupportedOnCol, R1z and R2z. With support items, the first item's six fields continue
        ''' that line, and each item ends with vbCrLf.
        ''' </summary>
        Public Sub ToString(ByRef e As String, ByRef DIVS As String, ByRef MyVER As Double)
            'M6.000, includes  supports
            Dim I As Integer
            Dim J As Integer

            e &= Me.Level_N & DIVS
            e &= Me.IsSupportedOnFooting & DIVS
            e &= Me.Sup_ColIndex1I & DIVS
            e &= Me.Sup_ColIndex1J & DIVS
            e &= Me.Sup_ColIndex1K & DIVS
            'new
            e &= Me.Sup_ColIndex2I & DIVS
            e &= Me.Sup_ColIndex2J & DIVS
            e &= Me.Sup_ColIndex2K & DIVS

            e &= Me.W & vbCrLf
            e &= Me.X1 & DIVS & Me.Y1 & DIVS & Me.Z1 & DIVS
            e &= Me.X2 & DIVS & Me.Y2 & DIVS & Me.Z2 & vbCrLf


            Section_ToString(Me.SEC, e, DIVS)
            Dim S As String = MOD_Materials.Material_ToString(Me.MAT, DIVS, MyVER)
            e &= S
            Dim N_ST As Integer = Me.IsActive.GetUpperBound(0)
            ' The item count is taken from SupFL_I, and SupType is indexed with the same J, so
            ' both must have the same number of items.
            Dim nSupItem As Integer = Me.SupFL_I.GetUpperBound(0)
            e &= N_ST & DIVS & nSupItem & vbCrLf
            For I = 0 To N_ST
                e &= Me.IsActive(I) & DIVS
                e &= Me.IsSupportedOnCol(I) & DIVS
                e &= Me.R1z(I) & DIVS
                e &= Me.R2z(I)

                ' R2z is followed by DIVS when items follow on the same line, and by vbCrLf
                ' otherwise; the reader makes the same choice.
                If nSupItem >= 0 Then
                    e &= DIVS
                    For J = 0 To nSupItem
                        e &= Me.SupFL_I(J, I) & DIVS
                        e &= Me.SupFL_J(J, I) & DIVS
                        e &= Me.SupFL_K(J, I) & DIVS
                        e &= Me.SupIndex(J, I) & DIVS
                        e &= Me.SupportsItems(J, I) & DIVS
                        e &= Me.SupType(J) & vbCrLf
                    Next J
                Else
                    e &= vbCrLf
                End If
            Next I
        End Sub
        ''' <summary>
        ''' Reads one beam from cursor n in exactly the layout ToString produces and leaves n after
        ''' the last stage line. Arrays are resized from the counts read, not from any earlier size.
        ''' </summary>
        Public Sub String_ToBuildingBeam(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)
            'M9.000, includes  supports

            Dim a As Integer = e.IndexOf(DIVS, n)
            Dim x As String = e.Substring(n, a - n)
            Me.Level_N = CInt(x)
            n += x.Length + 1
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Me.IsSupportedOnFooting = CBool(x)
            n += x.Length + 1
            'old
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Me.Sup_ColIndex1I = CInt(x)
            n += x.Length + 1
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Me.Sup_ColIndex1J = CInt(x)
            n += x.Length + 1
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Me.Sup_ColIndex1K = CInt(x)
            n += x.Length + 1
            'new
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Me.Sup_ColIndex2I = CInt(x)
            n += x.Length + 1
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Me.Sup_ColIndex2J = CInt(x)
            n += x.Length + 1
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Me.Sup_ColIndex2K = CInt(x)
            n += x.Length + 1


            a = e.IndexOf(vbCrLf, n)
            x = e.Substring(n, a - n)
            Me.W = CDbl(x)
            n += x.Length + 2
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Me.X1 = CDbl(x)
            n += x.Length + 1
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Me.Y1 = CDbl(x)
            n += x.Length + 1
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Me.Z1 = CDbl(x)
            n += x.Length + 1
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Me.X2 = CDbl(x)
            n += x.Length + 1
            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Me.Y2 = CDbl(x)
            n += x.Length + 1
            a = e.IndexOf(vbCrLf, n)
            x = e.Substring(n, a - n)
            Me.Z2 = CDbl(x)
            n += x.Length + 2


            String_ToBuildingSection(Me.SEC, e, n, DIVS)
            String_ToMaterial(Me.MAT, e, n, DIVS, MyVER)


            a = e.IndexOf(DIVS, n)
            x = e.Substring(n, a - n)
            Dim N_ST As Integer = CInt(x)
            n += x.Length + 1

            a = e.IndexOf(vbCrLf, n)
            x = e.Substring(n, a - n)
            Dim nSupItem As Integer = CInt(x)
            n += x.Length + 2


            ' Arrays are sized from the parsed counts before any per-stage element is stored.
            Me.Redim_ForStages(N_ST, nSupItem)

            Dim K As Integer
            Dim J As Integer
            For K = 0 To N_ST
                a = e.IndexOf(DIVS, n)
                x = e.Substring(n, a - n)
                Me.IsActive(K) = CBool(x)
                n += x.Length + 1

                a = e.IndexOf(DIVS, n)
                x = e.Substring(n, a - n)
                Me.IsSupportedOnCol(K) = CBool(x)
                n += x.Length + 1

                a = e.IndexOf(DIVS, n)
                x = e.Substring(n, a - n)
                Me.R1z(K) = CDbl(x)
                n += x.Length + 1

                ' Mirrors the writer: R2z ends with DIVS when support items follow on the same
                ' line, and with vbCrLf when there are none.
                If nSupItem >= 0 Then

                    a = e.IndexOf(DIVS, n)
                    x = e.Substring(n, a - n)
                    Me.R2z(K) = CDbl(x)
                    n += x.Length + 1
                    For J = 0 To nSupItem
                        a = e.IndexOf(DIVS, n)
                        x = e.Substring(n, a - n)
                        Me.SupFL_I(J, K) = CInt(x)
                        n += x.Length + 1
                        a = e.IndexOf(DIVS, n)
                        x = e.Substring(n, a - n)
                        Me.SupFL_J(J, K) = CInt(x)
                        n += x.Length + 1
                        a = e.IndexOf(DIVS, n)
                        x = e.Substring(n, a - n)
                        Me.SupFL_K(J, K) = CInt(x)
                        n += x.Length + 1
                        a = e.IndexOf(DIVS, n)
                        x = e.Substring(n, a - n)
                        Me.SupIndex(J, K) = CInt(x)
                        n += x.Length + 1
                        a = e.IndexOf(DIVS, n)
                        x = e.Substring(n, a - n)
                        Me.SupportsItems(J, K) = CBool(x)
                        n += x.Length + 1
                        a = e.IndexOf(vbCrLf, n)
                        x = e.Substring(n, a - n)
                        ' SupType is not per stage, so each stage overwrites it; the writer emits
                        ' the same value for every stage, so the last stage read leaves it
                        ' unchanged.
                        Me.SupType(J) = CInt(x)
                        n += x.Length + 2

                    Next J
                Else
                    a = e.IndexOf(vbCrLf, n)
                    x = e.Substring(n, a - n)
                    Me.R2z(K) = CDbl(x)
                    n += x.Length + 2
                End If
            Next K

        End Sub
        ''' <summary>
        ''' Rescales the beam in place: forces R1z, R2z and W by U.F and coordinates by U.L, with
        ''' section and material handled by their own helpers.
        ''' </summary>
        Public Sub ModifyUnits_BuildingBeam(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            ModifyUnits_BuildingSection(Me.SEC, U, DoRound)
            MOD_Buildings.ModifyUnits_STRMaterial(Me.MAT, U, DoRound)

            ' R2z is assumed to match R1z's length, which holds because Redim_ForStages always
            ' sizes them together.
            Dim N As Integer = Me.R1z.GetUpperBound(0)
            For I As Integer = 0 To N
                R1z(I) *= U.F
                R2z(I) *= U.F
            Next
            Me.W *= U.F


            Me.X1 *= U.L
            Me.X2 *= U.L
            Me.Y1 *= U.L
            Me.Y2 *= U.L
            Me.Z1 *= U.L
            Me.Z2 *= U.L


            ' When rounding, R1z and R2z go to U.rF digits and coordinates to U.rL digits; W is
            ' scaled but not rounded here.
            If DoRound = True Then
                For I As Integer = 0 To N
                    R1z(I) = Math.Round(R1z(I), U.rF)
                    R2z(I) = Math.Round(R2z(I), U.rF)
                Next
                X1 = Math.Round(X1, U.rL)
                X2 = Math.Round(X2, U.rL)
                Y1 = Math.Round(Y1, U.rL)
                Y2 = Math.Round(Y2, U.rL)
                Z1 = Math.Round(Z1, U.rL)
                Z2 = Math.Round(Z2, U.rL)
            End If
        End Sub
        ''' <summary>
        ''' Draws the beam for stage MyN as a filled rectangle in elevation, with X across and Z up.
        ''' Example: Xmin = 0, X1 = 2, X2 = 6, SCLx = 10 and Xo = 50 give xx = 70 and wd = 40; Ymax
        ''' = 10, Z1 = 3, SCLz = 10 and Zo = 20 give zz = 90.
        ''' </summary>
        Public Sub Draw_BuildingBeam2D(ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef SCLx As Double, ByRef SCLz As Double, ByRef Xo As Integer, ByRef Zo As Integer, ByRef DrawWithinLimits As Boolean)
            ' MyN must be a valid stage index; inactive stages draw nothing.
            If IsActive(MyN) = False Then Exit Sub
            Dim BeamPen As Pen
            Dim Zmin As Double
            Dim Zmax As Double
            Zmax = Math.Max(Me.Z1, Me.Z2)
            Zmin = Math.Min(Me.Z1, Me.Z2)

            If DrawWithinLimits = True Then
                ' When limits are on, the beam is skipped if either end's Z lies outside the
                ' graph's vertical range.
                If Zmax > MyG.Ymax Or Zmin < MyG.Ymin Then
                    Exit Sub
                End If
            End If


            BeamPen = New Pen(Color.Black)
            BeamPen.Width = 1
            Dim MyFONTsmall As New Font("Arial", 8, System.Drawing.FontStyle.Regular)



            Dim mybrush As New SolidBrush(Color.LightGray)

            Dim xx As Integer
            Dim zz As Integer
            Dim wd As Integer
            Dim H As Integer

            xx = Xo + (Math.Min(Me.X2, Me.X1) - MyG.Xmin) * SCLx
            ' Z is measured down from Ymax because screen Y grows downward; the rectangle then
            ' extends H pixels below Z1.
            zz = Zo + (MyG.Ymax - Me.Z1) * SCLz
            wd = Math.Abs(Me.X1 - Me.X2) * SCLx
            ' Height is the section's by value scaled vertically, so it uses the same units as Z.
            H = Me.SEC.by * SCLz

            g.FillRectangle(mybrush, xx, zz, wd, H)
            g.DrawRectangle(BeamPen, xx, zz, wd, H)
            ' The pen and brush are created per call, so they are disposed here after drawing.
            BeamPen.Dispose()
            MyFONTsmall.Dispose()
            mybrush.Dispose()


        End Sub


    End Class

End Module
