''' <summary>
''' Models polygonal area surcharges whose elevation, pressure and active flag are stored once per
''' stage, and turns them into stresses on wall points and grids. Each stage lookup clamps the
''' requested stage to the last stored one. The CALC routines split the polygon into small
''' rectangular cells and add one point-load result per cell to the caller's arrays. The PlaceToWall
''' routines get a load factor, call those CALC routines over the wall points below the surcharge,
''' apply a sign by wall side and add the result to the stage's column of QpresI and QpresJ.
''' Surcharges are also written and read as delimited text and as XML, edited in arrays, and drawn
''' in plan and in section.
''' </summary>
Module MOD_UniformAreaSurcharge
    ''' <summary>
    ''' One surcharge: a plan polygon in X and Y plus three stage arrays (IsActive, Z, qZ). The
    ''' constructors, CopyTo, FromString and GenerateFromPoints always size the three stage arrays
    ''' to the same upper bound.
    ''' </summary>
    Public Class UniformAreaSurcharge
        Public Name As String
        ''' <summary>
        ''' Callers clamp their stage index to this array's upper bound, and CopyTo, ToString and
        ''' ModifyUnits take the stage count from it, so Z and qZ must be at least this long.
        ''' </summary>
        Public IsActive() As Boolean
        Public Z() As Double
        Public qZ() As Double

        ''' <summary>
        ''' Polygon vertices, paired by index with Y. The closing edge from the last vertex back to
        ''' the first is added by the drawing and intersection routines, so the first vertex is not
        ''' repeated here.
        ''' </summary>
        Public X() As Double
        Public Y() As Double

        ''' <summary>
        ''' Chooses between the permanent factors (F_LP) and the variable factors (F_LV) in
        ''' ReturnLoadFactorSimpleFE.
        ''' </summary>
        Public IsPerm As Boolean
        Public MyColor As Color = Color.Orange
        ''' <summary>
        ''' UniformSurcharge_PlaceToWall applies the surcharge only to the wall whose index equals
        ''' this value; -1 matches every wall.
        ''' </summary>
        Public Windex As Integer
        Public DetectPath As DetectionPath
        Public LoadIsGlobalOnly As Boolean

        ''' <summary>
        ''' Builds a square of side DX centred on (X1, Y1) with the same elevation and pressure at
        ''' every stage. For X1 = 0, Y1 = 0, DX = 2 the corners come out as (1,-1), (1,1), (-1,1),
        ''' (-1,-1). nST is the last stage index, so each stage array holds nST + 1 entries.
        ''' </summary>
        Public Sub New(MyN As Integer, nST As Double, X1 As Double, Y1 As Double, Z1 As Double, q1 As Double, DX As Double, tempS As String)
            Dim i As Integer
            Name = tempS
            ReDim IsActive(nST)
            ReDim Z(nST)
            ReDim qZ(nST)
            ' ReDim Preserve on an array that is still Nothing just allocates it, giving four
            ' corner slots.
            ReDim Preserve X(3)
            ReDim Preserve Y(3)
            X(0) = X1 + DX * 0.5
            X(1) = X(0)
            X(2) = X1 - DX * 0.5
            X(3) = X(2)
            Y(0) = Y1 - DX * 0.5
            Y(1) = Y1 + DX * 0.5
            Y(2) = Y(1)
            Y(3) = Y(0)
            For i = 0 To nST
                Z(i) = Z1
                qZ(i) = q1
            Next
            ' Stages before MyN keep the Boolean default of False. If MyN is greater than nST the
            ' loop does not run and no stage is active.
            For i = MyN To nST
                IsActive(i) = True
            Next

            IsPerm = False
            MyColor = Color.Orange

        End Sub
        ''' <summary>
        ''' Same square as the first constructor, but with its own elevation per stage taken from
        ''' Z1. Z1 must have at least nST + 1 elements, or the copy loop throws out of the
        ''' constructor.
        ''' </summary>
        Public Sub New(MyN As Integer, nST As Double, X1 As Double, Y1 As Double, Z1() As Double, q1 As Double, DX As Double, tempS As String)
            Dim i As Integer
            Name = tempS
            ReDim IsActive(nST)
            ReDim Z(nST)
            ReDim qZ(nST)
            ReDim Preserve X(3)
            ReDim Preserve Y(3)
            X(0) = X1 + DX * 0.5
            X(1) = X(0)
            X(2) = X1 - DX * 0.5
            X(3) = X(2)
            Y(0) = Y1 - DX * 0.5
            Y(1) = Y1 + DX * 0.5
            Y(2) = Y(1)
            Y(3) = Y(0)
            For i = 0 To nST
                Z(i) = Z1(i)
                qZ(i) = q1
            Next
            For i = MyN To nST
                IsActive(i) = True
            Next
            IsPerm = False
            MyColor = Color.Orange
        End Sub
        ''' <summary>
        ''' Leaves every array Nothing. ReadXMLarray uses this constructor and then fills the fields
        ''' through ReadXML.
        ''' </summary>
        Public Sub New()

        End Sub


        ''' <summary>
        ''' Shifts every vertex in plan. If X or Y is Nothing, or Y is shorter than X, the exception
        ''' is swallowed, and any vertices shifted before it stay shifted.
        ''' </summary>
        Public Sub MoveCoordXY(DX As Double, DY As Double)
            Try
                For i = 0 To X.GetUpperBound(0)
                    X(i) += DX
                    Y(i) += DY
                Next
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' With MoveallB False only stage MyN is raised by DZ; otherwise every stage is. An
        ''' out-of-range MyN is caught and changes nothing.
        ''' </summary>
        Public Sub MoveZ(ByRef DZ As Double, ByRef MyN As Integer, ByRef MoveallB As Boolean)
            Try
                If MoveallB = False Then
                    Z(MyN) += DZ
                Else
                    For i = 0 To Z.GetUpperBound(0)
                        Z(i) += DZ
                    Next
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Deep-copies Name, IsPerm, MyColor, Windex, the stage arrays and the vertices into fresh
        ''' arrays on U2, so later edits to either object do not affect the other. DetectPath and
        ''' LoadIsGlobalOnly are not copied. U2 must already exist; if it is Nothing the first
        ''' assignment throws and the catch leaves everything uncopied.
        ''' </summary>
        Public Sub CopyTo(ByRef U2 As UniformAreaSurcharge)

            Try
                U2.Name = Name
                U2.IsPerm = IsPerm
                U2.MyColor = MyColor
                U2.Windex = Windex
                ' The stage count comes from IsActive. Z and qZ are read with the same bound.
                Dim NST As Integer = IsActive.GetUpperBound(0)
                ReDim U2.Z(NST)
                ReDim U2.qZ(NST)
                ReDim U2.IsActive(NST)
                For i = 0 To NST
                    U2.IsActive(i) = IsActive(i)
                    U2.Z(i) = Z(i)
                    U2.qZ(i) = qZ(i)
                Next
                ' The vertex arrays are copied on their own, so the vertex count can differ from
                ' the stage count.
                NST = X.GetUpperBound(0)
                ReDim U2.X(NST)
                ReDim U2.Y(NST)
                For i = 0 To NST
                    U2.X(i) = X(i)
                    U2.Y(i) = Y(i)
                Next
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Writes one record in the text layout that FromString reads: "Name DIVS IsPerm DIVS
        ''' Windex", then the ARGB colour, then the stage upper bound and one "IsActive DIVS Z DIVS
        ''' qZ" line per stage, then the vertex upper bound and one "X DIVS Y" line per vertex. With
        ''' DIVS "|" the header line for a variable surcharge named A on wall 0 is "A|False|0". CStr
        ''' and CDbl both follow the current culture, so the numbers read back correctly only under
        ''' the same culture.
        ''' </summary>
        Public Overloads Function ToString(DIVS As String) As String
            ' An empty name is replaced on the object itself, not just in the output, so the name
            ' field is never empty.
            If Name = "" Then Name = " "
            Dim R As String
            R += Name + DIVS + CStr(IsPerm) + DIVS + CStr(Windex) + vbCrLf
            R += CStr(MyColor.ToArgb) + vbCrLf

            Dim nST As Integer
            Try
                ' A Nothing stage array gives a GetUpperBound exception. The count is then written
                ' as -1 and no stage rows follow, which FromString accepts.
                nST = IsActive.GetUpperBound(0)
            Catch ex As Exception
                nST = -1
            End Try
            R += CStr(nST) + vbCrLf
            If nST >= 0 Then
                For i = 0 To nST
                    R += CStr(IsActive(i)) + DIVS + CStr(Z(i)) + DIVS + CStr(qZ(i)) + vbCrLf
                Next
            End If

            Try
                nST = X.GetUpperBound(0)
            Catch ex As Exception
                nST = -1
            End Try
            R += CStr(nST) + vbCrLf
            If nST >= 0 Then
                For i = 0 To nST
                    R += CStr(X(i)) + DIVS + CStr(Y(i)) + vbCrLf
                Next
            End If
            Return R
        End Function
        ''' <summary>
        ''' Parses one record starting at character offset n and moves n forward past it, so
        ''' consecutive records can be read from one string. Each field is read up to the next DIVS
        ''' or vbCrLf. n then moves past the field plus 1 for DIVS or 2 for vbCrLf, so DIVS must be
        ''' exactly one character. A missing separator makes IndexOf return -1, and the resulting
        ''' Substring exception is not caught for the header fields.
        ''' </summary>
        Public Overloads Sub FromString(ByRef n As Integer, ByRef e As String, MyVER As Double, DIVS As String)
            Dim nST As Integer
            Dim n2 As Integer
            n2 = e.IndexOf(DIVS, n)
            Dim tempS As String = e.Substring(n, n2 - n)
            Name = tempS
            n = n + tempS.Length + 1

            n2 = e.IndexOf(DIVS, n)
            tempS = e.Substring(n, n2 - n)
            IsPerm = CBool(tempS)
            n = n + tempS.Length + 1

            n2 = e.IndexOf(vbCrLf, n)
            tempS = e.Substring(n, n2 - n)
            Windex = CInt(tempS)
            n = n + tempS.Length + 2


            n2 = e.IndexOf(vbCrLf, n)
            tempS = e.Substring(n, n2 - n)
            ' The colour is read through the nST variable before nST is reused for the stage
            ' count.
            nST = CInt(tempS)
            MyColor = Color.FromArgb(nST)
            n = n + tempS.Length + 2

            Try
                n2 = e.IndexOf(vbCrLf, n)
                tempS = e.Substring(n, n2 - n)
                nST = CInt(tempS)
                n = n + tempS.Length + 2
            Catch ex As Exception

            End Try
            ' A non-negative count rebuilds all three stage arrays to that upper bound and reads
            ' one line per stage.
            If nST >= 0 Then
                ReDim IsActive(nST), Z(nST), qZ(nST)
                For i = 0 To nST
                    n2 = e.IndexOf(DIVS, n)
                    tempS = e.Substring(n, n2 - n)
                    IsActive(i) = CBool(tempS)
                    n = n + tempS.Length + 1
                    n2 = e.IndexOf(DIVS, n)
                    tempS = e.Substring(n, n2 - n)
                    Z(i) = CDbl(tempS)
                    n = n + tempS.Length + 1
                    n2 = e.IndexOf(vbCrLf, n)
                    tempS = e.Substring(n, n2 - n)
                    qZ(i) = CDbl(tempS)
                    n = n + tempS.Length + 2
                Next
            Else
                ' A count of -1 leaves one-element stage arrays holding default values rather than
                ' Nothing, so later code that indexes stage 0 still finds an element.
                Try
                    ReDim IsActive(0), Z(0), qZ(0)
                Catch ex As Exception

                End Try
            End If

            Try
                n2 = e.IndexOf(vbCrLf, n)
                tempS = e.Substring(n, n2 - n)
                nST = CInt(tempS)
                n = n + tempS.Length + 2
            Catch ex As Exception

            End Try
            If nST >= 0 Then
                ' Vertices are read the same way, two fields per line, into arrays sized from the
                ' vertex count.
                ReDim X(nST), Y(nST)
                For i = 0 To nST
                    n2 = e.IndexOf(DIVS, n)
                    tempS = e.Substring(n, n2 - n)
                    X(i) = CDbl(tempS)
                    n = n + tempS.Length + 1
                    n2 = e.IndexOf(vbCrLf, n)
                    tempS = e.Substring(n, n2 - n)
                    Y(i) = CDbl(tempS)
                    n = n + tempS.Length + 2
                Next
            Else
                Try
                    ReDim X(0), Y(0)
                Catch ex As Exception

                End Try
            End If

        End Sub

        ''' <summary>
        ''' Multiplies plan coordinates and stage elevations by U.L and pressures by U.S. When
        ''' DoRound is set it then rounds them to U.rL or U.rS decimals. The plan part and the stage
        ''' part sit in separate Try blocks, so a Nothing vertex array does not stop the stage
        ''' values from being converted.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            Dim NST As Integer
            Dim I As Integer
            Try
                NST = X.GetUpperBound(0)
                For I = 0 To NST
                    X(I) *= U.L
                    Y(I) *= U.L
                Next
                If DoRound = True Then
                    For I = 0 To NST
                        X(I) = Math.Round(X(I), U.rL)
                        Y(I) = Math.Round(Y(I), U.rL)

                    Next
                End If
            Catch ex As Exception

            End Try
            Try
                NST = IsActive.GetUpperBound(0)
                For I = 0 To NST
                    Z(I) *= U.L
                    qZ(I) *= U.S
                Next
                If DoRound = True Then
                    For I = 0 To NST
                        Z(I) = Math.Round(Z(I), U.rL)
                        qZ(I) = Math.Round(qZ(I), U.rS)

                    Next
                End If
            Catch ex2 As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Replaces the stage arrays and the polygon. Only stage iStage is marked active, and every
        ''' stage gets the same elevation and pressure Q1. Because Q1 is an Integer, the stored
        ''' pressure is always a whole number. X1 and Y1 are copied element by element, so later
        ''' changes to the caller's arrays do not reach this object.
        ''' </summary>
        Public Sub GenerateFromPoints(ByRef DS As DesignSection, ByRef iStage As Integer, ByRef X1() As Double, ByRef Y1() As Double, ByRef Q1 As Integer, ByRef P3 As Project3D_Deep)
            Dim I As Integer
            ReDim IsActive(iStage)
            ReDim Z(iStage)
            ReDim qZ(iStage)
            Dim NST As Integer = X1.GetUpperBound(0)
            ' The elevation is the value Y_SurfaceGeneral returns for iStage at the first vertex's
            ' X, and it is used for all stages.
            Dim ZS As Double = Y_SurfaceGeneral(iStage, X1(0), DS)
            For I = 0 To iStage
                Z(I) = ZS
                qZ(I) = Q1
            Next
            IsActive(iStage) = True

            ReDim Me.X(NST), Me.Y(NST)
            For I = 0 To NST
                Me.X(I) = X1(I)
                Me.Y(I) = Y1(I)
            Next

        End Sub


        ''' <summary>
        ''' Calls PlaceWallIndex on each item with its own Try, so one failing item does not stop
        ''' the rest.
        ''' </summary>
        Public Sub PlaceWallIndexes(ByRef U As List(Of UniformAreaSurcharge), ByRef DS As DesignSection)
            Try
                For i = 0 To U.Count - 1
                    Try
                        U(i).PlaceWallIndex(U(i), DS)
                    Catch ex As Exception

                    End Try
                Next
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Acts on the surcharge passed in as U, not on Me. It always sets that surcharge's Windex
        ''' to 0, so UniformSurcharge_PlaceToWall will then apply it only to wall index 0.
        ''' </summary>
        Public Sub PlaceWallIndex(ByRef U As UniformAreaSurcharge, ByRef DS As DesignSection)
            Dim D1 As Double = Array_FindMin(U.X)
            Dim D2 As Double = Array_FindMax(U.X)
            U.Windex = 0
        End Sub
        ''' <summary>
        ''' Writes a GENNAME element with an ID attribute, a Number child holding the array's upper
        ''' bound (-1 when U is Nothing), and one UniformAreaSurcharge child per item whose ID is
        ''' its array index. ReadXMLarray reads this layout back.
        ''' </summary>
        Public Shared Sub WriteXMLarray(ByRef w As Xml.XmlWriter, ByRef U() As UniformAreaSurcharge, GENNAME As String, ByRef ID As String)
            'WRITE AN ARRAY OF LOADS

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim nF As Integer = -1
            If U IsNot Nothing Then nF = U.GetUpperBound(0)

            ' nF is an Integer and is converted to its string form implicitly.
            w.WriteElementString("Number", nF)
            If nF >= 0 Then
                For i = 0 To nF
                    U(i).WriteToXML(w, "UniformAreaSurcharge", CStr(i))
                Next
            End If

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The child element names written here must match the Case labels in ReadXML, including
        ''' the lower-case "z" used for the elevation array.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", Name)
            MOD_XML.WriteBooleanArrayToXM(w, "IsActive", IsActive, "array")
            MOD_XML.WriteDoubleArrayToXM(w, "z", Z, "array")
            MOD_XML.WriteDoubleArrayToXM(w, "qZ", qZ, "array")
            MOD_XML.WriteDoubleArrayToXM(w, "X", X, "array")
            MOD_XML.WriteDoubleArrayToXM(w, "Y", Y, "array")

            w.WriteElementString("IsPerm", IsPerm.ToString)
            w.WriteElementString("MyColor", MyColor.ToArgb.ToString)
            w.WriteElementString("Windex", Windex.ToString)

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Resets U, sizes it from the Number element, and then fills items in the order their
        ''' elements appear; the ID attribute is ignored. Number must come before the items, and a
        ''' negative Number leaves U Nothing, so an item element would then fail on U(i). Items
        ''' without a name get "Area surcharge" plus their index.
        ''' </summary>
        Public Shared Sub ReadXMLarray(ByRef wn As Xml.XmlNodeList, ByRef U() As UniformAreaSurcharge)
            'READ AN ARRAY OF LOADS
            U = Nothing
            Dim i As Integer = -1
            For Each nd As Xml.XmlNode In wn
                Dim tempS As String
                Dim nF As Integer
                tempS = nd.LocalName
                Select Case tempS
                    Case "Number"
                        nF = CInt(nd.InnerText)
                        If nF >= 0 Then
                            ReDim U(nF)
                        End If
                    Case "UniformAreaSurcharge"
                        i += 1
                        U(i) = New UniformAreaSurcharge
                        U(i).ReadXML(nd.ChildNodes)
                        If U(i).Name = "" Then U(i).Name = "Area surcharge " & i.ToString

                End Select
            Next
        End Sub
        ''' <summary>
        ''' Fills fields from the child elements it recognises and ignores the rest. A field whose
        ''' element is missing keeps its current value: Nothing for the arrays of a new instance,
        ''' Orange for the colour.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each nd As Xml.XmlNode In wn
                Dim tempS As String
                tempS = nd.LocalName
                Select Case tempS
                    Case "Name" : Name = nd.InnerText
                    Case "IsActive" : MOD_XML.ReadBooleanArrayFromXML(nd, IsActive)
                    Case "z" : MOD_XML.ReadDoubleArrayFromXML(nd, Z)
                    Case "qZ" : MOD_XML.ReadDoubleArrayFromXML(nd, qZ)
                    Case "X" : MOD_XML.ReadDoubleArrayFromXML(nd, X)
                    Case "Y" : MOD_XML.ReadDoubleArrayFromXML(nd, Y)

                    Case "IsPerm" : IsPerm = CBool(nd.InnerText)
                    Case "MyColor" : MyColor = Color.FromArgb(CInt(nd.InnerText))
                    Case "Windex" : Windex = CInt(nd.InnerText)

                    Case Else

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Draws the surcharge in plan and appends its outline to GRPB when GRPB is given. A world
        ''' point maps to pixels as MyXo + (X - Xmin) * ScaleX and MyYo + (Ymax - Y) * ScaleY, so Y
        ''' grows upward on screen. For example, with Xmin 0, Ymax 10, both scales 20 and a zero
        ''' origin, the point (2, 3) lands at pixel (40, 140). A surcharge inactive at the stage
        ''' gets a light-grey dotted-diamond hatch; an active one is filled solid with MyColor.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Drawing.Graphics, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyI As ProjectInformation, ByRef GRPB As Drawing2D.GraphicsPath)
            Dim BSUR As Object

            Dim cpen As New Pen(Color.Orange)
            cpen.DashStyle = Drawing2D.DashStyle.Dot
            Dim i As Integer, Xs As Integer, NNN As Integer, MyNN As Integer = X.GetUpperBound(0)
            Dim Xpoly(MyNN) As Integer, YPOLY(MyNN) As Integer, tempS As String
            Dim myFont As New Font("Verdana", 8, FontStyle.Bold)
            Dim sbrushT As New SolidBrush(Color.Black)
            ' Stages beyond the last stored one use the last one. With three stages (upper bound
            ' 2), a request for stage 5 reads stage 2.
            NNN = Math.Min(MyN, IsActive.GetUpperBound(0))
            If Not IsActive(NNN) Then
                BSUR = New Drawing.Drawing2D.HatchBrush(Drawing.Drawing2D.HatchStyle.DottedDiamond, Color.LightGray, Color.Empty) 'DottedDiamond
                sbrushT.Color = Color.Black
                cpen.Color = Color.LightGray
                ' This assignment overrides the Black set two lines up, so the label of an
                ' inactive surcharge is drawn in BlanchedAlmond.
                sbrushT.Color = Color.BlanchedAlmond
            Else
                BSUR = New Drawing.SolidBrush(MyColor)

            End If
            Dim MYSUR As New Drawing2D.GraphicsPath
            For i = 0 To MyNN
                Xpoly(i) = CInt(MyXo + (X(i) - MyG.Xmin) * MyG.ScaleX)
                YPOLY(i) = CInt(MyYo + (MyG.Ymax - Y(i)) * MyG.ScaleY)
            Next
            ' Adds the edges between consecutive vertices; the next line adds the closing edge
            ' from the last vertex back to the first.
            For i = 0 To MyNN - 1
                MYSUR.AddLine(Xpoly(i), YPOLY(i), Xpoly(i + 1), YPOLY(i + 1))
            Next
            MYSUR.AddLine(Xpoly(MyNN), YPOLY(MyNN), Xpoly(0), YPOLY(0))
            If GRPB IsNot Nothing Then GRPB.AddPath(MYSUR, False)
            g.FillPath(BSUR, MYSUR)
            g.DrawPath(cpen, MYSUR)
            ' The label is drawn only when ScaleX exceeds 10 pixels per unit. It shows the name
            ' and the stage pressure rounded to 2 decimals, placed 20 pixels left of the first
            ' vertex.
            If MyG.ScaleX > 10 Then
                Xs = CInt(0.5 * (Xpoly(0) + Xpoly(1)) - 40)
                tempS = Name & " q=" & Math.Round(qZ(NNN), 2) & " " & MyI.UnitS
                g.DrawString(tempS, myFont, sbrushT, Xpoly(0) - 20, YPOLY(0))
            End If
            ' Every pen, brush, font and path created in this call is disposed before returning.
            ' The caller's Graphics and GRPB are left open.
            DirectCast(BSUR, Brush).Dispose()
            cpen.Dispose()
            myFont.Dispose()
            sbrushT.Dispose()
            MYSUR.Dispose()
        End Sub
        ''' <summary>
        ''' Same drawing as the GraphicsPath overload, but the outline is merged into REG. Because
        ''' REG is ByRef, a Region created here when REG is Nothing is handed back to the caller.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Drawing.Graphics, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyI As ProjectInformation, ByRef REG As Drawing.Region)
            Dim BSUR As Object

            Dim cpen As New Pen(Color.Orange)
            cpen.DashStyle = Drawing2D.DashStyle.Dot
            Dim i As Integer, Xs As Integer, NNN As Integer, MyNN As Integer = X.GetUpperBound(0)
            Dim Xpoly(MyNN) As Integer, YPOLY(MyNN) As Integer, tempS As String
            Dim myFont As New Font("Verdana", 8, FontStyle.Bold)
            Dim sbrushT As New SolidBrush(Color.Black)
            NNN = Math.Min(MyN, IsActive.GetUpperBound(0))
            If Not IsActive(NNN) Then
                BSUR = New Drawing.Drawing2D.HatchBrush(Drawing.Drawing2D.HatchStyle.DottedDiamond, Color.LightGray, Color.Empty) 'DottedDiamond
                sbrushT.Color = Color.Black
                cpen.Color = Color.LightGray
                sbrushT.Color = Color.BlanchedAlmond
            Else
                BSUR = New Drawing.SolidBrush(MyColor)

            End If
            Dim MYSUR As New Drawing2D.GraphicsPath
            For i = 0 To MyNN
                Xpoly(i) = CInt(MyXo + (X(i) - MyG.Xmin) * MyG.ScaleX)
                YPOLY(i) = CInt(MyYo + (MyG.Ymax - Y(i)) * MyG.ScaleY)
            Next
            For i = 0 To MyNN - 1
                MYSUR.AddLine(Xpoly(i), YPOLY(i), Xpoly(i + 1), YPOLY(i + 1))
            Next
            MYSUR.AddLine(Xpoly(MyNN), YPOLY(MyNN), Xpoly(0), YPOLY(0))
            If REG IsNot Nothing Then
                ' The figure is closed before the union so the region covers the whole polygon.
                MYSUR.CloseFigure()
                REG.Union(MYSUR)
            Else

                REG = New Drawing.Region(MYSUR)
            End If
            g.FillPath(BSUR, MYSUR)
            g.DrawPath(cpen, MYSUR)
            If MyG.ScaleX > 10 Then
                Xs = CInt(0.5 * (Xpoly(0) + Xpoly(1)) - 40)
                tempS = Name & " q=" & Math.Round(qZ(NNN), 2) & " " & MyI.UnitS
                g.DrawString(tempS, myFont, sbrushT, Xpoly(0) - 20, YPOLY(0))
            End If
            DirectCast(BSUR, Brush).Dispose()
            cpen.Dispose()
            myFont.Dispose()
            sbrushT.Dispose()
            MYSUR.Dispose()
        End Sub
        ''' <summary>
        ''' Same as the first overload, except an active surcharge is filled with MyColorUser
        ''' instead of MyColor, and the dotted outline is skipped when DrawLinePaths is False.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Drawing.Graphics, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyI As ProjectInformation, ByRef GRPB As Drawing2D.GraphicsPath, ByRef MyColorUser As Color, Optional DrawLinePaths As Boolean = True)
            Dim BSUR As Object

            Dim cpen As New Pen(Color.Orange)
            cpen.DashStyle = Drawing2D.DashStyle.Dot
            Dim i As Integer, Xs As Integer, NNN As Integer, MyNN As Integer = X.GetUpperBound(0)
            Dim Xpoly(MyNN) As Integer, YPOLY(MyNN) As Integer, tempS As String
            Dim myFont As New Font("Verdana", 8, FontStyle.Bold)
            Dim sbrushT As New SolidBrush(Color.Black)
            NNN = Math.Min(MyN, IsActive.GetUpperBound(0))
            If Not IsActive(NNN) Then
                BSUR = New Drawing.Drawing2D.HatchBrush(Drawing.Drawing2D.HatchStyle.DottedDiamond, Color.LightGray, Color.Empty) 'DottedDiamond
                sbrushT.Color = Color.Black
                cpen.Color = Color.LightGray
                sbrushT.Color = Color.BlanchedAlmond
            Else
                BSUR = New Drawing.SolidBrush(MyColorUser)

            End If
            Dim MYSUR As New Drawing2D.GraphicsPath
            For i = 0 To MyNN
                Xpoly(i) = CInt(MyXo + (X(i) - MyG.Xmin) * MyG.ScaleX)
                YPOLY(i) = CInt(MyYo + (MyG.Ymax - Y(i)) * MyG.ScaleY)
            Next
            For i = 0 To MyNN - 1
                MYSUR.AddLine(Xpoly(i), YPOLY(i), Xpoly(i + 1), YPOLY(i + 1))
            Next
            MYSUR.AddLine(Xpoly(MyNN), YPOLY(MyNN), Xpoly(0), YPOLY(0))
            If GRPB IsNot Nothing Then GRPB.AddPath(MYSUR, False)
            g.FillPath(BSUR, MYSUR)
            If DrawLinePaths = True Then g.DrawPath(cpen, MYSUR)
            If MyG.ScaleX > 10 Then
                Xs = CInt(0.5 * (Xpoly(0) + Xpoly(1)) - 40)
                tempS = Name & " q=" & Math.Round(qZ(NNN), 2) & " " & MyI.UnitS
                g.DrawString(tempS, myFont, sbrushT, Xpoly(0) - 20, YPOLY(0))
            End If
            DirectCast(BSUR, Brush).Dispose()
            cpen.Dispose()
            myFont.Dispose()
            sbrushT.Dispose()
            MYSUR.Dispose()

        End Sub
        ''' <summary>
        ''' Region variant of the MyColorUser overload: it merges the outline into REG as the other
        ''' Region overload does, and skips the outline when DrawLinePaths is False.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Drawing.Graphics, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyI As ProjectInformation, ByRef REG As Drawing.Region, ByRef MyColorUser As Color, Optional DrawLinePaths As Boolean = True)
            Dim BSUR As Object

            Dim cpen As New Pen(Color.Orange)
            cpen.DashStyle = Drawing2D.DashStyle.Dot
            Dim i As Integer, Xs As Integer, NNN As Integer, MyNN As Integer = X.GetUpperBound(0)
            Dim Xpoly(MyNN) As Integer, YPOLY(MyNN) As Integer, tempS As String
            Dim myFont As New Font("Verdana", 8, FontStyle.Bold)
            Dim sbrushT As New SolidBrush(Color.Black)
            NNN = Math.Min(MyN, IsActive.GetUpperBound(0))
            If Not IsActive(NNN) Then
                BSUR = New Drawing.Drawing2D.HatchBrush(Drawing.Drawing2D.HatchStyle.DottedDiamond, Color.LightGray, Color.Empty) 'DottedDiamond
                sbrushT.Color = Color.Black
                cpen.Color = Color.LightGray
                sbrushT.Color = Color.BlanchedAlmond
            Else
                BSUR = New Drawing.SolidBrush(MyColorUser)

            End If
            Dim MYSUR As New Drawing2D.GraphicsPath
            For i = 0 To MyNN
                Xpoly(i) = CInt(MyXo + (X(i) - MyG.Xmin) * MyG.ScaleX)
                YPOLY(i) = CInt(MyYo + (MyG.Ymax - Y(i)) * MyG.ScaleY)
            Next
            For i = 0 To MyNN - 1
                MYSUR.AddLine(Xpoly(i), YPOLY(i), Xpoly(i + 1), YPOLY(i + 1))
            Next
            MYSUR.AddLine(Xpoly(MyNN), YPOLY(MyNN), Xpoly(0), YPOLY(0))
            If REG IsNot Nothing Then
                MYSUR.CloseFigure()
                REG.Union(MYSUR)
            Else

                REG = New Drawing.Region(MYSUR)
            End If
            g.FillPath(BSUR, MYSUR)
            If DrawLinePaths = True Then g.DrawPath(cpen, MYSUR)
            If MyG.ScaleX > 10 Then
                Xs = CInt(0.5 * (Xpoly(0) + Xpoly(1)) - 40)
                tempS = Name & " q=" & Math.Round(qZ(NNN), 2) & " " & MyI.UnitS
                g.DrawString(tempS, myFont, sbrushT, Xpoly(0) - 20, YPOLY(0))
            End If
            DirectCast(BSUR, Brush).Dispose()
            cpen.Dispose()
            myFont.Dispose()
            sbrushT.Dispose()
            MYSUR.Dispose()

        End Sub


        ''' <summary>
        ''' Finds where a line through (Xint, Yint) at angle THETArad crosses the polygon and
        ''' returns those positions as X values in xPoints, clipped to [Xmin, Xmax]. The result is
        ''' True when xPoints is not Nothing at the end. Because xPoints is ByRef and is only
        ''' assigned when the crossings overlap the range, an array the caller passes in already
        ''' filled also gives True.
        ''' </summary>
        Public Function InteresectedPointList(ByRef MyN1 As Integer, ByRef Xint As Double, ByRef Yint As Double, ByRef THETArad As Double, ByRef Xmin As Double, ByRef Xmax As Double, ByRef xPoints() As Double) As Boolean
            'CHECK IF THERE ARE INTERSECTION POINTS AND IF SO RETURNS THE XVALUES (XPOINTS)
            Dim Xarray() As Double
            Dim I As Integer, MyNp1 As Integer

            Dim NNN As Integer
            NNN = Math.Min(MyN1, IsActive.GetUpperBound(0))
            Dim BP2Bu As Boolean
            Try
                MyNp1 = X.GetUpperBound(0)
                Dim XXX() As Double, YYY() As Double
                ' XXX and YYY repeat the first vertex at the end so the horizontal-line search
                ' sees the closing edge. The rotated branch instead adds only the real vertices to
                ' a polyline marked closed.
                ReDim XXX(MyNp1 + 1), YYY(MyNp1 + 1)
                For I = 0 To MyNp1
                    XXX(I) = X(I)
                    YYY(I) = Y(I)
                Next
                XXX(MyNp1 + 1) = X(0)
                YYY(MyNp1 + 1) = Y(0)
                If THETArad <> 0 Then
                    ' The line is a finite segment reaching 10000 units each way from (Xint,
                    ' Yint). For THETArad equal to pi/2 and a point at the origin it runs from
                    ' (0,-10000) to (0,10000), so a polygon lying wholly beyond that reach is not
                    ' found.
                    Dim theLine As New CalnotoCad.slineType(Xint - 10000 * Math.Cos(THETArad), Yint - 10000 * Math.Sin(THETArad), Xint + 10000 *
                                   Math.Cos(THETArad), Yint + 10000 * Math.Sin(THETArad), "0", "ByLayer")
                    Dim listOfLines As New List(Of CalnotoCad.slineType)
                    Dim pl As New CalnotoCad.sPolylineType
                    For I = 0 To MyNp1
                        Dim VER As New CalnotoCad.sVertexType(XXX(I), YYY(I), 0)
                        pl.addVertex(VER)
                    Next
                    pl.closed = True

                    Dim int As List(Of CalnotoCad.sVertexType) = pl.calcIntersectPointsWithLine(theLine)
                    If int Is Nothing Then Return False
                    If int.Count = 0 Then
                        Return False
                    End If
                    ReDim Xarray(int.Count - 1)
                    For I = 0 To int.Count - 1
                        ' Each hit is shifted so (Xint, Yint) is the origin, rotated by THETArad,
                        ' and shifted back. Its x then measures position in the line's own frame.
                        int(I).move(-Xint, -Yint, 0)
                        int(I).rotateRad(THETArad)
                        int(I).move(Xint, Yint, 0)
                        Xarray(I) = int(I).x
                    Next
                    ' The positions are put in ascending order when the first is larger than the
                    ' last, so the clipping below can compare the ends.
                    If Xarray(0) > Xarray(int.Count - 1) Then
                        MOD_Math.Array_ReverseOrder(Xarray)
                    End If

                    BP2Bu = True
                Else
                    ' X and Y are passed swapped, so the crossings with the horizontal line Y =
                    ' Yint come back as X values.
                    BP2Bu = Inter_ClosedPath_MultiYatX(YYY, XXX, Xarray, Yint, True)

                End If

                If BP2Bu Then
                    ' Two equal leading values mean the line touched the polygon at one vertex,
                    ' and one copy is removed. A single hit throws here on Xarray(1); the catch
                    ' keeps the earlier BP2Bu, and the count test below then rejects the lone
                    ' value.
                    If Xarray(0) = Xarray(1) Then
                        MOD_Math.Array_RemoveItem(Xarray, 0)
                    End If
                End If
            Catch ex As Exception

            End Try

            If BP2Bu = False Then

                Return False

            End If

            'PROCESS INTERSECTION POINTS
            Dim NNi As Integer = Xarray.GetUpperBound(0)
            ' Each crossing is clamped into [Xmin, Xmax], unless the first and last both lie on
            ' the same side outside it. With Xmin 0, Xmax 5 and crossings (-2, 3) the result is
            ' (0, 3); with crossings (-3, -1) xPoints is left alone.
            If NNi >= 1 Then
                Dim NI As Integer = Xarray.GetUpperBound(0)
                Dim Xusint As Boolean
                If Xarray(0) <= Xmin And Xarray(NI) <= Xmin Then
                    Xusint = False
                ElseIf Xarray(0) >= Xmax And Xarray(NI) >= Xmax Then
                    Xusint = False
                Else
                    ReDim xPoints(NI)
                    For ii = 0 To NI
                        xPoints(ii) = Math.Max(Xmin, Xarray(ii))
                        xPoints(ii) = Math.Min(Xmax, xPoints(ii))
                    Next
                End If
            End If
            If xPoints Is Nothing Then
                Return False
            Else
                Return True
            End If

        End Function

        ''' <summary>
        ''' Picks the factor pair for this surcharge's kind from the soil code case SoilCase1, and
        ''' returns FL. SoilCode_Use and UseMultipleCodes lead to the same lookup. When neither is
        ''' set the factor is 1. The function has no declared type, so it returns an Object that
        ''' holds a Double.
        ''' </summary>
        Public Function ReturnLoadFactorSimpleFE(ByRef MyST As Stage, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer)
            Dim FL As Double, FH As Double
            If MyST.SoilCode_Use = True Then

                If Me.IsPerm = False Then
                    FL = tempUserCode.S(SoilCase1).F_LV
                    FH = tempUserCode.S(SoilCase1).F_LVfavor
                Else
                    FL = tempUserCode.S(SoilCase1).F_LP
                    FH = tempUserCode.S(SoilCase1).F_LPfavor
                End If
            ElseIf MyST.UseMultipleCodes Then

                If Me.IsPerm = False Then
                    FL = tempUserCode.S(SoilCase1).F_LV
                    FH = tempUserCode.S(SoilCase1).F_LVfavor
                Else
                    FL = tempUserCode.S(SoilCase1).F_LP
                    FH = tempUserCode.S(SoilCase1).F_LPfavor
                End If
            Else
                FL = 1
            End If
            Return FL

        End Function
    End Class

    ''' <summary>
    ''' Wraps every surcharge's ToString record between start and end marker lines, with the array's
    ''' upper bound on the line after the start marker. A Nothing array writes -1 and no records.
    ''' </summary>
    Public Function UniformAreaSurcharges_ToString(ByRef U() As UniformAreaSurcharge, ByRef DIVS As String) As String
        Dim R As String
        R += "*** UNIFORM AREA SURCHARGES ***" & vbCrLf
        Dim st As String
        Dim i As Integer, N As Integer
        Try
            ' GetUpperBound on a Nothing array throws, which is how an empty list becomes -1.
            N = U.GetUpperBound(0)
        Catch ex As Exception
            N = -1
        End Try
        R += N & vbCrLf
        If N >= 0 Then
            For i = 0 To N
                st = U(i).ToString(DIVS)
                R += st
            Next
        End If


        R += "*** END UNIFORM AREA SURCHARGES ***" & vbCrLf
        Return R
    End Function
    ''' <summary>
    ''' Reads the block written by UniformAreaSurcharges_ToString, starting at offset n and leaving
    ''' n after the end marker line. The marker lines are skipped without checking their text. A
    ''' count below zero sets U to Nothing.
    ''' </summary>
    Public Sub UniformAreaSurcharges_FromString(ByRef e As String, ByRef n As Integer, ByRef U() As UniformAreaSurcharge, ByRef DIVS As String, ByRef MyVER As Double)

        Dim st As String, n2 As Integer
        Dim nF As Integer
        n2 = e.IndexOf(vbCrLf, n)
        st = e.Substring(n, n2 - n)
        n += st.Length + 2

        n2 = e.IndexOf(vbCrLf, n)
        st = e.Substring(n, n2 - n)
        nF = CInt(st)
        n += st.Length + 2
        Try
            If nF < 0 Then
                U = Nothing
            Else
                ' Each slot gets a new object built with stage upper bound 0, a one-element
                ' elevation array and side 1, which FromString then overwrites. Objects already in
                ' U are replaced, not reused.
                ReDim Preserve U(nF)
                Dim D2(0) As Double
                For i = 0 To nF
                    U(i) = New UniformAreaSurcharge(0, 0, 0, 0, D2, 0, 1, CStr(i))
                Next
            End If
        Catch ex As Exception
            nF = -1
        End Try
        ' A parse failure stops the loop at that record. Records after it keep the values from the
        ' constructor above, and n stays wherever that record's parsing stopped.
        If nF >= 0 Then
            Try
                For i = 0 To nF
                    U(i).FromString(n, e, MyVER, DIVS)
                Next

            Catch ex As Exception

            End Try
        End If
        ' Skips the end marker line so the caller's offset points at whatever follows the block.
        n2 = e.IndexOf(vbCrLf, n)
        st = e.Substring(n, n2 - n)
        n += st.Length + 2

    End Sub

    ''' <summary>
    ''' Appends one surcharge to U, growing it by one slot. The stage count comes from Z1's upper
    ''' bound, and stages from MyN onward are active. The first surcharge is a unit square at (X1,
    ''' Y1) with pressure 1. Every later one is built the same way and then overwritten by CopyTo
    ''' from the previous item, so it duplicates that item's polygon, stages and wall index and only
    ''' gets its own name.
    ''' </summary>
    Public Sub UniformAreaSurcharge_Add(ByRef U() As UniformAreaSurcharge, ByRef MyN As Integer, ByRef Z1() As Double, ByRef X1 As Double, ByRef Y1 As Double)
        Dim n As Integer
        Dim i As Integer
        Try
            n = U.GetUpperBound(0)
        Catch ex As Exception
            n = -1
        End Try
        Try
            n += 1
            ReDim Preserve U(n)
            i = Z1.GetUpperBound(0)
            ' n equals 0 only when U was empty or Nothing on entry.
            If n = 0 Then

                U(n) = New UniformAreaSurcharge(MyN, i, X1, Y1, Z1, 1, 1, ":Area Surcharge " & n)
            Else
                U(n) = New UniformAreaSurcharge(MyN, i, X1, Y1, Z1, 1, 1, ":Area Surcharge" & n)

                U(n - 1).CopyTo(U(n))
                U(n).Name = "Area surcharge " & n
            End If


        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Removes item MyN by copying each later item's data into the slot before it and then dropping
    ''' the last slot. With four items (upper bound 3) and MyN 1, item 2 is copied into 1, item 3
    ''' into 2, and the array shrinks to three. Deleting the only item sets U to Nothing.
    ''' </summary>
    Public Sub UniformAreaSurcharge_Delete(ByRef U() As UniformAreaSurcharge, ByRef MyN As Integer)
        Dim n As Integer
        Dim i As Integer

        Try
            n = U.GetUpperBound(0)
        Catch ex As Exception
            n = -1
        End Try
        Try
            If n = 0 Then
                U = Nothing
            ElseIf n > 0 Then
                If n = MyN Then
                    ReDim Preserve U(n - 1)
                Else
                    ' CopyTo writes into the objects already in the lower slots, so references
                    ' held elsewhere to those objects see the shifted data.
                    For i = MyN + 1 To n
                        U(i).CopyTo(U(i - 1))
                    Next

                    ReDim Preserve U(n - 1)

                End If

            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Adds the lateral effect of surcharge U at stage MyN1 to qX(J) for each point J. The polygon
    ''' is split into cells of about DXmin by DXmin. Each cell inside the polygon is passed to
    ''' Point_Load_Boussinesq_Sx_3D as one load DA placed at the cell centre, and the result is
    ''' scaled by LF. Results are added, not assigned, so callers start qX at zero or sum several
    ''' surcharges into it. X, Y, Z and v must share their upper bound.
    ''' </summary>
    Public Sub CALC_UniformAreaSurchargeQx(ByRef MyN1 As Integer, ByRef qX() As Double, ByRef X() As Double, ByRef Y() As Double, ByRef Z() As Double, ByRef v() As Double, ByRef U As UniformAreaSurcharge, ByRef DXmin As Double, ByRef nMin As Double, ByRef LF As Double, Optional ByVal THETArad As Double = 0)
        Dim i As Integer, DXr As Double, nX As Double, nY As Double, DYr As Double
        Dim XX As Double, YY As Double, Xmax As Double, Xmin As Double, Ymax As Double, Ymin As Double, DA As Double
        Dim NN As Integer = Math.Min(MyN1, U.IsActive.GetUpperBound(0))


        Dim i2 As Integer, i1 As Integer
        Dim BP As Boolean

        Dim Xp() As Double, Yp() As Double, Xint() As Double

        Dim ks2 As Double
        Dim J As Integer, Yloop As Integer
        Dim BPA As Boolean = True

        ' A polygon with zero area is skipped entirely and adds nothing.
        If Math.Abs(Mod_Math.Region_Area(U.X, U.Y, BPA)) <> 0 Then

            Array_Copy(U.X, Xp, -1)
            Array_Copy(U.Y, Yp, -1)
            ' Works on copies, so U's own vertices are not moved. The copies are transformed about
            ' the first point (X(0), Y(0)) using the angle converted to degrees.
            TransformCoordinatesXref(Xp, Yp, X(0), Y(0), THETArad * 180 / Math.PI, True)
            FindMaxMinOfArray(Xp, Xmax, Xmin)
            FindMaxMinOfArray(Yp, Ymax, Ymin)

            ' nX is a Double and is not rounded, so DXr comes out exactly DXmin unless the count
            ' is below nMin. For a width of 2 with DXmin 0.25 and nMin 5, nX is 8 and DXr is 0.25.
            ' For a width of 1, nX would be 4, so it is raised to 5 and DXr becomes 0.2.
            nX = (Xmax - Xmin) / DXmin
            DXr = (Xmax - Xmin) / nX
            If nX < nMin Then
                nX = nMin
                DXr = (Xmax - Xmin) / nX
            End If

            nY = (Ymax - Ymin) / DXmin
            DYr = (Ymax - Ymin) / nY
            If nY < nMin Then
                nY = nMin
                DYr = (Ymax - Ymin) / nY
            End If

            ' Each cell carries the cell area times the stage pressure. A 0.2 by 0.2 cell under 10
            ' units of pressure gives DA = 0.4.
            DA = DXr * DYr * U.qZ(NN)


            i2 = X.GetUpperBound(0)

            ' X steps across cell centres, from half a cell inside the left edge to half a cell
            ' inside the right edge.
            For XX = Xmin + DXr / 2 To Xmax - DXr / 2 Step DXr
                Try

                    ' Returns the polygon's crossings with the vertical line at XX in pairs, each
                    ' pair bounding one inside span. The True flags are passed through to
                    ' Inter_ClosedPath_MultiYatX.
                    BP = Inter_ClosedPath_MultiYatX(Xp, Yp, Xint, XX, True, True) 'INTERSECTION POINTS OF THE VERTICAL LINE AT XX

                Catch ex As Exception
                    BP = False

                End Try
                If BP Then
                    Try
                        i1 = Xint.GetUpperBound(0)
                    Catch ex As Exception
                        i1 = -1
                    End Try
                    If i1 >= 1 Then
                        For i = 0 To i1 Step 2
                            ' The step is negative, so within each pair the first crossing is the
                            ' upper one. YY runs from half a cell below it down to half a cell
                            ' above the lower one.
                            For YY = Xint(i) - DYr / 2 To Xint(i + 1) + DYr / 2 Step -DYr
                                Yloop += 1
                                For J = 0 To i2
                                    Try
                                        ks2 = 0
                                        ' For THETArad 0 the cosine is 1 and the sine is 0, so
                                        ' difX is the plain X offset from point 0 and difY is 0.
                                        Dim difX As Double = (X(J) - X(0)) * Math.Cos(THETArad)
                                        Dim difY As Double = (Y(J) - Y(0)) * Math.Sin(THETArad)
                                        'POINT LOAD METHOD
                                        ks2 = MOD_DeepCalculator.DeepCalculatorSimple.Point_Load_Boussinesq_Sx_3D(DA, XX, YY, U.Z(NN), difX, difY, Z(J), v(J), 0)
                                    Catch ex As Exception
                                        ks2 = 0
                                    End Try


                                    ' A failed point-load call adds 0 for that cell and point and
                                    ' does not stop the loop.
                                    qX(J) += ks2 * LF
                                Next
                            Next
                        Next
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Adds the vertical effect of U at stage MyN1 to qZ(J), using the same cell split as the Qx
    ''' routine but in untransformed plan coordinates. A point whose elevation exactly equals the
    ''' surcharge elevation is not passed to the point-load formula. It receives the full stage
    ''' pressure, times LF, from the one cell that contains it.
    ''' </summary>
    Public Sub CALC_UniformAreaSurchargeQz(ByRef MyN1 As Integer, ByRef qZ() As Double, ByRef X() As Double, ByRef Y() As Double, ByRef Z() As Double, ByRef v() As Double, ByRef U As UniformAreaSurcharge, ByRef DXmin As Double, ByRef nMin As Double, ByRef LF As Double)
        Dim i As Integer, DXr As Double, nX As Double, nY As Double, DYr As Double
        Dim XX As Double, YY As Double, Xmax As Double, Xmin As Double, Ymax As Double, Ymin As Double, DA As Double
        Dim NN As Integer = Math.Min(MyN1, U.IsActive.GetUpperBound(0))

        Dim i2 As Integer, i1 As Integer
        Dim BP As Boolean

        Dim Xint() As Double

        Dim ks2 As Double
        Dim J As Integer, Yloop As Integer

        Dim BPA As Boolean = True
        If Math.Abs(Region_Area(U.X, U.Y, BPA)) <> 0 Then

            FindMaxMinOfArray(U.X, Xmax, Xmin)
            FindMaxMinOfArray(U.Y, Ymax, Ymin)

            nX = (Xmax - Xmin) / DXmin
            DXr = (Xmax - Xmin) / nX
            If nX < nMin Then
                nX = nMin
                DXr = (Xmax - Xmin) / nX
            End If

            nY = (Ymax - Ymin) / DXmin
            DYr = (Ymax - Ymin) / nY
            If nY < nMin Then
                nY = nMin
                DYr = (Ymax - Ymin) / nY
            End If

            DA = DXr * DYr * U.qZ(NN)

            i2 = X.GetUpperBound(0)

            For XX = Xmin + DXr / 2 To Xmax - DXr / 2 Step DXr
                Try
                    BP = Inter_ClosedPath_MultiYatX(U.X, U.Y, Xint, XX, True, True) 'INTERSECTION POINTS OF THE VERTICAL LINE AT XX

                Catch ex As Exception
                    BP = False

                End Try
                If BP Then
                    Try
                        i1 = Xint.GetUpperBound(0)
                    Catch ex As Exception
                        i1 = -1
                    End Try
                    If i1 >= 1 Then
                        For i = 0 To i1 Step 2
                            For YY = Xint(i) - DYr / 2 To Xint(i + 1) + DYr / 2 Step -DYr
                                Yloop += 1
                                For J = 0 To i2
                                    ks2 = 0
                                    ' This is an exact Double comparison, so only a point given
                                    ' precisely the surcharge elevation takes the direct-pressure
                                    ' branch.
                                    If Z(J) = U.Z(NN) Then

                                        ' The cell test is half-open in Y and closed in X. With a
                                        ' cell centre (1.0, 2.1) and 0.2 cells, a point at (1.05,
                                        ' 2.05) counts, but one at Y 2.0 does not, since 2.0 is
                                        ' not above 2.0.
                                        If Y(J) <= YY + DYr / 2 And Y(J) > YY - DYr / 2 Then

                                            If X(J) >= XX - DXr / 2 And X(J) <= XX + DXr / 2 Then
                                                ks2 = U.qZ(NN)
                                            End If
                                        End If
                                    Else

                                        Try
                                            'POINT LOAD METHOD
                                            ks2 = MOD_DeepCalculator.DeepCalculatorSimple.Point_Load_Boussinesq_Sz_3D(DA, XX, YY, U.Z(NN), X(J), Y(J), Z(J), v(J), 0)
                                        Catch ex As Exception
                                            ks2 = 0
                                        End Try

                                    End If

                                    qZ(J) += ks2 * LF
                                Next
                            Next
                        Next
                    End If
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Two-dimensional version of CALC_UniformAreaSurchargeQz for grids of points. Every cell is
    ''' tested against every (J, K) point, and X, Y, Z, v and qZ must all share both upper bounds.
    ''' </summary>
    Public Sub CALC_UniformAreaSurchargeQzArray(ByRef MyN1 As Integer, ByRef qZ(,) As Double, ByRef X(,) As Double, ByRef Y(,) As Double, ByRef Z(,) As Double, ByRef v(,) As Double, ByRef U As UniformAreaSurcharge, ByRef DXmin As Double, ByRef nMin As Double, ByRef LF As Double)
        Dim i As Integer, DXr As Double, nX As Double, nY As Double, DYr As Double
        Dim XX As Double, YY As Double, Xmax As Double, Xmin As Double, Ymax As Double, Ymin As Double, DA As Double
        Dim NN As Integer = Math.Min(MyN1, U.IsActive.GetUpperBound(0))

        Dim i2 As Integer, i1 As Integer, j2 As Integer
        Dim BP As Boolean

        Dim Xint() As Double

        Dim ks2 As Double
        Dim J As Integer, Yloop As Integer

        Dim BPA As Boolean = True

        If Math.Abs(Region_Area(U.X, U.Y, BPA)) <> 0 Then

            FindMaxMinOfArray(U.X, Xmax, Xmin)
            FindMaxMinOfArray(U.Y, Ymax, Ymin)

            nX = (Xmax - Xmin) / DXmin
            DXr = (Xmax - Xmin) / nX
            If nX < nMin Then
                nX = nMin
                DXr = (Xmax - Xmin) / nX
            End If

            nY = (Ymax - Ymin) / DXmin
            DYr = (Ymax - Ymin) / nY
            If nY < nMin Then
                nY = nMin
                DYr = (Ymax - Ymin) / nY
            End If

            DA = DXr * DYr * U.qZ(NN)

            ' The grid bounds come from X, so the other arrays are indexed with the same limits.
            i2 = X.GetUpperBound(0)
            j2 = X.GetUpperBound(1)

            For XX = Xmin + DXr / 2 To Xmax - DXr / 2 Step DXr
                Try
                    BP = Inter_ClosedPath_MultiYatX(U.X, U.Y, Xint, XX, True, True) 'INTERSECTION POINTS OF THE VERTICAL LINE AT XX

                Catch ex As Exception
                    BP = False

                End Try
                If BP Then
                    Try
                        i1 = Xint.GetUpperBound(0)
                    Catch ex As Exception
                        i1 = -1
                    End Try
                    If i1 >= 1 Then
                        For i = 0 To i1 Step 2
                            For YY = Xint(i) - DYr / 2 To Xint(i + 1) + DYr / 2 Step -DYr
                                Yloop += 1
                                For J = 0 To i2

                                    For K = 0 To j2
                                        ks2 = 0
                                        If Z(J, K) = U.Z(NN) Then

                                            If Y(J, K) <= YY + DYr / 2 And Y(J, K) > YY - DYr / 2 Then

                                                If X(J, K) >= XX - DXr / 2 And X(J, K) <= XX + DXr / 2 Then
                                                    ks2 = U.qZ(NN)
                                                End If
                                            End If
                                        Else

                                            Try
                                                'POINT LOAD METHOD
                                                ks2 = MOD_DeepCalculator.DeepCalculatorSimple.Point_Load_Boussinesq_Sz_3D(DA, XX, YY, U.Z(NN), X(J, K), Y(J, K), Z(J, K), v(J, K), 0)
                                            Catch ex As Exception
                                                ks2 = 0
                                            End Try

                                        End If

                                        qZ(J, K) += ks2 * LF
                                    Next
                                Next
                            Next
                        Next
                    End If
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Draws a surcharge in plan with a dotted-diamond hatch in its own colour and a red outline,
    ''' using the same pixel mapping as the class's DrawPlan. Unlike those overloads, it always
    ''' draws the label, whatever the scale. An inactive stage switches to light grey and a
    ''' BlanchedAlmond label.
    ''' </summary>
    Public Sub UniformSurcharge_DrawPlan(ByRef g As Drawing.Graphics, ByRef S As UniformAreaSurcharge, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double, ByRef MyI As ProjectInformation)
        Dim BSUR As New Drawing.Drawing2D.HatchBrush(Drawing.Drawing2D.HatchStyle.DottedDiamond, S.MyColor, Color.Empty) 'DottedDiamond
        Dim cpen As New Pen(Color.Red)
        Dim i As Integer, Xs As Integer, NNN As Integer, MyNN As Integer = S.X.GetUpperBound(0)
        Dim Xpoly(MyNN) As Integer, YPOLY(MyNN) As Integer, tempS As String
        Dim myFont As New Font("Verdana", 8, FontStyle.Bold)
        Dim sbrushT As New SolidBrush(Color.Black)
        NNN = Math.Min(MyN, S.IsActive.GetUpperBound(0))
        If Not S.IsActive(NNN) Then
            ' The first brush is disposed before being replaced, so only one hatch brush is left
            ' to dispose at the end.
            BSUR.Dispose()
            BSUR = New Drawing.Drawing2D.HatchBrush(Drawing.Drawing2D.HatchStyle.DottedDiamond, Color.LightGray, Color.Empty) 'DottedDiamond
            sbrushT.Color = Color.Black
            cpen.Color = Color.LightGray
            sbrushT.Color = Color.BlanchedAlmond
        End If
        Dim MYSUR As New Drawing2D.GraphicsPath
        For i = 0 To MyNN
            Xpoly(i) = CInt(MyXo + (S.X(i) - MyG.Xmin) * MyG.ScaleX)
            YPOLY(i) = CInt(MyYo + (MyG.Ymax - S.Y(i)) * MyG.ScaleY)
        Next
        For i = 0 To MyNN - 1
            MYSUR.AddLine(Xpoly(i), YPOLY(i), Xpoly(i + 1), YPOLY(i + 1))
        Next
        MYSUR.AddLine(Xpoly(MyNN), YPOLY(MyNN), Xpoly(0), YPOLY(0))
        g.FillPath(BSUR, MYSUR)
        g.DrawPath(cpen, MYSUR)
        Xs = CInt(0.5 * (Xpoly(0) + Xpoly(1)) - 40)
        tempS = S.Name & " q=" & Math.Round(S.qZ(NNN), 2) & " " & MyI.UnitS
        g.DrawString(tempS, myFont, sbrushT, Xpoly(0) - 20, YPOLY(0))
        BSUR.Dispose()
        cpen.Dispose()
        myFont.Dispose()
        sbrushT.Dispose()
        MYSUR.Dispose()
    End Sub
    ''' <summary>
    ''' Draws the surcharge in a vertical section. It finds where the section line through (Xint,
    ''' Yint) at THETArad crosses the polygon, the same way InteresectedPointList does. For each
    ''' inside span it draws arrows at the stage elevation, arrow length = pressure rounded to 3
    ''' decimals times SCLload pixels, and joins them with lines at the base and the top. It returns
    ''' False when no crossing is found and True otherwise, even when the span is off the graph and
    ''' nothing is drawn.
    ''' </summary>
    Public Function UniformSurcharge_Draw(ByRef MyN1 As Integer, ByRef g As Drawing.Graphics, ByRef MySU As UniformAreaSurcharge, ByRef Yint As Double, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByVal SCLload As Double, ByRef MyFont As Font, ByRef THETArad As Double, ByRef Xint As Double, Optional ByVal OptDrawText As Boolean = True) As Boolean
        Dim i As Integer
        Dim Xs As Integer

        Dim q As Double = SCLload
        Dim R1 As Integer = 8
        Dim PenD As New Pen(Color.DimGray)
        Dim sbrushT As New SolidBrush(Color.Red)
        Dim MyGsX As Double = MyG.ScaleX
        Dim MyGsY As Double = MyG.ScaleY

        Dim Xi As Integer
        Dim BP As Boolean

        ' The stage index is clamped to the last stored stage, as in the other routines.
        Dim NN As Integer = Math.Min(MyN1, MySU.IsActive.GetUpperBound(0))
        Dim XX() As Double, YY() As Double, Xarray() As Double
        Dim MyN As Integer
        Try
            MyN = MySU.X.GetUpperBound(0)
            ReDim XX(MyN + 1), YY(MyN + 1)
            For i = 0 To MyN
                XX(i) = MySU.X(i)
                YY(i) = MySU.Y(i)
            Next
            XX(MyN + 1) = MySU.X(0)
            YY(MyN + 1) = MySU.Y(0)

            If THETArad <> 0 Then


                Dim theLine As New CalnotoCad.slineType(Xint - 10000 * Math.Cos(THETArad), Yint - 10000 * Math.Sin(THETArad), Xint + 10000 *
                                   Math.Cos(THETArad), Yint + 10000 * Math.Sin(THETArad), "0", "ByLayer")
                Dim listOfLines As New List(Of CalnotoCad.slineType)
                Dim pl As New CalnotoCad.sPolylineType
                For i = 0 To MyN
                    Dim VER As New CalnotoCad.sVertexType(XX(i), YY(i), 0)
                    pl.addVertex(VER)
                Next
                pl.closed = True

                Dim int As List(Of CalnotoCad.sVertexType) = pl.calcIntersectPointsWithLine(theLine)
                If int Is Nothing Then Return False
                If int.Count = 0 Then
                    Return False
                End If
                ReDim Xarray(int.Count - 1)
                For i = 0 To int.Count - 1
                    int(i).move(-Xint, -Yint, 0)
                    int(i).rotateRad(THETArad)
                    int(i).move(Xint, Yint, 0)
                    Xarray(i) = int(i).x
                Next
                If Xarray(0) > Xarray(int.Count - 1) Then
                    MOD_Math.Array_ReverseOrder(Xarray)
                End If

                BP = True
            Else

                ' X and Y are passed swapped, so the crossings with Y = Yint are read as X
                ' positions along the section.
                BP = Inter_ClosedPath_MultiYatX(YY, XX, Xarray, Yint, True)
            End If

            If BP Then
                If Xarray(0) = Xarray(1) Then
                    MOD_Math.Array_RemoveItem(Xarray, 0)
                End If


            End If
        Catch ex As Exception

        End Try




        ' An exception before BP is set leaves it False, so any failure in the search also returns
        ' False.
        If Not BP Then Return False
        If Xarray.GetUpperBound(0) >= 1 Then
            ' The elevation must lie in [Ymin, Ymax) of the graph, and the span is skipped only
            ' when both ends fall on the same side outside the X limits.
            If Not (MySU.Z(NN) >= MyG.Ymax Or MySU.Z(NN) < MyG.Ymin) Then
                'CHECK IF X INSIDE GRAPH LIMITS
                MyN = Xarray.GetUpperBound(0)
                If Not (Xarray(0) <= MyG.Xmin And Xarray(MyN) <= MyG.Xmin) Then
                    If Not (Xarray(0) >= MyG.Xmax And Xarray(MyN) >= MyG.Xmax) Then

                        'IS INSIDE GRAPH
                        Dim k As Integer, Xrf As Double
                        ' A reversed axis measures from the maximum with sign -1. With ReverseX
                        ' off, Xmin 0, scale 10 and Xo 50, a crossing at 3 maps to pixel 80.
                        If MyG.ReverseX Then
                            k = -1
                            Xrf = MyG.Xmax
                        Else
                            k = 1
                            Xrf = MyG.Xmin
                        End If
                        Dim K2 As Integer, Yrf2 As Double
                        If MyG.ReverseY Then
                            K2 = -1
                            Yrf2 = MyG.Ymax
                        Else
                            K2 = 1
                            Yrf2 = MyG.Ymin
                        End If

                        PenD.Width = 1
                        Xi = CInt(Xo + (Xarray(0) - Xrf) * k * MyGsX)
                        ' Every arrow sits on this pixel row, which is the stage elevation mapped
                        ' with the Y-axis direction chosen above.
                        Dim Yi2 As Integer = CInt(Yo + (MySU.Z(NN) - Yrf2) * K2 * MyGsY)
                        PenD.Color = MySU.MyColor
                        If MySU.IsActive(NN) Then
                            PenD.Color = MySU.MyColor
                            PenD.Width = 2
                            PenD.DashStyle = Drawing2D.DashStyle.Solid
                            sbrushT.Color = Color.DimGray
                        Else
                            PenD.Color = Color.DimGray
                            PenD.Width = 1
                            PenD.DashStyle = Drawing2D.DashStyle.Dash
                        End If

                        Dim tempS As String = CStr(Math.Round(MySU.qZ(NN), 3))
                        If OptDrawText = False Then tempS = " "

                        ' The top line sits fload pixels above the base row. A pressure of 10 with
                        ' SCLload 2 gives arrows 20 pixels long.
                        Dim fload As Double = Math.Round(MySU.qZ(NN), 3) * q
                        Dim Yi3 As Integer = CInt(Yi2 - fload)

                        ' Crossings are taken two at a time, each pair bounding one loaded span.
                        For l = 0 To Xarray.GetUpperBound(0) Step 2
                            Xi = CInt(Xo + (Xarray(l) - Xrf) * k * MyGsX)
                            Xs = CInt(Xo + (Xarray(l + 1) - Xrf) * k * MyGsX)

                            DrawLeader(g, Xi, Yi2, fload, Math.PI / 2, R1, 0, tempS, PenD, MyFont) 'DRAWS THE ARROW
                            DrawLeader(g, Xs, Yi2, fload, Math.PI / 2, R1, 0, tempS, PenD, MyFont) 'DRAWS THE ARROW

                            ' Spans wider than 50 pixels get extra arrows every 50 pixels from the
                            ' left end, as well as the two end arrows.
                            If Math.Abs(Xs - Xi) > 50 Then
                                Dim i2 As Integer = Math.Min(Xi, Xs)
                                Dim k1 As Integer = Math.Max(Xi, Xs)
                                For i = i2 To k1 Step 50
                                    DrawLeader(g, i, Yi2, fload, Math.PI / 2, R1, 0, tempS, PenD, MyFont)
                                Next

                            End If

                            g.DrawLine(PenD, Xi, Yi3, Xs, Yi3)
                            g.DrawLine(PenD, Xi, Yi2, Xs, Yi2)
                        Next

                    End If
                End If
            End If

        End If
        Return True


    End Function
    ''' <summary>
    ''' Draws the same section arrows as UniformSurcharge_Draw for one span given directly by x1 and
    ''' x2, with no intersection search. The pressure label is always shown.
    ''' </summary>
    Public Sub UniformSurcharge_Draw_SpecifiedX1X2(ByRef MyN1 As Integer, ByRef g As Drawing.Graphics, ByRef MySU As UniformAreaSurcharge, ByRef Yint As Double, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByVal SCLload As Double, ByRef MyFont As Font, ByRef x1 As Double, ByRef x2 As Double)
        Dim i As Integer
        Dim Xs As Integer

        Dim q As Double = SCLload
        Dim R1 As Integer = 8
        Dim PenD As New Pen(Color.DimGray)
        Dim sbrushT As New SolidBrush(Color.Red)
        Dim MyGsX As Double = MyG.ScaleX
        Dim MyGsY As Double = MyG.ScaleY

        Dim Xi As Integer

        Dim NN As Integer = Math.Min(MyN1, MySU.IsActive.GetUpperBound(0))
        ' A fixed two-element array, so the pair loop below runs once.
        Dim Xint(1) As Double
        Xint(0) = x1
        Xint(1) = x2

        If Xint.GetUpperBound(0) >= 1 Then
            If Not (MySU.Z(NN) >= MyG.Ymax Or MySU.Z(NN) < MyG.Ymin) Then
                'CHECK IF X INSIDE GRAPH LIMITS
                Dim N As Integer = Xint.GetUpperBound(0)
                If Not (Xint(0) <= MyG.Xmin And Xint(N) <= MyG.Xmin) Then
                    If Not (Xint(0) >= MyG.Xmax And Xint(N) >= MyG.Xmax) Then

                        'IS INSIDE GRAPH
                        Dim k As Integer, Xrf As Double
                        If MyG.ReverseX Then
                            k = -1
                            Xrf = MyG.Xmax
                        Else
                            k = 1
                            Xrf = MyG.Xmin
                        End If
                        Dim K2 As Integer, Yrf2 As Double
                        If MyG.ReverseY Then
                            K2 = -1
                            Yrf2 = MyG.Ymax
                        Else
                            K2 = 1
                            Yrf2 = MyG.Ymin
                        End If

                        PenD.Width = 1
                        Xi = CInt(Xo + (Xint(0) - Xrf) * k * MyGsX)
                        Dim Yi2 As Integer = CInt(Yo + (MySU.Z(NN) - Yrf2) * K2 * MyGsY)
                        PenD.Color = MySU.MyColor
                        If MySU.IsActive(NN) Then
                            PenD.Color = MySU.MyColor
                            PenD.Width = 2
                            PenD.DashStyle = Drawing2D.DashStyle.Solid
                            sbrushT.Color = Color.DimGray
                        Else
                            PenD.Color = Color.DimGray
                            PenD.Width = 1
                            PenD.DashStyle = Drawing2D.DashStyle.Dash
                        End If

                        ' The rounded pressure is turned into the label text by implicit
                        ' conversion.
                        Dim tempS As String = Math.Round(MySU.qZ(NN), 3)

                        Dim fload As Double = Math.Round(MySU.qZ(NN), 3) * q
                        Dim Yi3 As Integer = CInt(Yi2 - fload)

                        For l = 0 To Xint.GetUpperBound(0) Step 2
                            Xi = CInt(Xo + (Xint(l) - Xrf) * k * MyGsX)
                            Xs = CInt(Xo + (Xint(l + 1) - Xrf) * k * MyGsX)

                            DrawLeader(g, Xi, Yi2, fload, Math.PI / 2, R1, 0, tempS, PenD, MyFont) 'DRAWS THE ARROW
                            DrawLeader(g, Xs, Yi2, fload, Math.PI / 2, R1, 0, tempS, PenD, MyFont) 'DRAWS THE ARROW

                            If Math.Abs(Xs - Xi) > 50 Then
                                Dim i2 As Integer = Math.Min(Xi, Xs)
                                Dim k1 As Integer = Math.Max(Xi, Xs)
                                For i = i2 To k1 Step 50
                                    DrawLeader(g, i, Yi2, fload, Math.PI / 2, R1, 0, tempS, PenD, MyFont)
                                Next

                            End If

                            g.DrawLine(PenD, Xi, Yi3, Xs, Yi3)
                            g.DrawLine(PenD, Xi, Yi2, Xs, Yi2)
                        Next

                    End If
                End If
            End If

        End If

    End Sub


    ''' <summary>
    ''' Adds the surcharge's stresses at stage MyN1 to wall MyW, for wall points from the
    ''' surcharge's level down to the last one. The wall index must match, or U.Windex must be -1,
    ''' and the surcharge must be active at the clamped stage. Results go into column MyN1 of QpresI
    ''' and QpresJ, so repeated calls add up. Any exception in the placement is swallowed and leaves
    ''' whatever rows were already added.
    ''' </summary>
    Public Sub UniformSurcharge_PlaceToWall(ByRef MyN1 As Integer, ByRef U As UniformAreaSurcharge, ByRef ST As Stage, ByRef MyW As WallResults, ByRef Windex As Integer, ByRef MyU As Integer, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef DR_Side As Integer, ByRef EchoString As String, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef P3 As Project3D_Deep)
        If Windex = U.Windex Or U.Windex = -1 Then
            Dim I As Integer
            Dim NN As Integer = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
            If U.IsActive(NN) Then

                ' The level used is the lower of the surface elevation at the wall and the
                ' surcharge elevation.
                Dim ZH As Double = Math.Min(Y_SurfaceNoWalls(MyW.x, ST), U.Z(NN))

                Dim ZReal As Double = ZH

                Dim pLF As Double = 1
                ' The factor comes from LoadFactor_UniformAreaSurcharge and is then multiplied by
                ' ST.mElasticLoads before being passed on as LF.
                pLF = LoadFactor_UniformAreaSurcharge(NN, U, MyIndex, DS, ST, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor)
                pLF *= ST.mElasticLoads

                Dim qxs() As Double, qZs() As Double, Zis() As Double
                Dim nXp() As Double, nYp() As Double, Yps() As Double, Xis() As Double
                Dim NP As Integer
                Dim X1 As Double
                Dim Nmin As Integer
                Dim TEm As Double = 1
                Nmin = 5
                ' The cell size is 1 for MyU below 2, otherwise 0.25 times the ratio of
                ' UnitConvert(1).L to UnitConvert(MyU - 1).L. At least five cells are used each
                ' way.
                If MyU >= 2 Then TEm = 0.25 * UnitConvert(1).L / UnitConvert(MyU - 1).L

                ReDim Xis(0)
                Xis(0) = U.X(0)
                ReDim Yps(0)
                Yps(0) = U.Y(0)
                Dim xr As Double = MyW.RES.x
                Dim yr As Double = MyW.RES.y
                ' Only the first vertex is rotated, about (MyW.x, MyW.y) by minus the section
                ' angle, and only when the wall's xAxisRAD is nonzero. The result is used just to
                ' pick the wall side.
                If MyW.RES.xAxisRAD <> 0 Then Rotate_Coordinates(Xis(0), Yps(0), MyW.x, MyW.y, -RAD(DS.AngleFromY))

                Dim iA As Integer, e As Integer
                Dim jCalc As Integer

                Try
                    ' A first vertex at or left of the wall's x puts the surcharge on the e = -1
                    ' side, otherwise on the e = 1 side. Both branches look up the starting point
                    ' from the same level.
                    If Xis(0) <= MyW.RES.x Then
                        iA = MyW.Find_iAtEL(ZH)
                        X1 = MyW.RES.x
                        e = -1
                    Else
                        iA = MyW.Find_iAtEL(ZReal)
                        e = 1

                    End If
                    ' If the starting index is the last one or beyond, there are no points below
                    ' to load and the routine returns.
                    If iA >= MyW.QpresI.GetUpperBound(0) Then Exit Sub
                    NP = MyW.QpresI.GetUpperBound(0) - iA
                    ' Reallocating Xis and Yps discards the rotated vertex. Every wall point gets
                    ' the wall's RES coordinates in plan and its own elevation and Poisson values.
                    ReDim qxs(NP), qZs(NP), nXp(NP), nYp(NP), Zis(NP), Xis(NP), Yps(NP)

                    For I = 0 To NP
                        jCalc = I + iA
                        Zis(I) = MyW.RES.EL(jCalc)

                        Xis(I) = xr
                        Yps(I) = yr
                        nXp(I) = MyW.nPoissonI(jCalc)
                        nYp(I) = MyW.nPoissonJ(jCalc)
                    Next

                    ' Both results come from the Qx routine with the same section angle. One call
                    ' uses the nPoissonI values and the other the nPoissonJ values, and they fill
                    ' qxs and qZs.
                    CALC_UniformAreaSurchargeQx(NN, qxs, Xis, Yps, Zis, nXp, U, TEm, Nmin, pLF, RAD(DS.AngleFromY))
                    CALC_UniformAreaSurchargeQx(NN, qZs, Xis, Yps, Zis, nYp, U, TEm, Nmin, pLF, RAD(DS.AngleFromY))
                    For I = 0 To NP
                        jCalc = I + iA

                        ' Negative results are dropped, and on the e = 1 side the sign is flipped.
                        ' A value of 3 becomes 3 or -3, and -2 becomes 0 on either side.
                        Select Case e
                            Case -1
                                qxs(I) = Math.Max(qxs(I), 0)
                                qZs(I) = Math.Max(qZs(I), 0)
                            Case 1
                                qxs(I) = -Math.Max(qxs(I), 0)
                                qZs(I) = -Math.Max(qZs(I), 0)
                        End Select
                        MyW.QpresI(jCalc, MyN1) += qxs(I)
                        MyW.QpresJ(jCalc, MyN1) += qZs(I)
                    Next
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Building variant of UniformSurcharge_PlaceToWall. It does no wall-index check, takes the
    ''' load factor directly (still multiplied by ST.mElasticLoads), and picks the side from the
    ''' first vertex transformed about the wall instance by THETAdeg. On the e = 1 side the points
    ''' sit at MyWi.X + MyWi.W; on the other side at the wall's RES x.
    ''' </summary>
    Public Sub UniformSurcharge_PlaceToWallBLDG(ByRef MyN1 As Integer, ByRef U As UniformAreaSurcharge, ByRef ST As Stage, ByRef MyW As WallResults, ByRef MyU As Integer, ByVal LoadFactorM As Double, ByRef MyWi As WallInstance, ByRef THETAdeg As Double)
        Dim I As Integer, MyNp1 As Integer
        Dim NN As Integer = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        If U.IsActive(NN) Then

            Dim ZH As Double = Math.Min(Y_SurfaceNoWalls(MyW.RES.x, ST), U.Z(NN))
            Dim ZReal As Double = ZH

            ' LoadFactorM is passed ByVal, so this scaling does not reach the caller.
            LoadFactorM *= ST.mElasticLoads

            Dim qxs() As Double, qZs() As Double, Zis() As Double
            Dim nXp() As Double, nYp() As Double, Yps() As Double, Xis() As Double
            Dim NP As Integer
            Dim X1 As Double
            Dim Nmin As Integer
            Dim e As Integer, jCalc As Integer
            Dim TEm As Double = 1
            Nmin = 5
            If MyU >= 2 Then TEm = 0.25 * UnitConvert(1).L / UnitConvert(MyU - 1).L
            Try
                Dim Xint As Double = U.X(0)
                ' With a zero angle the untransformed first vertex decides the side.
                If THETAdeg <> 0 Then
                    ReDim Xis(0)
                    Xis(0) = U.X(0)
                    ReDim Yps(0)
                    Yps(0) = U.Y(0)
                    TransformCoordinatesXref(Xis, Yps, MyWi.X, MyWi.Y, THETAdeg, False)
                    Xint = Xis(0)
                End If
                If Xint <= MyW.RES.x Then
                    MyNp1 = MyW.Find_iAtEL(ZH)
                    X1 = MyW.RES.x
                    e = -1
                Else
                    MyNp1 = MyW.Find_iAtEL(ZReal)
                    X1 = MyWi.X + MyWi.W
                    e = 1

                End If
                If MyNp1 >= MyW.QpresI.GetUpperBound(0) Then Exit Sub
                Dim THETArad As Double = RAD(THETAdeg)


                NP = MyW.QpresI.GetUpperBound(0) - MyNp1
                ReDim qxs(NP), qZs(NP), nXp(NP), nYp(NP), Zis(NP), Xis(NP), Yps(NP)
                For I = 0 To NP
                    jCalc = I + MyNp1
                    Zis(I) = MyW.RES.EL(jCalc)

                    Xis(I) = X1
                    Yps(I) = MyW.RES.y
                    nXp(I) = MyW.nPoissonI(jCalc)
                    nYp(I) = MyW.nPoissonJ(jCalc)
                Next

                ' Both calls pass the angle in radians, which the Qx routine uses to transform the
                ' polygon about the first wall point.
                CALC_UniformAreaSurchargeQx(NN, qxs, Xis, Yps, Zis, nXp, U, TEm, Nmin, LoadFactorM, THETArad)
                CALC_UniformAreaSurchargeQx(NN, qZs, Xis, Yps, Zis, nYp, U, TEm, Nmin, LoadFactorM, THETArad)
                For I = 0 To NP
                    jCalc = I + MyNp1
                    Select Case e
                        Case -1
                            qxs(I) = Math.Max(qxs(I), 0)
                            qZs(I) = Math.Max(qZs(I), 0)
                        Case 1
                            qxs(I) = -Math.Max(qxs(I), 0)
                            qZs(I) = -Math.Max(qZs(I), 0)
                    End Select
                    MyW.QpresI(jCalc, MyN1) += qxs(I)
                    MyW.QpresJ(jCalc, MyN1) += qZs(I)
                Next
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Tests whether the section point (X, Z) lies on the surcharge. Z must be within DZ of the
    ''' stage elevation. X must then fall inside one of the spans where the horizontal line Y = Yint
    ''' crosses the polygon. DZ is 1 by default, 0.3 for MyU 2, and 0.3 scaled by the UnitConvert
    ''' ratio for larger MyU. A Nothing IsActive array returns False at once.
    ''' </summary>
    Public Function Detect_UniformSurcharge_AtXYZ(ByRef U As UniformAreaSurcharge, ByVal MyN1 As Integer, ByVal X As Double, ByVal Z As Double, ByRef Yint As Double, ByRef MyU As Integer) As Boolean
        Dim DZ As Double = 1
        If MyU = 2 Then
            DZ = 0.3
        ElseIf MyU > 2 Then
            DZ = 0.3 * UnitConvert(1).L / UnitConvert(MyU - 1).L
        End If

        Dim i As Integer, N As Integer, NN As Integer
        Dim Xint() As Double
        Dim BP2Bu As Boolean = False
        Dim ks As Boolean = False

        Try
            NN = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        Catch ex As Exception
            Return ks
        End Try
        ' With a stage elevation of 10 and DZ 0.3, Z = 10.2 goes on to the span test and Z = 10.4
        ' returns False.
        If Z > U.Z(NN) + DZ Or Z < U.Z(NN) - DZ Then
            ks = False
        Else

            Try
                ' X and Y are swapped again so the crossings are read as X values along Y = Yint.
                BP2Bu = Inter_ClosedPath_MultiYatX(U.Y, U.X, Xint, Yint, True, True)
            Catch ex As Exception
                BP2Bu = False
            End Try
            ' When no crossings are found Xint stays Nothing. The span loop then throws, and the
            ' catch leads to a False result.
            If BP2Bu Then

                N = Xint.GetUpperBound(0)

                If N < 1 Then Return ks
            End If
            Try
                ' Each pair is ordered with Min and Max, so the test works whichever way the
                ' crossings are listed.
                For i = 0 To N Step 2
                    If (X >= Math.Min(Xint(i), Xint(i + 1)) And X <= Math.Max(Xint(i), Xint(i + 1))) Then
                        ks = True
                        Return ks
                    End If
                Next
            Catch ex As Exception

            End Try
        End If
        Return ks
    End Function
    Public Function Detect_UniformSurcharges(ByRef U() As UniformAreaSurcharge, ByVal MyN1 As Integer, ByVal X As Double, ByVal Z As Double, ByRef Yint As Double, ByRef MyU As Integer) As Integer
        Dim Index As Integer = -1
        Try
            ' Returns the first matching surcharge's index, so overlapping surcharges resolve to
            ' the lowest index. Without a match, or with a Nothing array, the result is -1.
            For i = 0 To U.GetUpperBound(0) 'CHECKS EACH SURCHARGE
                If Detect_UniformSurcharge_AtXYZ(U(i), MyN1, X, Z, Yint, MyU) Then
                    Return i
                End If
            Next
        Catch ex As Exception

        End Try

        Return Index

    End Function
End Module
