''' <summary>
''' Models point loads and multi-axle vehicles whose position, depth, magnitude and activity are
''' held per construction stage, and saves both to XML and to a delimited text format; each writer
''' and its reader must keep the same field order. Drawing and load calculations clamp the requested
''' stage to the last index of IsActive, so any later stage reuses the last defined values. Point
''' loads go through the Boussinesq or AREMA calculators, which add lateral pressures to wall nodes
''' or vertical stresses to grids. Vehicles reuse those calculators by loading a temporary PointLoad
''' with half an axle load at each wheel. Wheel positions in xA, yA and zA are derived, so
''' GenerateCoordinates must run after any change to axles, positions or angles.
''' </summary>
Module MOD_PointLoads

    ''' <summary>
    ''' Represents a point load in a 3D excavation model.
    ''' </summary>
    Public Class PointLoad



        ''' <summary>
        ''' Unique identifier for the point load. Must be clearly different from other names.
        ''' </summary>
        Public Name As String

        ''' <summary>
        ''' Location (X coordinate).
        ''' </summary>
        ''' <remarks>
        '''
        '''--------------------------------------------------------
        ''' CRITICAL NOTE!!! The point load arrangement locations
        ''' are measured in 3D "absolute" coordinates (X,Y located in a 3D plane).
        ''' In contrast, load arrangements are measured in "relative" coordinates with respect
        ''' to the longitudinal axis of the particular wall.
        ''' This is because the wall is a "2D" object, while point load arrangement is a 3D object.
        ''' --------------------------------------------------------
        ''' 
        ''' </remarks>
        Public X As Double

        ''' <summary>
        ''' Location (Y coordinate).
        ''' </summary>
        ''' <remarks>
        '''
        '''--------------------------------------------------------
        ''' CRITICAL NOTE!!! The point load arrangement locations
        ''' are measured in 3D "absolute" coordinates (X,Y located in a 3D plane).
        ''' In contrast, load arrangements are measured in "relative" coordinates with respect
        ''' to the longitudinal axis of the particular wall.
        ''' This is because the wall is a "2D" object, while point load arrangement is a 3D object.
        ''' --------------------------------------------------------
        ''' 
        ''' </remarks>
        Public Y As Double

        ''' <summary>
        ''' Depth array (as a function of stage).
        ''' </summary>
        ''' <remarks>Each stage has a different point load depth. By convention, depth is positive (e.g., 10.5 m). However, a negative depth is also theoretically possible (e.g., a load below the zero elevation datum).</remarks>
        Public Z() As Double

        ''' <summary>
        ''' Activity flag array (as a function of stage).
        ''' </summary>
        Public IsActive() As Boolean  'stages at which the point load is active

        ''' <summary>
        ''' Point load magnitude array (as a function of stage).
        ''' </summary>
        Public Pz() As Double

        ''' <summary>
        ''' Installment type. False = temporary. True = permanent.
        ''' </summary>
        Public IsPerm As Boolean

        ''' <summary>
        ''' Associated wall index.
        ''' </summary>
        Public Windex As Integer

        ''' <summary>
        ''' Fill colour of the plan marker in Draw_Plan and pen colour of an active load in
        ''' PointLoad_Draw2D. It is stored as a signed ARGB integer in both XML and text, and
        ''' FromArgb turns it back into a colour.
        ''' </summary>
        Public MyColor As Color

        Public DetectPath As DetectionPath

#Region "CONSTRUCTORS"

        ''' <summary>
        ''' Initialization of a point load.
        ''' </summary>
        ''' <param name="nST">Upper bound of the stage arrays.</param>
        ''' <param name="tempS">Name of the point load.</param>
        Sub New(nST As Integer, tempS As String)
            ' ReDim with nST gives nST + 1 elements, indices 0 to nST, and the three per-stage
            ' arrays share that upper bound. Other methods depend on this because they take the
            ' bound of IsActive and then index Z and Pz with it. For example, New PointLoad(3,
            ' "A") gives stages 0 to 3, all inactive, with depth 0 and magnitude 0.
            ReDim IsActive(nST)
            ReDim Pz(nST)
            ReDim Z(nST)

            X = 0
            Y = 0
            Name = tempS
            Windex = 0
            IsPerm = False
            ' This is only a default; CopyTo, ReadXML and FromString all overwrite it.
            MyColor = Drawing.Color.OrangeRed
        End Sub

#End Region

#Region "WRITING & READING"
        ''' <summary>
        ''' Writes a group of point loads to XML.
        ''' </summary>
        ''' <param name="w">XML writer.</param>
        ''' <param name="U">Array containing the point loads.</param>
        ''' <param name="GENNAME">Group name (example "POINTLOADS")</param>
        ''' <param name="ID">Subgroup name (example "Wallname").</param>
        Public Shared Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef U() As PointLoad, ByRef GENNAME As String, ByRef ID As String)

            ' The group element carries the ID attribute, then a Number child holding the upper
            ' bound, then one "PointLoad" child per load with its index as ID. ReadXMLArray
            ' allocates its array when it meets Number, so Number must come before the load
            ' children.
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            Dim i As Integer
            Dim n As Integer = -1
            ' The value written is an upper bound, not a count. Three loads write "2", and a
            ' Nothing array writes "-1" followed by no load elements.
            If U IsNot Nothing Then n = U.GetUpperBound(0)
            w.WriteElementString("Number", CStr(n))

            If n >= 0 Then
                For i = 0 To n
                    ' The element name must stay "PointLoad", because ReadXMLArray only recognizes
                    ' that LocalName; the index ID is written but never read back.
                    U(i).WriteToXML(w, "PointLoad", CStr(i))
                Next
            End If

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Writes a point load to XML.
        ''' </summary>
        ''' <param name="w">XML writer.</param>
        ''' <param name="GENNAME">Group name (example "POINTLOAD")</param>
        ''' <param name="ID">Subgroup name (example "Pointloadname").</param>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)

            ' Each field becomes its own child element, and the per-stage arrays go through the
            ' MOD_XML helpers. ReadXML matches these exact element names, so renaming one here
            ' needs the same change there.
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", Name)
            ' Doubles and Booleans are passed where a string is expected, so Visual Basic's
            ' implicit conversion formats them using the current culture. ReadXML converts them
            ' back the same implicit way.
            w.WriteElementString("X", X)
            w.WriteElementString("Y", Y)
            MOD_XML.WriteDoubleArrayToXM(w, "Z", Z, "array")
            MOD_XML.WriteBooleanArrayToXM(w, "IsActive", IsActive, "array")

            MOD_XML.WriteDoubleArrayToXM(w, "Pz", Pz, "array")
            w.WriteElementString("IsPerm", IsPerm)
            w.WriteElementString("Windex", (Windex))

            ' ToArgb packs alpha and RGB into one Integer, which may be negative; ReadXML reverses
            ' it with Color.FromArgb.
            w.WriteElementString("MyColor", MyColor.ToArgb)

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads an array of point loads from XML.
        ''' </summary>
        ''' <param name="wn">Group name (example "POINTLOADS")</param>
        ''' <param name="U">Array containing the point loads to be read.</param>
        Public Shared Sub ReadXMLArray(ByRef wn As System.Xml.XmlNodeList, ByRef U() As PointLoad)
            ' U is reset to Nothing first, so a group whose Number is -1, or that has no Number
            ' element, leaves the caller with Nothing rather than the previous array.
            Dim index_number As Integer = -1
            Dim in_loadCase As Integer = -1
            U = Nothing

            For Each w As System.Xml.XmlNode In wn
                Select Case w.LocalName
                    Case "Number"
                        ' The text is converted implicitly to Integer and used as the upper bound
                        ' written by WriteToXML, so ReDim U(index_number) creates index_number + 1
                        ' empty slots.
                        index_number = w.InnerText
                        If index_number >= 0 Then
                            ReDim U(index_number)
                        End If
                    Case "PointLoad"
                        Dim NEWU As New PointLoad(0, 0)
                        ' Loads fill slots 0, 1, 2 and so on in document order; the ID attribute
                        ' on each element is ignored.
                        in_loadCase = in_loadCase + 1
                        U(in_loadCase) = NEWU
                        ' ReadXML fills the new instance from the children of this element,
                        ' replacing the constructor defaults for every field present.
                        U(in_loadCase).ReadXML(w.ChildNodes)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Reads a point load from XML.
        ''' </summary>
        ''' <param name="wn">Child nodes of the point load element.</param>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)


            ' Children are matched by LocalName in any order. Unknown elements are ignored, and a
            ' field with no element keeps its current value.
            For Each w As System.Xml.XmlNode In wn
                Select Case w.LocalName
                    Case "Name"
                        Name = w.InnerText
                    Case "X"
                        ' The implicit String-to-Double conversion throws InvalidCastException on
                        ' non-numeric text, and this method does not catch it.
                        X = w.InnerText
                    Case "Y"
                        Y = w.InnerText
                    Case "Z"
                        MOD_XML.ReadDoubleArrayFromXML(w, Z)
                    Case "IsActive"
                        MOD_XML.ReadBooleanArrayFromXML(w, IsActive)
                    Case "Pz"
                        MOD_XML.ReadDoubleArrayFromXML(w, Pz)
                    Case "IsPerm"
                        IsPerm = w.InnerText
                    Case "Windex"
                        Windex = w.InnerText
                    Case "MyColor"
                        ' The ARGB text is implicitly converted to Integer before Color.FromArgb
                        ' rebuilds the colour written by WriteToXML.
                        MyColor = Drawing.Color.FromArgb(w.InnerText)

                End Select
            Next
        End Sub

#End Region

#Region "CLONE & COPY"

        ''' <summary>
        ''' Copies from one point load (the source point load) to ANOTHER INSTANCE of a point load (the destination point load).
        ''' </summary>
        ''' <param name="P2">Input-output variable of a point load.</param>
        Public Sub CopyTo(ByRef P2 As PointLoad)
            ' Scalar fields are copied before the Try, so even if the per-stage copy fails, P2
            ' still gets location, name, wall index, permanence and colour.
            P2.X = X
            P2.Y = Y
            P2.IsPerm = IsPerm
            P2.Name = Name
            P2.Windex = Windex
            P2.MyColor = MyColor

            Dim i, n As Integer
            Try
                ' The stage count comes from IsActive, and P2's three arrays are reallocated
                ' without Preserve, so whatever stage count P2 had is discarded. If IsActive is
                ' Nothing, GetUpperBound throws, the exception is swallowed, and P2's arrays are
                ' left untouched.
                n = IsActive.GetUpperBound(0)
                ReDim P2.IsActive(n)
                ReDim P2.Pz(n)
                ReDim P2.Z(n)
                ' Z and Pz are indexed up to the IsActive bound. If either is shorter, the
                ' swallowed exception stops the copy with the earlier entries copied and the rest
                ' left at zero.
                For i = 0 To n
                    P2.IsActive(i) = IsActive(i)
                    P2.Z(i) = Z(i)
                    P2.Pz(i) = Pz(i)

                Next
            Catch ex As Exception

            End Try

        End Sub

#End Region

#Region "MODIFY GEOMETRY"
        ''' <summary>
        ''' Moves the point load in plan.
        ''' </summary>
        ''' <param name="DX">Distance along X.</param>
        ''' <param name="DY">Distance along Y.</param>
        Public Sub MoveCoordXY(DX As Double, DY As Double)
            ' This is a plan-only shift: the per-stage depths in Z are not touched, so a load
            ' keeps its depth history when moved.
            Try
                X += DX
                Y += DY
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Moves the point load up/down.
        ''' </summary>
        ''' <param name="DZ">Movement distance.</param>
        ''' <param name="MyN">Construction stage, where the movement takes place.</param>
        ''' <param name="MoveallB">If True, all stages are affected.</param>
        Public Sub MoveZ(ByRef DZ As Double, ByRef MyN As Integer, ByRef MoveallB As Boolean)
            Try
                ' With MoveallB False, only stage MyN moves; an out-of-range MyN throws, and the
                ' swallowed exception leaves Z unchanged. For example, Z = {2, 3} with DZ = 0.5
                ' becomes {2.5, 3.5} when MoveallB is True, or {2, 3.5} when it is False and MyN =
                ' 1.
                If MoveallB = False Then
                    Z(MyN) += DZ
                Else
                    Dim k As Integer
                    For k = 0 To Z.GetUpperBound(0)
                        Z(k) += DZ
                    Next
                End If
            Catch ex As Exception

            End Try
        End Sub
#End Region

#Region "OUTPUT"

        ''' <summary>
        ''' Converts the point load to a string.
        ''' </summary>
        ''' <param name="DIVS">Divider (recommended "|").</param>
        ''' <returns>Output string.</returns>
        Public Overloads Function ToString(DIVS As String) As String
            ' An empty name is replaced by a single space on the instance itself, so the Name
            ' field is changed as a side effect of writing.
            If Name = "" Then Name = " "

            ' The record layout is: "Name|IsPerm|Windex", then the ARGB colour, then the stage
            ' upper bound, then one "IsActive|Z|Pz" line per stage, then "X|Y", each ending in
            ' CRLF. FromString reads exactly this order. A two-stage example reads "P1|True|2",
            ' colour, "1", "True|3.5|10", "False|3.5|0", "0|4".
            ToString += Name + DIVS + CStr(IsPerm) + DIVS + CStr(Windex) + vbCrLf
            ToString += CStr(MyColor.ToArgb) + vbCrLf


            Dim i, n As Integer
            Try
                ' A load whose IsActive is Nothing writes an upper bound of -1 and no stage lines,
                ' but still writes the final X|Y line so the record stays readable.
                n = IsActive.GetUpperBound(0)
            Catch ex As Exception
                n = -1
            End Try
            ToString += CStr(n) + vbCrLf

            If n >= 0 Then
                For i = 0 To n

                    ' Z and Pz are written using the bound of IsActive, which relies on all three
                    ' arrays having the same size.
                    ToString += CStr(IsActive(i)) + DIVS + CStr(Z(i)) + DIVS + CStr(Pz(i)) + vbCrLf
                Next
            End If

            ToString += CStr(X) + DIVS + CStr(Y) + vbCrLf
        End Function
        ''' <summary>
        ''' Reads the point load from a string.
        ''' </summary>
        ''' <param name="n">Input-output index of the string when initiating its scan.</param>
        ''' <param name="e">Input string.</param>
        ''' <param name="MyVER">Version to be checked for backward compatibility (not used at the moment since first version).</param>
        ''' <param name="DIVS">Divider (recommended "|").</param>
        Public Overloads Sub FromString(ByRef n As Integer, ByRef e As String, MyVER As Double, DIVS As String)
            ' n is a shared cursor into e. Each field runs from n to the next DIVS or CRLF, and n
            ' then moves past the field plus 1 character for DIVS or 2 for CRLF. DIVS is therefore
            ' taken to be one character, and a name must not contain it.
            Dim index2 As Integer = e.IndexOf(DIVS, n)
            ' If the delimiter is missing, IndexOf returns -1 and Substring throws
            ' ArgumentOutOfRangeException. Nothing in this method catches that, so the caller's
            ' handler decides what happens.
            Dim temp_substring As String = e.Substring(n, index2 - n)
            Dim i, NST As Integer

            Name = temp_substring
            ' Trace: for e = "P1|True|2" & CRLF & ..., starting at n = 0, Name is "P1" and n
            ' becomes 3. IsPerm reads "True" and n becomes 8. Windex reads "2", ending at the CRLF
            ' at index 9, so n becomes 11.
            n += temp_substring.Length + 1

            index2 = e.IndexOf(DIVS, n)
            temp_substring = e.Substring(n, index2 - n)
            IsPerm = CBool(temp_substring)
            n += temp_substring.Length + 1

            index2 = e.IndexOf(vbCrLf, n)
            temp_substring = e.Substring(n, index2 - n)
            Windex = CInt(temp_substring)
            n += temp_substring.Length + 2

            index2 = e.IndexOf(vbCrLf, n)
            temp_substring = e.Substring(n, index2 - n)
            ' NST temporarily holds the colour integer here, before being reused for the stage
            ' count on the next line.
            NST = CInt(temp_substring)
            MyColor = Drawing.Color.FromArgb(NST)
            n += temp_substring.Length + 2
            ' This line holds the stage upper bound written by ToString. It is parsed inside its
            ' own Try, so a failure here does not advance n.
            Try
                index2 = e.IndexOf(vbCrLf, n)
                temp_substring = e.Substring(n, index2 - n)
                NST = CInt(temp_substring)
                n += temp_substring.Length + 2
            Catch ex As Exception

            End Try

            ' A bound of NST allocates NST + 1 stages and reads exactly that many "IsActive|Z|Pz"
            ' lines.
            If NST >= 0 Then
                'Redim arrays
                ReDim IsActive(NST)
                ReDim Z(NST)
                ReDim Pz(NST)

                'Read arrays
                For i = 0 To NST
                    index2 = e.IndexOf(DIVS, n)
                    temp_substring = e.Substring(n, index2 - n)
                    IsActive(i) = CBool(temp_substring)
                    n += temp_substring.Length + 1

                    index2 = e.IndexOf(DIVS, n)
                    temp_substring = e.Substring(n, index2 - n)
                    Z(i) = CDbl(temp_substring)
                    n += temp_substring.Length + 1

                    index2 = e.IndexOf(vbCrLf, n)
                    temp_substring = e.Substring(n, index2 - n)
                    Pz(i) = CDbl(temp_substring)
                    n += temp_substring.Length + 2
                Next
            Else

                ' A negative bound, which ToString writes for a load without arrays, still gets
                ' single-stage arrays. Later Math.Min stage lookups then find index 0 instead of
                ' failing on Nothing.
                Try
                    ReDim IsActive(0)
                    ReDim Z(0)
                    ReDim Pz(0)
                Catch ex As Exception

                End Try


            End If

            ' X|Y closes the record. After the Y field, n points just past its CRLF, at the start
            ' of the next record.
            index2 = e.IndexOf(DIVS, n)
            temp_substring = e.Substring(n, index2 - n)
            X = CDbl(temp_substring)
            n += temp_substring.Length + 1

            index2 = e.IndexOf(vbCrLf, n)
            temp_substring = e.Substring(n, index2 - n)
            Y = CDbl(temp_substring)
            n += temp_substring.Length + 2
        End Sub

        ''' <summary>
        ''' Draws the point load in plan.
        ''' </summary>
        ''' <param name="g">Destination object for the drawing.</param>
        ''' <param name="S">Point load to be drawn.</param>
        ''' <param name="MyN">Construction stage.</param>
        ''' <param name="MyG">Graph setting.</param>
        ''' <param name="MyXo">Starting X pixel.</param>
        ''' <param name="MyYo">Starting Y pixel.</param>
        ''' <param name="Xc">Center X coordinate.</param>
        ''' <param name="Yc">Center Y coordinate.</param>
        ''' <param name="THETArad">Rotation angle (rad).</param>
        ''' <param name="MyI">Project information (units).</param>
        Public Sub Draw_Plan(ByRef g As System.Drawing.Graphics, ByRef S As PointLoad, _
                                 ByRef MyN As Integer, _
                                 ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, _
                                 ByRef Xc As Double, ByRef Yc As Double, _
                                 ByRef THETArad As Double, ByRef MyI As ProjectInformation)

            ' The marker and label are drawn for the load passed as S, not necessarily Me, using
            ' S's colour and stage values. The marker is an 8 by 8 pixel circle with a cross,
            ' centred on the load's plan position. Xc, Yc and THETArad are not used in the body.
            Dim SectionBrush As New System.Drawing.Drawing2D.HatchBrush(Drawing2D.HatchStyle.Percent50, S.MyColor, Color.Empty)
            Dim SectionPen As New Drawing.Pen(Drawing.Color.Red)
            Dim sz As Integer
            Dim tekst As String
            Dim MySmallFont As New Drawing.Font("Verdana", 7, Drawing.FontStyle.Bold)
            Dim MyBrush2 As New Drawing.SolidBrush(Drawing.Color.Black)


            ' The stage is clamped, so stages past the last defined one reuse it; for example, an
            ' IsActive bound of 2 with MyN = 5 gives sz = 2.
            sz = Math.Min(MyN, S.IsActive.GetUpperBound(0))
            ' An inactive load is drawn with a grey hatch and grey pen. MyBrush2 is assigned
            ' twice, and the later assignment wins, so the label text is BlanchedAlmond.
            If S.IsActive(sz) = False Then
                SectionBrush.Dispose()
                SectionBrush = New System.Drawing.Drawing2D.HatchBrush(Drawing2D.HatchStyle.Percent50, Color.LightGray, Color.Empty)
                MyBrush2.Color = Drawing.Color.Black
                SectionPen.Color = Drawing.Color.LightGray
                MyBrush2.Color = Drawing.Color.BlanchedAlmond

            End If

            Dim MyRECT As New RectangleF
            ' World to pixel: x grows to the right from Xmin, while y is flipped so that Ymax maps
            ' to the top. Example: Xmin 0, ScaleX 10 and S.X 3.2 give xx = 32; Ymax 10, ScaleY 10
            ' and S.Y 4 give yy = 60. The rectangle then starts 4 pixels up and left of that
            ' centre.
            Dim xx As Integer = CInt((S.X - MyG.Xmin) * MyG.ScaleX)
            Dim yy As Integer = CInt((MyG.Ymax - S.Y) * MyG.ScaleY)
            MyRECT.X = MyXo + xx - 4
            MyRECT.Y = MyYo + yy - 4
            MyRECT.Width = 8
            MyRECT.Height = 8

            ' From here on, xx and yy are absolute pixel coordinates of the marker centre, used
            ' for the cross and for the label placed just below it.
            xx = xx + MyXo
            yy = yy + MyYo
            Dim l1 As New Drawing2D.GraphicsPath
            l1.AddEllipse(MyRECT)
            l1.AddLine(xx - 4, yy, xx + 4, yy)
            l1.AddLine(xx, yy - 4, xx, yy + 4)

            g.FillPath(SectionBrush, l1)
            g.DrawPath(SectionPen, l1)

            ' The label shows the clamped stage's magnitude rounded to 2 decimals, followed by the
            ' project force unit text from MyI.UnitF.
            tekst = S.Name + " P=" + Math.Round(S.Pz(sz), 2).ToString + " " + MyI.UnitF

            g.DrawString(tekst, MySmallFont, MyBrush2, xx + 1, yy + 4)

            ' All GDI objects are created fresh on each call and released here.
            SectionBrush.Dispose()
            SectionPen.Dispose()
            MySmallFont.Dispose()
            MyBrush2.Dispose()
            l1.Dispose()

        End Sub

#End Region

#Region "MODIFY UNITS"
        ''' <summary>
        ''' Modifies the units of the point load.
        ''' </summary>
        ''' <param name="U">Unit conversion factors.</param>
        ''' <param name="DoRound">If True, performs rounding.</param>
        Public Sub Modify_Units(ByRef U As ModMain.UnitConversion, DoRound As Boolean)
            ' Lengths (X, Y and each Z) are multiplied by U.L and magnitudes by U.F; if DoRound is
            ' True, they are then rounded to U.rL and U.rF decimals.
            Dim i As Integer
            Dim n As Integer
            Try
                X *= U.L
                Y *= U.L
                ' The loop bound comes from IsActive. If that throws, the remaining scaling is
                ' skipped silently, even though X and Y have already been scaled.
                n = IsActive.GetUpperBound(0)
                For i = 0 To n

                    Z(i) *= U.L
                    Pz(i) *= U.F

                Next
            Catch ex As Exception

            End Try

            ' Rounding runs after scaling and reuses n from the scaling loop, so it covers the
            ' same stage range.
            If DoRound = True Then
                X = Math.Round(X, U.rL)
                Y = Math.Round(Y, U.rL)
                For i = 0 To n
                    Z(i) = Math.Round(Z(i), U.rL)
                    Pz(i) = Math.Round(Pz(i), U.rF)

                Next
            End If
        End Sub
#End Region

#Region "3D DETECTION"

        ''' <summary>
        ''' Detect if the point is too close to the point load.
        ''' </summary>
        ''' <param name="MyL">Point load.</param>
        ''' <param name="MyStage">Construction stage.</param>
        ''' <param name="X">X coordinate of the point to detect.</param>
        ''' <param name="Y">Y coordinate of the point to detect.</param>
        ''' <param name="Z">Z coordinate of the point to detect.</param>
        ''' <param name="MyU">Unit of the project (example mm, m, in, etc.)</param>
        ''' <param name="Ymin">Minimum Y.</param>
        ''' <param name="Ymax">Maximum Y.</param>
        ''' <returns>True if the point is close to the point load.</returns>
        Public Function Detect(MyL As PointLoad, ByRef MyStage As Integer, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByRef MyU As Integer, ByRef Ymin As Double, ByRef Ymax As Double) As Boolean
            'select unit factor (for precision) based on the unit of the model
            Dim UnitF As Double = 1
            ' Sets the hit tolerance. It is 1 when MyU is below 2 and 0.3 when MyU is 2. Above 2,
            ' it is 0.3 scaled by the ratio of UnitConvert(1).L to UnitConvert(MyU - 1).L.
            If MyU = 2 Then
                UnitF = 0.3
            ElseIf MyU > 2 Then
                'convert from any other unit
                UnitF = 0.3 * ModMain.UnitConvert(1).L / ModMain.UnitConvert(MyU - 1).L
            End If


            Detect = False


            Dim Z2 As Double
            Dim x2, y2 As Double
            Try

                ' The test uses the MyL argument rather than Me, and MyStage is not clamped. An
                ' out-of-range stage throws, the exception is caught, and Detect stays False.
                Z2 = MyL.Z(MyStage)
                x2 = MyL.X : y2 = MyL.Y

                ' The load's Y must lie within [Ymin, Ymax] for it to be found; the Y of the probe
                ' point itself is never compared.
                If y2 < Ymin Or y2 > Ymax Then Exit Try

                ' Hit test is a closed box of half-width UnitF in X and Z. With UnitF = 1 and a
                ' load at X = 5, Z = 3, the probe (5.8, 3.9) is a hit, while (6.2, 3) is a miss.
                If X <= x2 + UnitF And X >= x2 - UnitF Then
                    If Z >= Z2 - UnitF And Z <= Z2 + UnitF Then
                        'Make sure the coordinates are actually matching

                        Detect = True
                    End If
                End If

            Catch ex As Exception

            End Try


        End Function

        ''' <summary>
        ''' X and Y are copied into one-element arrays because TransformCoordinatesXref works on
        ''' arrays. Me's own coordinates stay unchanged, and the result is returned as a new Vertex.
        ''' </summary>
        Public Function GetTransformedCoordinates(ByRef xwall As Double, ByRef yWall As Double, ByRef THETAdeg As Double) As MitaRen.Vertex


            Dim X1(0) As Double
            Dim Y1(0) As Double
            X1(0) = X
            Y1(0) = Y

            TransformCoordinatesXref(X1, Y1, xwall, yWall, THETAdeg, False)

            GetTransformedCoordinates = New MitaRen.Vertex With {.x = X1(0), .y = Y1(0)}

        End Function

#End Region

    End Class

#Region "GENERAL CALCULATIONS"
    ''' <summary>
    ''' Appends one load to U. The first load gets MyN as its stage bound, while each later load
    ''' starts as a copy of the one before it and is then renamed.
    ''' </summary>
    Public Sub PointLoad_Add(ByRef U() As PointLoad, ByRef MyN As Integer, ByRef Z1() As Double, ByRef X1 As Double, ByRef Y1 As Double)
        Dim n As Integer

        Try
            ' A Nothing array makes GetUpperBound throw, so n = -1 and the new load goes into slot
            ' 0.
            n = U.GetUpperBound(0)
        Catch ex As Exception
            n = -1
        End Try

        Try
            'Re-dimension the array
            n = n + 1
            ' ReDim Preserve keeps the references already in U, so existing loads are not touched.
            ReDim Preserve U(n)


            'Returns the highest available index in the array
            Dim maxx As Integer = Z1.GetUpperBound(0)


            If n = 0 Then
                U(n) = New PointLoad(MyN, "Point load " + CStr(n))

            Else

                U(n) = New PointLoad(MyN, "Point load " + CStr(n))
                ' CopyTo reallocates the new load's stage arrays to the previous load's size, so
                ' MyN only sets the size of the first load. The name is set again afterwards
                ' because CopyTo overwrote it. For example, with two existing loads, U(2) copies
                ' U(1) and becomes "Point load 2".
                U(n - 1).CopyTo(U(n))
                U(n).Name = "Point load " + CStr(n)

            End If



        Catch ex As Exception
            'Do nothing
        End Try

    End Sub
    ''' <summary>
    ''' Deleting index MyN shifts data down by value with CopyTo, then drops the last slot, so the
    ''' objects keep their identity but change contents. Example: for {A, B, C} with MyN = 0, A
    ''' takes B's data, B takes C's data, and the array shrinks to two. A one-element array becomes
    ''' Nothing whatever MyN is.
    ''' </summary>
    Public Sub PointLoad_Delete(ByRef U() As PointLoad, ByRef MyN As Integer)
        Dim i As Integer
        Dim n As Integer


        Try
            n = U.GetUpperBound(0)
        Catch ex As Exception
            n = -1
        End Try

        Try
            If n = 0 Then
                U = Nothing
            ElseIf n > 0 Then
                ' When MyN is the last index, no shifting is needed, and truncating alone removes
                ' it.
                If n = MyN Then
                    ReDim Preserve U(n - 1)
                Else
                    For i = MyN + 1 To n
                        U(i).CopyTo(U(i - 1))
                    Next
                    ReDim Preserve U(n - 1)
                End If
            End If
        Catch ex As Exception
            'Do nothing
        End Try

    End Sub
    ''' <summary>
    ''' Adds the lateral stress of one active load at each point (X(i), Y(i), Z(i)), using Poisson
    ''' value v(i), into qX(i), scaled by LF. Because it accumulates with +=, callers must start qX
    ''' at zero, and several loads superpose. All arrays must reach at least the upper bound of X.
    ''' </summary>
    Public Sub CALC_PointLoadQx(ByRef MyN1 As Integer, ByRef qX() As Double, ByRef X() As Double, ByRef Y() As Double, ByRef Z() As Double, ByRef v() As Double, ByRef U As PointLoad, ByRef LF As Double, ByRef THETArad As Double)

        '####3D####
        'Compute Qx point load (3D)
        '###########
        Dim j, i As Integer
        j = X.GetUpperBound(0)

        Dim n1 As Integer

        ' The clamped stage selects the depth and magnitude. If the load is inactive at that
        ' stage, qX is left unchanged.
        n1 = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        If U.IsActive(n1) = True Then


            Dim Rb As Double
            Dim Pond As Double
            Dim Xb, Yb As Double
            Pond = U.Pz(n1)
            Xb = U.X
            Yb = U.Y

            For i = 0 To j
                Try
                    Rb = 0
                    ' A failure at one point makes that point's contribution zero; the loop then
                    ' continues with the next point.
                    Rb = DeepCalculatorSimple.Point_Load_Boussinesq_Sx_3D(Pond, Xb, Yb, U.Z(n1), X(i), Y(i), Z(i), v(i), THETArad)

                Catch ex As Exception
                    Rb = 0
                End Try

                qX(i) += Rb * LF

            Next
        End If

    End Sub

    ''' <summary>
    ''' Same accumulation as CALC_PointLoadQx, but each point goes through Point_Load_Sx_3D_AREMA,
    ''' which takes Hwall in place of the Poisson value.
    ''' </summary>
    Public Sub CALC_PointLoadQx_AREMA(ByRef MyN1 As Integer, ByRef qX() As Double, ByRef X() As Double, ByRef Y() As Double, ByRef Z() As Double, ByRef v() As Double, ByRef U As PointLoad, ByRef LF As Double, ByRef THETArad As Double, ByRef Hwall As Double)

        '####3D####
        'Compute Qx point load (3D)
        '###########
        Dim j, i As Integer
        j = X.GetUpperBound(0)  'this is the number of wall coordinates nodes

        Dim n1 As Integer

        n1 = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        If U.IsActive(n1) = True Then


            Dim Rb As Double
            Dim Pond As Double
            Dim Xb, Yb As Double
            Pond = U.Pz(n1)
            Xb = U.X
            Yb = U.Y

            For i = 0 To j
                Xb = U.X
                Yb = U.Y
                U.GetTransformedCoordinates(X(i), Y(i), THETArad * 180 / Math.PI)
                Try
                    Rb = 0
                    ' Hwall is passed through unchanged; PointLoad_PlaceToWall supplies the active
                    ' wall span DYwalls here.
                    Rb = DeepCalculatorSimple.Point_Load_Sx_3D_AREMA(Pond, Xb, Yb, U.Z(n1), X(i), Y(i), Z(i), Hwall, THETArad)

                Catch ex As Exception
                    Rb = 0
                End Try

                qX(i) += Rb * LF

            Next
        End If


    End Sub
    ''' <summary>
    ''' Vertical-stress counterpart of CALC_PointLoadQx. It passes 0 as the final angle argument and
    ''' adds into qZ.
    ''' </summary>
    Public Sub CALC_PointLoadQz(ByRef MyN1 As Integer, ByRef qZ() As Double, ByRef X() As Double, ByRef Y() As Double, ByRef Z() As Double, ByRef v() As Double, ByRef U As PointLoad, ByRef LF As Double)
        '####3D####
        'Compute Qz point load (3D)
        '###########
        Dim j, i As Integer

        j = X.GetUpperBound(0)

        Dim n1 As Integer

        n1 = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        If U.IsActive(n1) = True Then

            Dim Rb As Double
            Dim Pond As Double
            Dim Xb, Yb As Double
            Pond = U.Pz(n1)
            Xb = U.X
            Yb = U.Y

            For i = 0 To j
                Try
                    Rb = 0
                    Rb = DeepCalculatorSimple.Point_Load_Boussinesq_Sz_3D(Pond, Xb, Yb, U.Z(n1), X(i), Y(i), Z(i), v(i), 0)

                Catch ex As Exception
                    Rb = 0
                End Try

                qZ(i) += Rb * LF

            Next
        End If
    End Sub
    ''' <summary>
    ''' Grid version of CALC_PointLoadQz. X, Y, Z, v and qZ must all have at least the
    ''' two-dimensional bounds of X, and qZ(i, k) accumulates over loads.
    ''' </summary>
    Public Sub CALC_PointLoadQzArray(ByRef MyN1 As Integer, ByRef qZ(,) As Double, ByRef X(,) As Double, ByRef Y(,) As Double, ByRef Z(,) As Double, ByRef v(,) As Double, ByRef U As PointLoad, ByRef LF As Double)
        '####3D####
        'Compute Qz point load (3D)
        '###########
        Dim j, i As Integer
        Dim k As Integer
        Dim m As Integer

        ' Both loop bounds come from X, so X alone sets the grid that is visited.
        j = X.GetUpperBound(0)
        m = X.GetUpperBound(1)

        Dim n1 As Integer

        n1 = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        If U.IsActive(n1) = True Then

            Dim Rb As Double
            Dim Pond As Double
            Dim Xb, Yb As Double
            Pond = U.Pz(n1)
            Xb = U.X
            Yb = U.Y

            For i = 0 To j
                For k = 0 To m
                    Try
                        Rb = 0
                        Rb = DeepCalculatorSimple.Point_Load_Boussinesq_Sz_3D(Pond, Xb, Yb, U.Z(n1), X(i, k), Y(i, k), Z(i, k), v(i, k), 0)

                    Catch ex As Exception
                        Rb = 0
                    End Try

                    qZ(i, k) += Rb * LF

                Next
            Next

        End If
    End Sub

    ''' <summary>
    ''' Adds one point load's lateral pressure to a wall's QpresI and QpresJ columns for stage MyN1.
    ''' The steps are: clamp the stage and check activity; move the load into the wall frame and
    ''' keep it only if it is not beyond MyW.x; find the first wall node below the surface or load
    ''' depth; compute one pressure per node with each of the two Poisson arrays; clip and sign the
    ''' results by the side of the wall; then add them in.
    ''' </summary>
    Public Sub PointLoad_PlaceToWall(ByRef MyN1 As Integer, ByRef U As PointLoad, ByRef ST As Stage, ByRef MyW As WallResults,
                           ByRef Windex As Integer, ByRef MyU As Integer,
                           ByRef tempUserCode As General_SoilCode,
                           ByRef SoilCase1 As Integer, ByRef DS As DesignSection, ByRef DR_Side As Integer, ByRef EchoString As String, ByRef MyIndex As Integer,
                           ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
                           ByRef P3 As Project3D_Deep)
        Dim k As Integer
        Dim j As Integer

        Dim n1 As Integer

        n1 = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        If U.IsActive(n1) = True Then


            Dim Xv(0) As Double
            Dim Yv(0) As Double
            Dim theta As Double
            Xv(0) = U.X
            Yv(0) = U.Y

            ' The load position is transformed using the wall reference (MyW.x, MyW.y) and the
            ' axis angle MyW.RES.xAxisRAD passed through Deg. Xv and Yv are copies, so U is not
            ' moved.
            TransformCoordinatesXref(Xv, Yv, MyW.x, MyW.y, Deg(MyW.RES.xAxisRAD), False)
            ' A load whose transformed X is greater than MyW.x adds nothing. For example, with
            ' MyW.x = 10, a transformed X of 12 is skipped.
            If Not (Xv(0) > MyW.x) Then
                Dim RNode As Integer

                Dim Qn() As Double
                Dim Qp() As Double
                Dim X() As Double
                Dim Y() As Double
                Dim EQV2() As Double
                Dim v() As Double
                Dim EL2() As Double

                ' DS.AngleFromY is in degrees and is converted to radians here, then passed to
                ' both lateral calculators.
                theta = DS.AngleFromY * Math.PI / 180


                Dim yMax, Ymin, YR As Double
                Dim YELMax As Double
                Dim LF As Double
                ' The starting elevation is the lower of the ground surface at the wall and the
                ' load's depth at this stage; it decides the first node that receives pressure.
                yMax = Y_SurfaceNoWalls(n1, MyW.x, ST)

                YELMax = U.Z(n1)
                Ymin = Math.Min(yMax, YELMax)
                YR = Ymin
                LF = 1

                ' The load factor is multiplied by the stage's elastic-load multiplier. Only the
                ' Boussinesq branch applies this LF; the AREMA branch passes 1.
                LF = LoadFactor_PointLoad(n1, U, MyIndex, DS, ST, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor)
                LF = LF * ST.mElasticLoads

                Dim MaxNvalue As Double
                If MyU >= 2 Then
                    MaxNvalue = 0.25 * ModMain.UnitConvert(1).L / ModMain.UnitConvert(MyU - 1).L
                End If

                'Point loading portion
                '########################
                '
                '  |===============================
                '  |  |----------------------------|
                '  |  |x<  -  -> |
                '  |     x<   -  -> |
                '  |  x  <   -  -> |
                '  |       x <   - -> |
                '  |--> Boussinesque loading
                '-----------------------------------
                Try


                    Dim yMax_SoilOnLeft As Double
                    Dim xMax_SoilOnLeft As Double
                    xMax_SoilOnLeft = ST.WallTopActive

                    Dim xYELMaxMin As Double

                    Dim nThild As Integer

                    ' The side is chosen by the load's X against the wall face RES.x. A load at or
                    ' left of the face is evaluated at RES.x with sign -1; otherwise it is
                    ' evaluated at RES.x + w with sign +1.
                    If U.X <= MyW.RES.x Then
                        'Soil is to the left of the wall
                        j = MyW.Find_iAtEL(Ymin)
                        xYELMaxMin = MyW.RES.x
                        nThild = -1

                        yMax_SoilOnLeft = Y_SurfaceNoWalls(n1, MyW.x, ST)
                    Else

                        ' YR was set equal to Ymin earlier, so both branches start from the same
                        ' node.
                        j = MyW.Find_iAtEL(YR)
                        xYELMaxMin = MyW.RES.x + MyW.w
                        nThild = 1
                        yMax_SoilOnLeft = Y_SurfaceNoWalls(n1, MyW.x, ST)

                    End If


                    ' When the start node is at or past the last row of QpresI, there are no nodes
                    ' below it, and nothing is added.
                    If j >= MyW.QpresI.GetUpperBound(0) Then Exit Try


                    ' yMax and Ymin are reused to give the active wall span: top = min(surface,
                    ' WallTopActive), bottom = WallBottomActive. For example, a surface of 0, top
                    ' of 0.5 and bottom of -8 give DYwalls = 8.
                    yMax = Math.Min(yMax_SoilOnLeft, xMax_SoilOnLeft)
                    Ymin = ST.WallBottomActive

                    Dim DYwalls As Double = yMax - Ymin


                    'Need to create for loop here for multiple points; and need
                    'to set up points as array function
                    Dim I_Max As Integer
                    ' Points cover nodes j through the last row of QpresI. For example, a bound of
                    ' 40 with j = 12 gives I_Max = 28, which is 29 points.
                    I_Max = MyW.QpresI.GetUpperBound(0) - j
                    ReDim Qn(I_Max)
                    ReDim Qp(I_Max)
                    ReDim v(I_Max)
                    ReDim EQV2(I_Max)
                    ReDim EL2(I_Max)
                    ReDim X(I_Max)
                    ReDim Y(I_Max)

                    ' Each point takes its node elevation from RES.EL, X at the chosen wall face
                    ' and Y at RES.y. The two Poisson arrays feed the two pressure passes.
                    For k = 0 To I_Max
                        RNode = k + j
                        EL2(k) = MyW.RES.EL(RNode)
                        X(k) = xYELMaxMin
                        Y(k) = MyW.RES.y

                        v(k) = MyW.nPoissonI(RNode)

                        EQV2(k) = MyW.nPoissonJ(RNode)

                    Next

                    ' When this option equals 8, the AREMA routine is used with factor 1;
                    ' otherwise the Boussinesq routine is used with LF. Qn uses nPoissonI and Qp
                    ' uses nPoissonJ.
                    If DS.OptUseDistributionSurchargeApproachLEM = 8 Then
                        CALC_PointLoadQx_AREMA(n1, Qn, X, Y, EL2, v, U, 1, theta, DYwalls)

                        CALC_PointLoadQx_AREMA(n1, Qp, X, Y, EL2, EQV2, U, 1, theta, DYwalls)
                    Else
                        CALC_PointLoadQx(n1, Qn, X, Y, EL2, v, U, LF, theta)

                        CALC_PointLoadQx(n1, Qp, X, Y, EL2, EQV2, U, LF, theta)
                    End If


                    'Superposition !!
                    For k = 0 To I_Max
                        RNode = k + j

                        ' Negative results are dropped before the sign is applied. Left-side loads
                        ' keep positive values, and right-side loads become negative. Example: Qn
                        ' = -0.3 becomes 0, and Qn = 2.1 on the right becomes -2.1.
                        If nThild = -1 Then
                            Qn(k) = Math.Max(Qn(k), 0)
                            Qp(k) = Math.Max(Qp(k), 0)
                        ElseIf nThild = 1 Then
                            Qn(k) = -Math.Max(Qn(k), 0)
                            Qp(k) = -Math.Max(Qp(k), 0)
                        End If

                        ' Results go into column MyN1, the requested stage, while the load values
                        ' came from the clamped stage n1.
                        MyW.QpresI(RNode, MyN1) += Qn(k)
                        MyW.QpresJ(RNode, MyN1) += Qp(k)
                    Next
                Catch ex As Exception
                    'Don't do anything
                End Try
                'END OF LOOP CODE
            End If

        End If
    End Sub

#End Region

#Region "UI"
    ''' <summary>
    ''' Builds the point-load section: a start marker line, the upper bound line, each load's
    ''' ToString record, then an end marker. An empty set writes the start marker, "-1" and the end
    ''' marker.
    ''' </summary>
    Public Function PointLoads_ToString(ByRef U() As PointLoad, ByRef DIVs As String) As String
        Dim i, n As Integer
        Dim tempo As String

        PointLoads_ToString += "**** START POINT LOAD DATA****" + vbCrLf

        Try
            n = U.GetUpperBound(0)
        Catch ex As Exception
            n = -1
        End Try
        PointLoads_ToString += CStr(n) + vbCrLf

        If n >= 0 Then
            Try
                For i = 0 To U.GetUpperBound(0)
                    tempo = U(i).ToString(DIVs)
                    PointLoads_ToString += tempo
                Next
            Catch ex As Exception

            End Try
        End If

        ' PointLoads_FromString skips this closing line without checking its text.
        PointLoads_ToString += "**** END SURCHARGE GRID DATA****" + vbCrLf
    End Function
    ''' <summary>
    ''' n must point at the start of the header line. The method reads the count, rebuilds U, parses
    ''' each record with PointLoad.FromString, then skips one closing line, leaving n after it.
    ''' </summary>
    Public Sub PointLoads_FromString(ByRef e As String, ByRef n As Integer, ByRef U() As PointLoad, ByRef DIVS As String, ByRef MyVER As Double)
        Dim index2 As Integer = e.IndexOf(vbCrLf, n)
        Dim temp_substring As String = e.Substring(n, index2 - n)
        Dim i As Integer
        Dim NPL As Integer

        n += temp_substring.Length + 2

        index2 = e.IndexOf(vbCrLf, n)
        temp_substring = e.Substring(n, index2 - n)
        NPL = CInt(temp_substring)
        n += temp_substring.Length + 2

        Try
            If NPL < 0 Then
                U = Nothing
            Else
                'Redim load array
                ReDim Preserve U(NPL)

                For i = 0 To NPL
                    ' A placeholder with one stage; FromString overwrites its name, arrays and
                    ' position.
                    U(i) = New PointLoad(0, CStr(i))
                Next
            End If

        Catch ex As Exception
            NPL = -1
        End Try

        If NPL >= 0 Then

            ' A parse error in one record stops the remaining records, and n stays wherever that
            ' parse stopped before the closing-line skip below.
            Try


                For i = 0 To NPL
                    U(i).FromString(n, e, MyVER, DIVS)


                Next
            Catch ex As Exception
                'Do nothing

            End Try


        End If


        ' Skips the end marker line written by PointLoads_ToString.
        index2 = e.IndexOf(vbCrLf, n)
        temp_substring = e.Substring(n, index2 - n)
        n += temp_substring.Length + 2

    End Sub

    ''' <summary>
    ''' Draws one load in the vertical section: X across and the stage depth Z down the graph. The
    ''' leader and mark styles depend on whether the load is active at the clamped stage.
    ''' </summary>
    Public Sub PointLoad_Draw2D(ByRef g As System.Drawing.Graphics, ByRef MyL As PointLoad, ByRef MyN As Integer, Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, SCLLOAD As Double, ByRef MyFont As Font, ByRef MyI As ProjectInformation)
        Dim SCALE As Double = SCLLOAD
        Dim ArrowPixels As Integer = 8
        Dim pen1 As New Drawing.Pen(Color.DimGray)
        Dim brush2 As New Drawing.SolidBrush(Color.Red)
        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY

        Dim nxOrigin, nyOrigin As Integer
        Dim Xorigin, Yorigin As Double
        Dim n As Integer
        Dim Xplot, Yplot As Integer
        Dim RHplot As Double
        Dim thetaRad As Double


        n = Math.Min(MyN, MyL.IsActive.GetUpperBound(0))


        ' A reversed axis measures from the opposite end and in the negative direction. Example:
        ' with ReverseY False, Ymin -10, ScaleY 5 and Z = 2, Yplot = Yo + 60.
        If MyG.ReverseX = False Then
            nxOrigin = 1
            Xorigin = MyG.Xmin
        Else
            nxOrigin = -1
            Xorigin = MyG.Xmax
        End If

        If MyG.ReverseY = False Then
            nyOrigin = 1
            Yorigin = MyG.Ymin
        Else
            nyOrigin = -1
            Yorigin = MyG.Ymax
        End If


        pen1.Width = 1

        Xplot = CInt(Xo + (MyL.X - Xorigin) * nxOrigin * ScaleX)
        Yplot = CInt(Yo + (MyL.Z(n) - Yorigin) * nyOrigin * ScaleY)
        pen1.Color = Color.Red

        thetaRad = 0
        Dim DSS As New DataSeriesSettings

        DSS.MarkSize = 3

        ' An active load gets a solid 2-pixel pen in MyColor and a white-filled mark. An inactive
        ' one gets a dashed 1-pixel grey pen and an unfilled grey mark.
        If MyL.IsActive(n) = True Then

            pen1.Width = 2
            pen1.Color = MyL.MyColor
            pen1.DashStyle = Drawing2D.DashStyle.Solid

            DSS.ForeColor = Color.Red
            DSS.BackColor = Color.White
            DSS.UseBackColor = True
            DSS.MarkSize = 4
            DSS.MarkStyle = 4

        Else
            pen1.Width = 1
            pen1.Color = Drawing.Color.DimGray
            pen1.DashStyle = Drawing2D.DashStyle.Dash

            DSS.ForeColor = Color.DimGray
            DSS.BackColor = Color.White

            DSS.UseBackColor = False
            DSS.MarkSize = 4
            DSS.MarkStyle = 4
        End If

        ' DrawLeader is given the magnitude times SCLLOAD and the angle pi/2 - thetaRad, which is
        ' pi/2 because thetaRad is 0. The label shows the magnitude rounded to 3 decimals with
        ' "(3D)".
        RHplot = Math.Round(MyL.Pz(n), 3)
        Dim tpext As String = CStr(RHplot) + " " + MyI.UnitF + " (3D)"

        DrawLeader(g, Xplot, Yplot, RHplot * SCALE, Math.PI / 2 - thetaRad, ArrowPixels, 0, tpext, pen1, MyFont)

        DrawMark(g, Xplot, Yplot, DSS)

        ' The pen and brush are created per call and released here.
        pen1.Dispose()
        brush2.Dispose()


    End Sub

    ''' <summary>
    ''' Draws only loads whose Y lies within [Ymin, Ymax], whose X is inside the graph's X window,
    ''' and whose stage depth is inside the graph's vertical range. One failing load does not stop
    ''' the others.
    ''' </summary>
    Public Sub Pointloads_Draw(ByRef g As System.Drawing.Graphics, ByRef MyL() As PointLoad, ByRef MyN1 As Integer, Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, SCLLOAD As Double, Ymin As Double, Ymax As Double, ByRef MyFont As Font)
        Try
            Dim j As Integer
            Dim n As Integer

            For j = 0 To MyL.GetUpperBound(0)
                Try


                    ' The stage is clamped per load, because loads can have different stage
                    ' counts.
                    n = Math.Min(MyN1, MyL(j).IsActive.GetUpperBound(0))

                    If MyL(j).Y < Ymin Or MyL(j).Y > Ymax Then Continue For
                    If MyL(j).X < MyG.Xmin Or MyL(j).X > MyG.Xmax Then Continue For

                    If MyL(j).Z(n) > MyG.Ymax Or MyL(j).Z(n) < MyG.Ymin Then Continue For
                    PointLoad_Draw2D(g, MyL(j), n, Xo, Yo, MyG, SCLLOAD, MyFont, MyI)


                Catch ex As Exception

                End Try

            Next

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Plan drawing of all loads inside the graph's X and Y window. A Nothing array draws nothing,
    ''' and any exception ends the whole loop.
    ''' </summary>
    Public Sub Pointloads_DrawPlan(ByRef MyN As Integer, ByRef P() As PointLoad, ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double, ByRef MyI As ProjectInformation)
        'Draw point loads for particular stage
        If P Is Nothing = False Then

            Try
                Dim j As Integer
                For j = 0 To P.GetUpperBound(0)
                    'Only points inside the plan window are drawn

                    If P(j).X < MyG.Xmin Or P(j).X > MyG.Xmax Then Continue For
                    If P(j).Y < MyG.Ymin Or P(j).Y > MyG.Ymax Then Continue For

                    P(j).Draw_Plan(g, P(j), MyN, MyG, Xo, Yo, Xc, Yc, THETArad, MyI)


                Next
            Catch ex As Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Returns the index of the first load Detect reports as hit at stage MyN, or -1 if none is hit
    ''' or P is Nothing. The GoTo leaves the loop at the first match, so of overlapping loads the
    ''' lowest index wins.
    ''' </summary>
    Function DetectPointLoads(ByRef MyN As Integer, ByRef P() As PointLoad, ByRef Xcur As Double, ByRef Ycur As Double, ByRef Zcur As Double, ByRef Ymin As Double, ByRef Ymax As Double, ByRef MyU As Integer) As Integer
        Dim i As Integer
        Dim DT As Integer

        'Default value (no detection)
        DT = -1

        Try
            For i = 0 To P.GetUpperBound(0)


                ' Each load is passed both as the instance and as the load to test.
                If P(i).Detect(P(i), MyN, Xcur, Ycur, Zcur, MyU, Ymin, Ymax) = True Then
                    DT = i
                    GoTo 100
                End If
            Next
        Catch ex As Exception
            'Do nothing
        End Try
100:

        DetectPointLoads = DT
    End Function

#End Region

#Region "VEHICLES"

    ''' <summary>
    ''' A vehicle has body dimensions, per-axle arrays, and per-stage position arrays (IsActive, X,
    ''' Y, Z and the angle THETA in degrees). Wheel positions are derived from these.
    ''' </summary>
    Public Class Vehicle
        Public name As String

        Public WheelDiameter As Double
        Public WheelThick As Double
        Public Width As Double
        Public Height As Double

        Public Lend As Double
        Public Lstart As Double
        Public Ltract As Double
        Public Lfront As Double

        Public nAxles As Integer
        ''' <summary>
        ''' Axle arrays run from 0 to nAxles - 1. AxleOffset holds the spacing from the previous
        ''' axle, not an absolute position.
        ''' </summary>
        Public AxleLoad() As Double
        Public AxleWidth() As Double
        Public AxleOffset() As Double
        Public IsTandem() As Boolean
        Public Type As Integer

        Public IsActive() As Boolean  'stages at which the vehicle is active
        Public X() As Double
        Public Y() As Double
        Public Z() As Double
        Public THETA() As Double

        ''' <summary>
        ''' Derived wheel coordinates indexed (axle, wheel, stage): wheel 0 starts at X -
        ''' AxleWidth/2 and wheel 1 at X + AxleWidth/2, before rotation. GenerateCoordinates
        ''' rebuilds them; they are not saved in XML or text.
        ''' </summary>
        Public xA(,,) As Double
        Public yA(,,) As Double
        Public zA(,,) As Double


        Public DetectPath As DetectionPath

#Region "CONSTRUCTORS"
        ''' <summary>
        ''' nA is the number of axles and nSt the stage upper bound. Defaults set body sizes and
        ''' give each axle load 1, the full width, and offset 12 times its index. For example, nA =
        ''' 3 gives offsets 0, 12 and 24, which GenerateCoordinates sums to axle positions 0, 12 and
        ''' 36 behind Y.
        ''' </summary>
        Sub New(ByVal nA As Integer, ByVal nSt As Integer, ByVal tempS As String, ByVal MyType As Integer, ByRef MyU As Integer)
            nAxles = nA
            Dim i As Integer
            Dim nAx As Integer = nA - 1
            name = tempS

            ' The arrays start as Nothing, and ReDim Preserve on Nothing simply allocates, so
            ' sizes are set before the defaults are filled in.
            Redimension(nA, nSt)
            Type = MyType
            WheelDiameter = 3
            WheelThick = 1
            Width = 6
            Lend = 6
            Lstart = 6
            Height = 12
            Ltract = 24
            Lfront = 10
            Dim a As Double = 12
            For i = 0 To nAx

                AxleLoad(i) = 1
                AxleWidth(i) = Width
                AxleOffset(i) = a * i

            Next

            ' Builds the derived wheel arrays from the defaults; positions and angles are still
            ' zero at this point.
            GenerateCoordinates()
        End Sub
        ''' <summary>
        ''' Leaves every array Nothing. ReadXMLarray uses this constructor and relies on ReadXML
        ''' filling the arrays before it calls GenerateCoordinates.
        ''' </summary>
        Sub New()

        End Sub

#End Region

#Region "WRITING & READING"
        ''' <summary>
        ''' Writes a group element with the literal ID "options", a Number child holding the upper
        ''' bound, then one "Vehicle" element per vehicle.
        ''' </summary>
        Public Shared Sub WriteXMLarray(ByRef w As System.Xml.XmlWriter, ByRef U() As Vehicle, ByRef GENNAME As String, ByRef ID As String)

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "options")

            Dim i As Integer
            Dim n As Integer = -1
            If U IsNot Nothing Then n = U.GetUpperBound(0)

            w.WriteElementString("Number", CStr(n))


            If n >= 0 Then

                For i = 0 To n

                    U(i).WriteToXML(w, "Vehicle", CStr(i))
                Next
            End If





            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Unlike PointLoad.ReadXMLArray, U is not reset first, so a group with Number -1 leaves
        ''' the caller's previous array in place.
        ''' </summary>
        Public Shared Sub ReadXMLarray(ByRef wn As System.Xml.XmlNodeList, ByRef U() As Vehicle)
            Dim index_number As Integer = -1
            Dim in_loadCase As Integer = -1

            For Each w As System.Xml.XmlNode In wn
                Select Case w.LocalName
                    Case "Number"
                        index_number = w.InnerText
                        If index_number >= 0 Then
                            ReDim U(index_number)
                        End If

                    Case "Vehicle"
                        Dim NEW_VEHICLE As New Vehicle
                        in_loadCase = in_loadCase + 1
                        U(in_loadCase) = NEW_VEHICLE
                        U(in_loadCase).ReadXML(w.ChildNodes)
                End Select
            Next

        End Sub
        ''' <summary>
        ''' Only the input fields are written. The derived xA, yA and zA arrays are rebuilt on
        ''' reading.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("name", name)
            w.WriteElementString("WheelDiameter", WheelDiameter)
            w.WriteElementString("WheelThick", WheelThick)
            w.WriteElementString("Width", Width)
            w.WriteElementString("Height", Height)
            w.WriteElementString("Lend", Lend)
            w.WriteElementString("Lstart", Lstart)
            w.WriteElementString("Ltract", Ltract)
            w.WriteElementString("Lfront", Lfront)

            ' nAxles is written, but the stored arrays themselves decide the sizes after reading.
            w.WriteElementString("nAxles", nAxles)
            MOD_XML.WriteDoubleArrayToXM(w, "AxleLoad", AxleLoad, "array")
            MOD_XML.WriteDoubleArrayToXM(w, "AxleWidth", AxleWidth, "array")
            MOD_XML.WriteDoubleArrayToXM(w, "AxleOffset", AxleOffset, "array")
            MOD_XML.WriteBooleanArrayToXM(w, "IsTandem", IsTandem, "array")
            w.WriteElementString("Type", Type)

            MOD_XML.WriteBooleanArrayToXM(w, "IsActive", IsActive, "array")
            MOD_XML.WriteDoubleArrayToXM(w, "X", X, "array")
            MOD_XML.WriteDoubleArrayToXM(w, "Y", Y, "array")
            MOD_XML.WriteDoubleArrayToXM(w, "Z", Z, "array")
            MOD_XML.WriteDoubleArrayToXM(w, "THETA", THETA, "array")


            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Each known element is read by name; GenerateCoordinates then rebuilds the wheel arrays.
        ''' A vehicle made with the empty constructor needs AxleOffset, AxleWidth, IsActive, X, Y, Z
        ''' and THETA all present, or that call throws.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)

            For Each w As System.Xml.XmlNode In wn
                Select Case w.LocalName
                    Case "name"
                        name = w.InnerText

                    Case "WheelDiameter"
                        WheelDiameter = w.InnerText

                    Case "WheelThick"
                        WheelThick = w.InnerText

                    Case "Width"
                        Width = w.InnerText

                    Case "Height"
                        Height = w.InnerText

                    Case "Lend"
                        Lend = w.InnerText

                    Case "Lstart"
                        Lstart = w.InnerText


                    Case "Ltract"
                        Ltract = w.InnerText


                    Case "Lfront"
                        Lfront = w.InnerText
                    Case "nAxles"
                        nAxles = w.InnerText
                    Case "AxleLoad"
                        MOD_XML.ReadDoubleArrayFromXML(w, AxleLoad)
                    Case "AxleWidth"
                        MOD_XML.ReadDoubleArrayFromXML(w, AxleWidth)
                    Case "AxleOffset"
                        MOD_XML.ReadDoubleArrayFromXML(w, AxleOffset)
                    Case "IsTandem"
                        MOD_XML.ReadBooleanArrayFromXML(w, IsTandem)
                    Case "Type"
                        Type = w.InnerText
                    Case "IsActive"
                        MOD_XML.ReadBooleanArrayFromXML(w, IsActive)
                    Case "X"
                        MOD_XML.ReadDoubleArrayFromXML(w, X)
                    Case "Y"

                        MOD_XML.ReadDoubleArrayFromXML(w, Y)
                    Case "Z"

                        MOD_XML.ReadDoubleArrayFromXML(w, Z)
                    Case "THETA"
                        MOD_XML.ReadDoubleArrayFromXML(w, THETA)

                End Select
            Next

            GenerateCoordinates()
        End Sub


#End Region

#Region "CLONE & COPY"

        ''' <summary>
        ''' Copies every field into V2. Axle array sizes come from AxleOffset and stage sizes from
        ''' IsActive, so the other arrays must be at least as long.
        ''' </summary>
        Public Sub Copy(ByRef V2 As Vehicle)
            V2.name = name
            V2.Type = Type
            V2.Height = Height


            V2.Lend = Lend
            V2.Lfront = Lfront
            V2.Lstart = Lstart
            V2.Ltract = Ltract
            V2.Width = Width
            V2.WheelDiameter = WheelDiameter
            V2.WheelThick = WheelThick

            V2.nAxles = nAxles


            Dim i, [iN], jN, n As Integer
            [iN] = IsActive.GetUpperBound(0)
            n = AxleOffset.GetUpperBound(0)

            ReDim Preserve V2.AxleLoad(n)
            ReDim Preserve V2.AxleWidth(n)
            ReDim Preserve V2.AxleOffset(n)
            ReDim Preserve V2.IsTandem(n)

            ReDim Preserve V2.IsActive([iN])
            ReDim Preserve V2.X([iN])
            ReDim Preserve V2.Y([iN])
            ReDim Preserve V2.Z([iN])
            ReDim Preserve V2.THETA([iN])

            ' The derived arrays are reallocated without Preserve, so V2's old wheel data is
            ' cleared before the copy.
            ReDim V2.xA(n, 1, [iN])
            ReDim V2.yA(n, 1, [iN])
            ReDim V2.zA(n, 1, [iN])

            For i = 0 To n
                V2.AxleLoad(i) = AxleLoad(i)
                V2.AxleOffset(i) = AxleOffset(i)
                V2.AxleWidth(i) = AxleWidth(i)
                V2.IsTandem(i) = IsTandem(i)

            Next

            For i = 0 To [iN]

                V2.IsActive(i) = IsActive(i)
                V2.X(i) = X(i)
                V2.Y(i) = Y(i)
                V2.Z(i) = Z(i)
                V2.THETA(i) = THETA(i)

            Next

            For i = 0 To n
                For jN = 0 To [iN]
                    ' When the source's derived arrays are Nothing, V2's freshly allocated ones
                    ' stay zero until GenerateCoordinates runs.
                    If xA Is Nothing = False Then
                        V2.xA(i, 0, jN) = xA(i, 0, jN)
                        V2.xA(i, 1, jN) = xA(i, 1, jN)
                    End If
                    If yA Is Nothing = False Then
                        V2.yA(i, 0, jN) = yA(i, 0, jN)
                        V2.yA(i, 1, jN) = yA(i, 1, jN)
                    End If


                    If zA Is Nothing = False Then
                        V2.zA(i, 0, jN) = zA(i, 0, jN)
                        V2.zA(i, 1, jN) = zA(i, 1, jN)
                    End If

                Next

            Next


        End Sub
        ''' <summary>
        ''' nA is an axle count and nST a stage upper bound. For example, Redimension(2, 3) gives 2
        ''' axles, 4 stages and xA(1, 1, 3). Preserve keeps existing values where the sizes overlap.
        ''' </summary>
        Public Sub Redimension(ByRef nA As Integer, ByRef nST As Integer)
            Dim nAx As Integer = nA - 1
            ReDim Preserve AxleLoad(nAx)
            ReDim Preserve AxleWidth(nAx)
            ReDim Preserve AxleOffset(nAx)
            ReDim Preserve IsTandem(nAx)

            ReDim Preserve IsActive(nST)
            ReDim Preserve X(nST)
            ReDim Preserve Y(nST)
            ReDim Preserve Z(nST)
            ReDim Preserve THETA(nST)

            ReDim Preserve xA(nAx, 1, nST)
            ReDim Preserve yA(nAx, 1, nST)
            ReDim Preserve zA(nAx, 1, nST)

        End Sub


#End Region

#Region "MODIFY GEOMETRY"
        ''' <summary>
        ''' Runs in two passes per stage. The first places each wheel unrotated, at the running sum
        ''' of offsets behind Y and at X plus or minus half the axle width, with Z shared. The
        ''' second rotates every wheel about (X, Y) by THETA. Example: X = Y = 0, offsets {0, 12},
        ''' widths 6 and THETA 0 give wheels (-3, 0), (3, 0), (-3, -12) and (3, -12).
        ''' </summary>
        Public Sub GenerateCoordinates()
            Dim j, j_N As Integer

            Dim nAx As Integer = AxleOffset.GetUpperBound(0)
            Dim [iN] As Integer = IsActive.GetUpperBound(0)


            ' Reallocated without Preserve on every call, sized from AxleOffset and IsActive, so
            ' no stale wheels remain when the axle count shrinks.
            ReDim zA(nAx, 1, [iN])
            ReDim xA(nAx, 1, [iN])
            ReDim yA(nAx, 1, [iN])

            Dim YaSum As Double
            Dim THETArad As Double


            For j = 0 To [iN]
                YaSum = 0
                For j_N = 0 To nAx
                    ' Offsets add up. For example, {0, 12, 12} places axles at Y, Y - 12 and Y -
                    ' 24.
                    YaSum += AxleOffset(j_N)

                    yA(j_N, 0, j) = Y(j) - YaSum
                    yA(j_N, 1, j) = Y(j) - YaSum

                    xA(j_N, 0, j) = X(j) - AxleWidth(j_N) / 2
                    xA(j_N, 1, j) = X(j) + AxleWidth(j_N) / 2
                    zA(j_N, 0, j) = Z(j)
                    zA(j_N, 1, j) = Z(j)


                Next



            Next

            ' Scratch arrays for one stage, reused across all stages.
            Dim XYlocal(nAx, 1) As Double
            Dim XYfs(nAx, 1) As Double

            For j = 0 To [iN]
                THETArad = THETA(j) * Math.PI / 180

                For j_N = 0 To nAx
                    'Start of load arrangement
                    XYlocal(j_N, 0) = xA(j_N, 0, j)
                    XYlocal(j_N, 1) = xA(j_N, 1, j)


                    XYfs(j_N, 0) = yA(j_N, 0, j)
                    XYfs(j_N, 1) = yA(j_N, 1, j)

                    ' The rotated values are read back from XYlocal and XYfs in the next loop, so
                    ' Rotate_Coordinates is relied on to update those elements. The angle is
                    ' converted from degrees above.
                    Rotate_Coordinates(XYlocal(j_N, 0), XYfs(j_N, 0), X(j), Y(j), THETArad)
                    Rotate_Coordinates(XYlocal(j_N, 1), XYfs(j_N, 1), X(j), Y(j), THETArad)

                Next

                For j_N = 0 To nAx
                    xA(j_N, 0, j) = XYlocal(j_N, 0)
                    xA(j_N, 1, j) = XYlocal(j_N, 1)

                    yA(j_N, 0, j) = XYfs(j_N, 0)
                    yA(j_N, 1, j) = XYfs(j_N, 1)

                Next

            Next

        End Sub

#End Region

#Region "OUTPUT"

        ''' <summary>
        ''' Text record layout: "name|Type"; then "Lstart|Lend|Lfront|Ltract|Width|Height"; then
        ''' "WheelDiameter|WheelThick|nAxles"; then the stage upper bound; then one
        ''' "AxleLoad|AxleOffset|AxleWidth" line per axle; then one "IsActive|X|Y|Z|THETA" line per
        ''' stage.
        ''' </summary>
        Public Overloads Function ToString(ByRef DIVS As String) As String

            ToString += name + DIVS + CStr(Type) + vbCrLf
            ToString += CStr(Lstart) + DIVS + CStr(Lend) + DIVS + CStr(Lfront) + DIVS + CStr(Ltract) + DIVS + CStr(Width) + DIVS + CStr(Height) + vbCrLf

            ' nAxles is reset from AxleOffset before writing, so the count on the line matches the
            ' axle lines that follow.
            nAxles = AxleOffset.GetUpperBound(0) + 1
            ToString += CStr(WheelDiameter) + DIVS + CStr(WheelThick) + DIVS + CStr(nAxles) + vbCrLf

            Dim i, [iN], j, jN As Integer
            [iN] = IsActive.GetUpperBound(0)

            ToString += CStr([iN]) + vbCrLf

            jN = AxleOffset.GetUpperBound(0)
            For j = 0 To jN

                ' The order is load, offset, width; FromString reads the fields in exactly this
                ' order.
                ToString += CStr(AxleLoad(j)) + DIVS + CStr(AxleOffset(j)) + DIVS + CStr(AxleWidth(j)) + vbCrLf
            Next

            For i = 0 To [iN]

                ToString += CStr(IsActive(i)) + DIVS + CStr(X(i)) + DIVS + CStr(Y(i)) + DIVS + CStr(Z(i)) + DIVS + CStr(THETA(i)) + vbCrLf

            Next

        End Function

        ''' <summary>
        ''' The argument order is (e, n, ...), unlike PointLoad.FromString. The cursor rules are the
        ''' same: a one-character DIVS, CRLF line ends, and n left at the start of the next record.
        ''' </summary>
        Public Overloads Sub FromString(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)
            Dim index2 As Integer = e.IndexOf(DIVS, n)
            Dim temp_substring As String = e.Substring(n, index2 - n)

            Dim i, [iN], j, nAx As Integer

            name = temp_substring
            n += temp_substring.Length + 1

            index2 = e.IndexOf(vbCrLf, n)
            temp_substring = e.Substring(n, index2 - n)
            Type = CInt(temp_substring)
            n += temp_substring.Length + 2

            index2 = e.IndexOf(DIVS, n)
            temp_substring = e.Substring(n, index2 - n)
            Lstart = CDbl(temp_substring)
            n += temp_substring.Length + 1

            index2 = e.IndexOf(DIVS, n)
            temp_substring = e.Substring(n, index2 - n)
            Lend = CDbl(temp_substring)
            n += temp_substring.Length + 1

            index2 = e.IndexOf(DIVS, n)
            temp_substring = e.Substring(n, index2 - n)
            Lfront = CDbl(temp_substring)
            n += temp_substring.Length + 1

            index2 = e.IndexOf(DIVS, n)
            temp_substring = e.Substring(n, index2 - n)
            Ltract = CDbl(temp_substring)
            n += temp_substring.Length + 1

            index2 = e.IndexOf(DIVS, n)
            temp_substring = e.Substring(n, index2 - n)
            Width = CDbl(temp_substring)
            n += temp_substring.Length + 1

            index2 = e.IndexOf(vbCrLf, n)
            temp_substring = e.Substring(n, index2 - n)
            Height = CDbl(temp_substring)
            n += temp_substring.Length + 2

            index2 = e.IndexOf(DIVS, n)
            temp_substring = e.Substring(n, index2 - n)
            WheelDiameter = CDbl(temp_substring)
            n += temp_substring.Length + 1


            index2 = e.IndexOf(DIVS, n)
            temp_substring = e.Substring(n, index2 - n)
            WheelThick = CDbl(temp_substring)
            n += temp_substring.Length + 1


            index2 = e.IndexOf(vbCrLf, n)
            temp_substring = e.Substring(n, index2 - n)
            nAxles = CInt(temp_substring)
            n += temp_substring.Length + 2


            ' nAxles is a count, so the last axle index is one less.
            nAx = nAxles - 1

            index2 = e.IndexOf(vbCrLf, n)
            temp_substring = e.Substring(n, index2 - n)
            [iN] = CInt(temp_substring)
            n += temp_substring.Length + 2

            ' The arrays are resized before filling, using the axle count and stage bound just
            ' read.
            Redimension(nAxles, [iN])

            For j = 0 To nAx
                index2 = e.IndexOf(DIVS, n)
                temp_substring = e.Substring(n, index2 - n)
                AxleLoad(j) = CDbl(temp_substring)
                n += temp_substring.Length + 1

                index2 = e.IndexOf(DIVS, n)
                temp_substring = e.Substring(n, index2 - n)
                AxleOffset(j) = CDbl(temp_substring)
                n += temp_substring.Length + 1

                index2 = e.IndexOf(vbCrLf, n)
                temp_substring = e.Substring(n, index2 - n)
                AxleWidth(j) = CDbl(temp_substring)
                n += temp_substring.Length + 2
            Next


            For i = 0 To [iN]
                index2 = e.IndexOf(DIVS, n)
                temp_substring = e.Substring(n, index2 - n)
                IsActive(i) = CBool(temp_substring)
                n += temp_substring.Length + 1

                index2 = e.IndexOf(DIVS, n)
                temp_substring = e.Substring(n, index2 - n)
                X(i) = CDbl(temp_substring)
                n += temp_substring.Length + 1

                index2 = e.IndexOf(DIVS, n)
                temp_substring = e.Substring(n, index2 - n)
                Y(i) = CDbl(temp_substring)
                n += temp_substring.Length + 1

                index2 = e.IndexOf(DIVS, n)
                temp_substring = e.Substring(n, index2 - n)
                Z(i) = CDbl(temp_substring)
                n += temp_substring.Length + 1

                index2 = e.IndexOf(vbCrLf, n)
                temp_substring = e.Substring(n, index2 - n)
                THETA(i) = CDbl(temp_substring)
                n += temp_substring.Length + 2

            Next


            ' Derived wheel positions are rebuilt from the newly read offsets, widths, positions
            ' and angles.
            GenerateCoordinates()

        End Sub

        ''' <summary>
        ''' Plan drawing at the clamped stage. The body outline depends on Type: 0 or 2 draws one
        ''' box, and 1 draws a front cab plus a rear body. Each axle is then drawn as single or
        ''' tandem wheels. Every shape is rotated by THETA about the vehicle reference point.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As System.Drawing.Graphics, ByRef S As Vehicle, _
                                   ByRef MyN As Integer, _
                                   ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, _
                                   ByRef Xc As Double, ByRef Yc As Double, ByRef MyI As ProjectInformation)

            Dim SectionBrush As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.Percent80, Color.Yellow, Color.OrangeRed)
            Dim SectionPen As New Drawing.Pen(Drawing.Color.Red)
            Dim MySmallFont As New Drawing.Font("Verdana", 8, Drawing.FontStyle.Bold)


            Dim sz As Integer
            Dim j, jj As Integer
            Dim THETArad As Double

            Dim xi(), yi() As Integer
            Dim xToPlot(), yToPlot() As Double
            Dim MyBrush2 As New Drawing.SolidBrush(Color.LightGray)

            ' An inactive vehicle switches to a grey dotted hatch and grey pen.
            sz = Math.Min(MyN, S.IsActive.GetUpperBound(0))
            If S.IsActive(sz) = False Then
                SectionBrush.Dispose()
                SectionBrush = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DottedDiamond, Color.LightGray, Color.Empty)
                MyBrush2.Color = Drawing.Color.Black
                SectionPen.Color = Drawing.Color.LightGray
                MyBrush2.Color = Drawing.Color.BlanchedAlmond

            End If
            Dim l1 As New Drawing2D.GraphicsPath
            Dim l2 As New Drawing2D.GraphicsPath
            Dim MyType As Integer = S.Type


            Select Case MyType
                Case 0

                    'BOX
                    Dim j_N As Integer
                    ReDim xi(3)
                    ReDim yi(3)

                    ReDim xToPlot(3)
                    ReDim yToPlot(3)


                    Dim SumOfLoads As Double

                    xToPlot(0) = S.X(sz) + S.Width / 2
                    yToPlot(0) = S.Y(sz) + S.Lstart

                    xToPlot(1) = S.X(sz) - S.Width / 2
                    yToPlot(1) = yToPlot(0)

                    SumOfLoads = 0
                    For j_N = 0 To S.AxleOffset.GetUpperBound(0)
                        SumOfLoads += S.AxleOffset(j_N)
                    Next



                    ' The box runs from Y + Lstart down to Y - (sum of offsets) - Lend. Example: Y
                    ' 0, Lstart 6, offsets {0, 12} and Lend 6 give 6 to -18.
                    yToPlot(2) = yToPlot(0) - SumOfLoads - S.Lstart - S.Lend
                    yToPlot(3) = yToPlot(2)

                    xToPlot(2) = xToPlot(1)
                    xToPlot(3) = xToPlot(0)

                    THETArad = S.THETA(sz) * Math.PI / 180
                    ' The four corners are rotated together about the reference point, then mapped
                    ' to pixels with y flipped as in the point-load plan.
                    Rotate_CoordinatesMult(xToPlot, yToPlot, S.X(sz), S.Y(sz), THETArad)
                    For j = 0 To 3

                        xi(j) = CInt(MyXo + (xToPlot(j) - MyG.Xmin) * MyG.ScaleX)
                        yi(j) = CInt(MyYo + (MyG.Ymax - yToPlot(j)) * MyG.ScaleY)
                    Next

                    j = 0 : l1.AddLine(xi(j), yi(j), xi(j + 1), yi(j + 1))
                    j = 1 : l1.AddLine(xi(j), yi(j), xi(j + 1), yi(j + 1))
                    j = 2 : l1.AddLine(xi(j), yi(j), xi(j + 1), yi(j + 1))
                    j = 3 : l1.AddLine(xi(j), yi(j), xi(0), yi(0))
                    g.FillPath(SectionBrush, l1)
                    g.DrawPath(SectionPen, l1)


                Case 1

                    Dim j_N As Integer
                    ReDim xi(3)
                    ReDim yi(3)
                    ReDim xToPlot(3)
                    ReDim yToPlot(3)


                    Dim SumOfLoads As Double

                    xToPlot(0) = S.X(sz) + S.Width / 2
                    yToPlot(0) = S.Y(sz) + S.Lstart


                    xToPlot(1) = S.X(sz) - S.Width / 2
                    yToPlot(1) = yToPlot(0)


                    ' The cab covers Lfront from the front edge at Y + Lstart.
                    yToPlot(2) = yToPlot(0) - S.Lfront
                    yToPlot(3) = yToPlot(2)

                    xToPlot(2) = xToPlot(1)
                    xToPlot(3) = xToPlot(0)

                    THETArad = S.THETA(sz) * Math.PI / 180
                    Rotate_CoordinatesMult(xToPlot, yToPlot, S.X(sz), S.Y(sz), THETArad)
                    For j = 0 To 3

                        xi(j) = CInt(MyXo + (xToPlot(j) - MyG.Xmin) * MyG.ScaleX)
                        yi(j) = CInt(MyYo + (MyG.Ymax - yToPlot(j)) * MyG.ScaleY)
                    Next

                    j = 0 : l1.AddLine(xi(j), yi(j), xi(j + 1), yi(j + 1))
                    j = 1 : l1.AddLine(xi(j), yi(j), xi(j + 1), yi(j + 1))
                    j = 2 : l1.AddLine(xi(j), yi(j), xi(j + 1), yi(j + 1))
                    j = 3 : l1.AddLine(xi(j), yi(j), xi(0), yi(0))
                    g.FillPath(SectionBrush, l1)
                    g.DrawPath(SectionPen, l1)
                    ' Reset empties the path so the rear body is filled as a separate shape.
                    l1.Reset()

                    SumOfLoads = 0
                    For j_N = 0 To S.AxleOffset.GetUpperBound(0)
                        SumOfLoads += S.AxleOffset(j_N)
                    Next


                    xToPlot(0) = S.X(sz) + S.Width / 2
                    ' The rear body runs from Y - sum + Ltract - Lend down to Y - sum - Lend.
                    ' Example: Y 0, sum 24, Ltract 24 and Lend 6 give -6 to -30.
                    yToPlot(0) = S.Y(sz) - SumOfLoads + S.Ltract - S.Lend


                    xToPlot(1) = S.X(sz) - S.Width / 2
                    yToPlot(1) = yToPlot(0)


                    yToPlot(2) = S.Y(sz) - SumOfLoads - S.Lend
                    yToPlot(3) = yToPlot(2)

                    xToPlot(2) = xToPlot(1)
                    xToPlot(3) = xToPlot(0)

                    THETArad = S.THETA(sz) * Math.PI / 180
                    Rotate_CoordinatesMult(xToPlot, yToPlot, S.X(sz), S.Y(sz), THETArad)
                    For j = 0 To 3

                        xi(j) = CInt(MyXo + (xToPlot(j) - MyG.Xmin) * MyG.ScaleX)
                        yi(j) = CInt(MyYo + (MyG.Ymax - yToPlot(j)) * MyG.ScaleY)
                    Next

                    j = 0 : l1.AddLine(xi(j), yi(j), xi(j + 1), yi(j + 1))
                    j = 1 : l1.AddLine(xi(j), yi(j), xi(j + 1), yi(j + 1))
                    j = 2 : l1.AddLine(xi(j), yi(j), xi(j + 1), yi(j + 1))
                    j = 3 : l1.AddLine(xi(j), yi(j), xi(0), yi(0))
                    g.FillPath(SectionBrush, l1)
                    g.DrawPath(SectionPen, l1)

                Case 2

                    Dim j_N As Integer
                    ReDim xi(3)
                    ReDim yi(3)

                    ReDim xToPlot(3)
                    ReDim yToPlot(3)


                    Dim SumOfLoads As Double

                    xToPlot(0) = S.X(sz) + S.Width / 2
                    yToPlot(0) = S.Y(sz) + S.Lstart

                    xToPlot(1) = S.X(sz) - S.Width / 2
                    yToPlot(1) = yToPlot(0)

                    SumOfLoads = 0
                    For j_N = 0 To S.AxleOffset.GetUpperBound(0)
                        SumOfLoads += S.AxleOffset(j_N)
                    Next


                    yToPlot(2) = yToPlot(0) - SumOfLoads - S.Lstart - S.Lend
                    yToPlot(3) = yToPlot(2)

                    xToPlot(2) = xToPlot(1)
                    xToPlot(3) = xToPlot(0)

                    THETArad = S.THETA(sz) * Math.PI / 180
                    Rotate_CoordinatesMult(xToPlot, yToPlot, S.X(sz), S.Y(sz), THETArad)
                    For j = 0 To 3

                        xi(j) = CInt(MyXo + (xToPlot(j) - MyG.Xmin) * MyG.ScaleX)
                        yi(j) = CInt(MyYo + (MyG.Ymax - yToPlot(j)) * MyG.ScaleY)
                    Next

                    j = 0 : l1.AddLine(xi(j), yi(j), xi(j + 1), yi(j + 1))
                    j = 1 : l1.AddLine(xi(j), yi(j), xi(j + 1), yi(j + 1))
                    j = 2 : l1.AddLine(xi(j), yi(j), xi(j + 1), yi(j + 1))
                    j = 3 : l1.AddLine(xi(j), yi(j), xi(0), yi(0))
                    g.FillPath(SectionBrush, l1)
                    g.DrawPath(SectionPen, l1)

            End Select
            THETArad = S.THETA(sz) * Math.PI / 180


            'FOR EACH AXLE
            For j = 0 To S.AxleOffset.GetUpperBound(0)

                ' A single axle draws a crimson bar between its two wheels at their midpoint, with
                ' length AxleWidth and thickness 0.1 times WheelDiameter, plus one WheelThick by
                ' WheelDiameter rectangle at each wheel. A tandem axle draws two tires per wheel
                ' instead.
                If S.IsTandem(j) = False Then
                    '#########################################
                    'SINGLE AXLE (separate tires in the box)
                    '##########################################
                    DrawPlan_Rect(g, S.AxleWidth(j), S.WheelDiameter * 0.1, 0.5 * (S.xA(j, 0, sz) + S.xA(j, 1, sz)), 0.5 * (S.yA(j, 0, sz) + S.yA(j, 1, sz)), THETArad, MyG, MyXo, MyYo, SectionPen, Brushes.Crimson)

                    DrawPlan_Rect(g, S.WheelThick, S.WheelDiameter, S.xA(j, 0, sz), S.yA(j, 0, sz), THETArad, MyG, MyXo, MyYo, SectionPen, MyBrush2)
                    DrawPlan_Rect(g, S.WheelThick, S.WheelDiameter, S.xA(j, 1, sz), S.yA(j, 1, sz), THETArad, MyG, MyXo, MyYo, SectionPen, MyBrush2)
                Else
                    '#########################################
                    'TANDEM AXLE (connected tire)
                    '##########################################
                    xToPlot(0) = S.xA(j, 0, sz) + 0.6 * S.WheelThick * Math.Cos(THETArad)
                    yToPlot(0) = S.yA(j, 0, sz) + 0.6 * S.WheelThick * Math.Sin(THETArad)
                    xToPlot(1) = S.xA(j, 0, sz) - 0.6 * S.WheelThick * Math.Cos(THETArad)
                    yToPlot(1) = S.yA(j, 0, sz) - 0.6 * S.WheelThick * Math.Sin(THETArad)


                    xToPlot(2) = S.xA(j, 1, sz) + 0.6 * S.WheelThick * Math.Cos(THETArad)
                    yToPlot(2) = S.yA(j, 1, sz) + 0.6 * S.WheelThick * Math.Sin(THETArad)
                    xToPlot(3) = S.xA(j, 1, sz) - 0.6 * S.WheelThick * Math.Cos(THETArad)
                    yToPlot(3) = S.yA(j, 1, sz) - 0.6 * S.WheelThick * Math.Sin(THETArad)
                    'Plot connection between wheels
                    DrawPlan_Rect(g, S.AxleWidth(j) + 0.2 * S.WheelThick, S.WheelDiameter * 0.1, 0.5 * (S.xA(j, 0, sz) + S.xA(j, 1, sz)), 0.5 * (S.yA(j, 0, sz) + S.yA(j, 1, sz)), THETArad, MyG, MyXo, MyYo, SectionPen, Brushes.Crimson)

                    'Plot 4 connected tires
                    For jj = 0 To 3
                        ' Each wheel point is split into two tires at plus and minus 0.6
                        ' WheelThick along (cos THETA, sin THETA), giving four tires per axle.
                        DrawPlan_Rect(g, S.WheelThick, S.WheelDiameter, xToPlot(jj), yToPlot(jj), THETArad, MyG, MyXo, MyYo, SectionPen, MyBrush2)
                    Next

                End If


            Next

            SectionBrush.Dispose()
            SectionPen.Dispose()
            MySmallFont.Dispose()
            MyBrush2.Dispose()
            l1.Dispose()
            l2.Dispose()

        End Sub

        ''' <summary>
        ''' Side-section drawing. The body rectangle spans the x extent of the rotated plan outline
        ''' and rises from 0.35 WheelDiameter above Z to Z + Height. Axles and wheels are drawn on
        ''' top.
        ''' </summary>
        Public Sub DrawSection(ByRef g As System.Drawing.Graphics, ByRef S As Vehicle, _
                         ByRef MyN As Integer, _
                         ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, _
                         ByRef Xc As Double, ByRef Yc As Double, ByRef MyI As ProjectInformation)

            Dim SectionBrush As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.Percent80, Color.Yellow, Color.OrangeRed)
            Dim SectionPen As New Drawing.Pen(Drawing.Color.Red)
            Dim MySmallFont As New Drawing.Font("Verdana", 8, Drawing.FontStyle.Bold)
            Dim j, k As Integer


            Dim sz As Integer
            Dim THETArad As Double


            Dim xi(), yi() As Integer
            Dim xToPlot(), yToPlot() As Double
            Dim MyBrush2 As New Drawing.SolidBrush(Color.LightGray)

            sz = Math.Min(MyN, S.IsActive.GetUpperBound(0))
            If S.IsActive(sz) = False Then
                SectionBrush.Dispose()
                SectionBrush = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DottedDiamond, Color.LightGray, Color.Empty)
                MyBrush2.Color = Drawing.Color.Black
                SectionPen.Color = Drawing.Color.LightGray
                MyBrush2.Color = Drawing.Color.BlanchedAlmond

            End If

            Dim l1 As New Drawing2D.GraphicsPath
            Dim l2 As New Drawing2D.GraphicsPath
            Dim MyType As Integer = S.Type


            Select Case MyType
                Case 0

                    Dim j_N As Integer
                    ReDim xi(3)
                    ReDim yi(3)

                    ReDim xToPlot(3)
                    ReDim yToPlot(3)


                    Dim SumOfLoads As Double

                    xToPlot(0) = S.X(sz) + S.Width / 2
                    yToPlot(0) = S.Y(sz) + S.Lstart

                    xToPlot(1) = S.X(sz) - S.Width / 2
                    yToPlot(1) = yToPlot(0)

                    SumOfLoads = 0
                    For j_N = 0 To S.AxleOffset.GetUpperBound(0)
                        SumOfLoads += S.AxleOffset(j_N)
                    Next


                    yToPlot(2) = yToPlot(0) - SumOfLoads - S.Lstart - S.Lend
                    yToPlot(3) = yToPlot(2)

                    xToPlot(2) = xToPlot(1)
                    xToPlot(3) = xToPlot(0)


                    Dim ptop, pBot As Double
                    ' Example: Z = 0, WheelDiameter 3 and Height 12 give a body from 1.05 to 12.
                    ptop = Z(sz) + 0.35 * WheelDiameter
                    pBot = Z(sz) + Height

                    'Then rotate points
                    Dim xmin2, xmax2 As Double
                    Dim xPCmin, xPCmax As Integer

                    THETArad = S.THETA(sz) * Math.PI / 180

                    Rotate_CoordinatesMult(xToPlot, yToPlot, S.X(sz), S.Y(sz), THETArad)

                    ' Rotation changes the horizontal extent. A 6-wide, 24-long box at THETA 90
                    ' spans about 24 in x instead of 6.
                    xmin2 = Array_FindMin(xToPlot)
                    xmax2 = Array_FindMax(xToPlot)
                    xPCmin = MyXo + (xmin2 - MyG.Xmin) * MyG.ScaleX
                    xPCmax = MyXo + (xmax2 - MyG.Xmin) * MyG.ScaleX

                    For j = 0 To 3

                        xi(j) = CInt(MyXo + (xToPlot(j) - MyG.Xmin) * MyG.ScaleX)
                    Next
                    yi(0) = CInt(MyYo + (MyG.Ymax - ptop) * MyG.ScaleY)
                    yi(1) = CInt(MyYo + (MyG.Ymax - pBot) * MyG.ScaleY)

                    l2.AddLine(xPCmin, yi(0), xPCmax, yi(0))
                    l2.AddLine(xPCmax, yi(0), xPCmax, yi(1))
                    l2.AddLine(xPCmax, yi(1), xPCmin, yi(1))
                    l2.AddLine(xPCmin, yi(0), xPCmin, yi(0))

                    g.FillPath(SectionBrush, l2)
                    g.DrawPath(SectionPen, l2)


                Case 1

                    Dim j_N As Integer
                    ReDim xi(3)
                    ReDim yi(3)

                    ReDim xToPlot(3)
                    ReDim yToPlot(3)


                    Dim SumOfLoads As Double

                    xToPlot(0) = S.X(sz) + S.Width / 2
                    yToPlot(0) = S.Y(sz) + S.Lstart

                    xToPlot(1) = S.X(sz) - S.Width / 2
                    yToPlot(1) = yToPlot(0)


                    ' The cab covers Lfront from the front edge, as in DrawPlan, but only its x
                    ' extent is used.
                    yToPlot(2) = yToPlot(0) - S.Lfront
                    yToPlot(3) = yToPlot(2)

                    xToPlot(2) = xToPlot(1)
                    xToPlot(3) = xToPlot(0)


                    Dim ptop, pBot As Double
                    ptop = Z(sz) + 0.35 * WheelDiameter
                    pBot = Z(sz) + Height

                    'Then rotate points
                    Dim xmin2, xmax2 As Double
                    Dim xPCmin, xPCmax As Integer

                    THETArad = S.THETA(sz) * Math.PI / 180

                    Rotate_CoordinatesMult(xToPlot, yToPlot, S.X(sz), S.Y(sz), THETArad)

                    xmin2 = Array_FindMin(xToPlot)
                    xmax2 = Array_FindMax(xToPlot)
                    xPCmin = MyXo + (xmin2 - MyG.Xmin) * MyG.ScaleX
                    xPCmax = MyXo + (xmax2 - MyG.Xmin) * MyG.ScaleX

                    For j = 0 To 3

                        xi(j) = CInt(MyXo + (xToPlot(j) - MyG.Xmin) * MyG.ScaleX)
                    Next
                    yi(0) = CInt(MyYo + (MyG.Ymax - ptop) * MyG.ScaleY)
                    yi(1) = CInt(MyYo + (MyG.Ymax - pBot) * MyG.ScaleY)

                    l2.AddLine(xPCmin, yi(0), xPCmax, yi(0))
                    l2.AddLine(xPCmax, yi(0), xPCmax, yi(1))
                    l2.AddLine(xPCmax, yi(1), xPCmin, yi(1))
                    l2.AddLine(xPCmin, yi(0), xPCmin, yi(0))

                    g.FillPath(SectionBrush, l2)
                    g.DrawPath(SectionPen, l2)

                    g.FillPath(SectionBrush, l2)
                    g.DrawPath(SectionPen, l2)
                    l2.Reset()

                    SumOfLoads = 0
                    For j_N = 0 To S.AxleOffset.GetUpperBound(0)
                        SumOfLoads += S.AxleOffset(j_N)
                    Next


                    xToPlot(0) = S.X(sz) + S.Width / 2
                    ' The rear body is laid out as in DrawPlan, and only its rotated x extent is
                    ' drawn.
                    yToPlot(0) = S.Y(sz) - SumOfLoads + S.Ltract - S.Lend


                    xToPlot(1) = S.X(sz) - S.Width / 2
                    yToPlot(1) = yToPlot(0)


                    yToPlot(2) = S.Y(sz) - SumOfLoads - S.Lend
                    yToPlot(3) = yToPlot(2)

                    xToPlot(2) = xToPlot(1)
                    xToPlot(3) = xToPlot(0)

                    ptop = Z(sz) + 0.35 * WheelDiameter
                    pBot = Z(sz) + Height

                    'Then rotate points
                    THETArad = S.THETA(sz) * Math.PI / 180

                    Rotate_CoordinatesMult(xToPlot, yToPlot, S.X(sz), S.Y(sz), THETArad)
                    xmin2 = Array_FindMin(xToPlot)
                    xmax2 = Array_FindMax(xToPlot)
                    xPCmin = MyXo + (xmin2 - MyG.Xmin) * MyG.ScaleX
                    xPCmax = MyXo + (xmax2 - MyG.Xmin) * MyG.ScaleX

                    For j = 0 To 3

                        xi(j) = CInt(MyXo + (xToPlot(j) - MyG.Xmin) * MyG.ScaleX)
                    Next
                    yi(0) = CInt(MyYo + (MyG.Ymax - ptop) * MyG.ScaleY)
                    yi(1) = CInt(MyYo + (MyG.Ymax - pBot) * MyG.ScaleY)

                    l2.AddLine(xPCmin, yi(0), xPCmax, yi(0))
                    l2.AddLine(xPCmax, yi(0), xPCmax, yi(1))
                    l2.AddLine(xPCmax, yi(1), xPCmin, yi(1))
                    l2.AddLine(xPCmin, yi(0), xPCmin, yi(0))

                    g.FillPath(SectionBrush, l2)
                    g.DrawPath(SectionPen, l2)


                Case 2

                    Dim j_N As Integer
                    ReDim xi(3)
                    ReDim yi(3)

                    ReDim xToPlot(3)
                    ReDim yToPlot(3)


                    Dim SumOfLoads As Double

                    xToPlot(0) = S.X(sz) + S.Width / 2
                    yToPlot(0) = S.Y(sz) + S.Lstart

                    xToPlot(1) = S.X(sz) - S.Width / 2
                    yToPlot(1) = yToPlot(0)

                    SumOfLoads = 0
                    For j_N = 0 To S.AxleOffset.GetUpperBound(0)
                        SumOfLoads += S.AxleOffset(j_N)
                    Next


                    yToPlot(2) = yToPlot(0) - SumOfLoads - S.Lstart - S.Lend
                    yToPlot(3) = yToPlot(2)

                    xToPlot(2) = xToPlot(1)
                    xToPlot(3) = xToPlot(0)


                    Dim ptop, pBot As Double
                    ptop = Z(sz) + 0.35 * WheelDiameter
                    pBot = Z(sz) + Height

                    'Then rotate points
                    Dim xmin2, xmax2 As Double
                    Dim xPCmin, xPCmax As Integer

                    THETArad = S.THETA(sz) * Math.PI / 180

                    Rotate_CoordinatesMult(xToPlot, yToPlot, S.X(sz), S.Y(sz), THETArad)

                    xmin2 = Array_FindMin(xToPlot)
                    xmax2 = Array_FindMax(xToPlot)
                    xPCmin = MyXo + (xmin2 - MyG.Xmin) * MyG.ScaleX
                    xPCmax = MyXo + (xmax2 - MyG.Xmin) * MyG.ScaleX

                    For j = 0 To 3

                        xi(j) = CInt(MyXo + (xToPlot(j) - MyG.Xmin) * MyG.ScaleX)
                    Next
                    yi(0) = CInt(MyYo + (MyG.Ymax - ptop) * MyG.ScaleY)
                    yi(1) = CInt(MyYo + (MyG.Ymax - pBot) * MyG.ScaleY)

                    l2.AddLine(xPCmin, yi(0), xPCmax, yi(0))
                    l2.AddLine(xPCmax, yi(0), xPCmax, yi(1))
                    l2.AddLine(xPCmax, yi(1), xPCmin, yi(1))
                    l2.AddLine(xPCmin, yi(0), xPCmin, yi(0))

                    g.FillPath(SectionBrush, l2)
                    g.DrawPath(SectionPen, l2)

                    g.FillPath(SectionBrush, l2)
                    g.DrawPath(SectionPen, l2)

            End Select

            THETArad = S.THETA(sz) * Math.PI / 180
            ' Active vehicles draw axles and wheels with a dark grey pen and light grey fill;
            ' inactive ones keep the colours set above.
            If S.IsActive(sz) = True Then
                SectionPen.Color = Drawing.Color.DarkGray
                MyBrush2.Color = Drawing.Color.LightGray
            End If

            For j = 0 To S.AxleOffset.GetUpperBound(0)
                If S.IsTandem(j) = False Then

                    'Axle
                    DrawPlan_Rect(g, S.AxleWidth(j), S.WheelDiameter * 0.1, 0.5 * (S.xA(j, 0, sz) + S.xA(j, 1, sz)), S.zA(j, 0, sz) + 0.5 * S.WheelDiameter, 0, MyG, MyXo, MyYo, SectionPen, Brushes.Crimson)

                    'First wheel
                    Draw_WheelSection(g, S.WheelDiameter, S.WheelThick, 0.65 * S.WheelDiameter, S.xA(j, 0, sz), S.yA(j, 0, sz), S.zA(j, 0, sz), THETArad, MyG, MyXo, MyYo, SectionPen, MyBrush2)
                    'Second wheel
                    Draw_WheelSection(g, S.WheelDiameter, S.WheelThick, 0.65 * S.WheelDiameter, S.xA(j, 1, sz), S.yA(j, 1, sz), S.zA(j, 1, sz), THETArad, MyG, MyXo, MyYo, SectionPen, MyBrush2)
                Else
                    xToPlot(0) = S.xA(j, 0, sz) + 0.6 * S.WheelThick * Math.Cos(THETArad)
                    yToPlot(0) = S.yA(j, 0, sz) + 0.6 * S.WheelThick * Math.Sin(THETArad)
                    xToPlot(1) = S.xA(j, 0, sz) - 0.6 * S.WheelThick * Math.Cos(THETArad)
                    yToPlot(1) = S.yA(j, 0, sz) - 0.6 * S.WheelThick * Math.Sin(THETArad)


                    xToPlot(2) = S.xA(j, 1, sz) + 0.6 * S.WheelThick * Math.Cos(THETArad)
                    yToPlot(2) = S.yA(j, 1, sz) + 0.6 * S.WheelThick * Math.Sin(THETArad)
                    xToPlot(3) = S.xA(j, 1, sz) - 0.6 * S.WheelThick * Math.Cos(THETArad)
                    yToPlot(3) = S.yA(j, 1, sz) - 0.6 * S.WheelThick * Math.Sin(THETArad)

                    'Axle
                    DrawPlan_Rect(g, S.AxleWidth(j), S.WheelDiameter * 0.1, 0.5 * (S.xA(j, 0, sz) + S.xA(j, 1, sz)), S.zA(j, 0, sz) + 0.5 * S.WheelDiameter, 0, MyG, MyXo, MyYo, SectionPen, Brushes.Crimson)

                    For k = 0 To 3
                        ' All four tandem tires use the base height of wheel 0.
                        Draw_WheelSection(g, S.WheelDiameter, S.WheelThick, 0.65 * S.WheelDiameter, xToPlot(k), yToPlot(k), S.zA(j, 0, sz), THETArad, MyG, MyXo, MyYo, SectionPen, MyBrush2)
                    Next
                End If


            Next


            SectionBrush.Dispose()
            SectionPen.Dispose()
            MySmallFont.Dispose()
            MyBrush2.Dispose()
            l1.Dispose()
            l2.Dispose()

        End Sub

        ''' <summary>
        ''' Lengths are multiplied by U.L and axle loads by U.F; THETA is an angle and is not
        ''' scaled. Optional rounding uses U.rL and U.rF, and the wheel arrays are then rebuilt.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            WheelDiameter *= U.L
            WheelThick *= U.L
            Width *= U.L
            Height *= U.L

            Lend *= U.L
            Lstart *= U.L
            Ltract *= U.L
            Lfront *= U.L
            Dim i, n As Integer


            Try
                n = AxleLoad.GetUpperBound(0)
                For i = 0 To n
                    AxleLoad(i) *= U.F
                    AxleWidth(i) *= U.L
                    AxleOffset(i) *= U.L
                Next
            Catch ex As Exception

            End Try

            Try
                ' The stage loop bound comes from X, so Y and Z must be at least as long.
                n = X.GetUpperBound(0)
                For i = 0 To n
                    X(i) *= U.L
                    Y(i) *= U.L
                    Z(i) *= U.L
                Next
            Catch ex As Exception

            End Try


            If DoRound = True Then
                WheelDiameter = Math.Round(WheelDiameter, U.rL)
                WheelThick = Math.Round(WheelThick, U.rL)
                Width = Math.Round(Width, U.rL)
                Height = Math.Round(Height, U.rL)

                Lend = Math.Round(Lend, U.rL)
                Lstart = Math.Round(Lstart, U.rL)
                Ltract = Math.Round(Ltract, U.rL)
                Lfront = Math.Round(Lfront, U.rL)


                Try
                    n = AxleLoad.GetUpperBound(0)
                    For i = 0 To n
                        AxleLoad(i) = Math.Round(AxleLoad(i), U.rF)
                        AxleWidth(i) = Math.Round(AxleWidth(i), U.rL)
                        AxleOffset(i) = Math.Round(AxleOffset(i), U.rL)
                    Next
                Catch ex As Exception

                End Try

                Try
                    n = X.GetUpperBound(0)
                    For i = 0 To n
                        X(i) = Math.Round(X(i), U.rL)
                        Y(i) = Math.Round(Y(i), U.rL)
                        Z(i) = Math.Round(Z(i), U.rL)
                    Next
                Catch ex As Exception

                End Try
            End If

            ' Rebuilds wheel positions from the converted values; a failure here is ignored.
            Try
                GenerateCoordinates()
            Catch ex As Exception

            End Try
        End Sub


#End Region

#Region "3D DETECTION"
        ''' <summary>
        ''' Section hit test at the clamped stage. The point must lie between Z and Z + Height
        ''' vertically. Its X must fall within the rotated body outline's x extent, and that
        ''' outline's y extent must overlap [Ymin, Ymax].
        ''' </summary>
        Public Function Detect(ByRef S As Vehicle, ByRef MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef Ymin As Double, ByRef Ymax As Double) As Boolean

            Dim i As Integer

            'Set up variables
            Dim i2 As Integer = Math.Min(S.IsActive.GetUpperBound(0), MyN)
            Dim t1 As Double = S.Z(i2)
            Dim t2 As Double = t1 + S.Height

            If Z > t2 Or Z < t1 Then

                Detect = False
                Exit Function

            End If


            Dim i1 As Double
            Dim xBox(3) As Double
            Dim yBox(3) As Double
            Detect = False

            xBox(0) = S.X(i2) + S.Width / 2
            ' The outline is always the single box from DrawPlan types 0 and 2, whatever the
            ' vehicle's Type.
            yBox(0) = S.Y(i2) + S.Lstart


            xBox(1) = S.X(i2) - S.Width / 2 : yBox(1) = yBox(0)
            i1 = 0
            For i = 0 To S.AxleOffset.GetUpperBound(0)
                i1 += S.AxleOffset(i)
            Next


            yBox(2) = yBox(0) - i1 - S.Lstart - S.Lend
            yBox(3) = yBox(2)

            xBox(2) = xBox(1) : xBox(3) = xBox(0)


            ' i1 is reused: first as the angle in radians, then as the minimum x of the rotated
            ' box.
            i1 = S.THETA(i2) * Math.PI / 180
            Dim tsingle As Double

            Rotate_CoordinatesMult(xBox, yBox, S.X(i2), S.Y(i2), i1)

            tsingle = Array_FindMax(xBox)

            i1 = Array_FindMin(xBox)


            If X < i1 Or X > tsingle Then Exit Function
            Dim yTop As Double = Array_FindMax(yBox)
            t1 = Array_FindMin(yBox)

            ' This is an overlap test. For example, a box spanning y -18 to 6 is found for the
            ' band [0, 2] but not for [7, 9].
            If t1 > Ymax Then Exit Function
            If yTop < Ymin Then Exit Function

            Detect = True

        End Function

#End Region

    End Class

    ''' <summary>
    ''' Appends one vehicle. MyN is passed as the axle count and the upper bound of Z1 as the stage
    ''' bound, with Type 1. Vehicles after the first copy the previous one and are then renamed.
    ''' </summary>
    Public Sub Vehicle_Add(ByRef U() As Vehicle, ByRef MyN As Integer, ByRef Z1() As Double, ByRef X1 As Double, ByRef Y1 As Double, ByRef UnitSystem As Integer)
        Dim n As Integer
        Dim maxx As Integer
        Try
            n = U.GetUpperBound(0)
        Catch ex As Exception
            n = -1
        End Try

        Try
            'Re-dimension the array
            n = n + 1
            ReDim Preserve U(n)


            'Returns the highest available index in the array
            maxx = Z1.GetUpperBound(0)


            If n = 0 Then
                U(n) = New Vehicle(MyN, maxx, "Vehicle " + CStr(n), 1, UnitSystem)

            Else

                U(n) = New Vehicle(MyN, maxx, "Vehicle " + CStr(n), 1, UnitSystem)
                ' Copy overwrites the new vehicle's arrays with the previous vehicle's sizes and
                ' data, so only the first vehicle keeps the constructor's sizes.
                U(n - 1).Copy(U(n))
                U(n).name = "Vehicle " + CStr(n)

            End If
        Catch ex As Exception
            'Do nothing
        End Try

    End Sub
    ''' <summary>
    ''' Removes index MyN the same way as PointLoad_Delete: data is shifted down by value with Copy,
    ''' and the last slot is dropped. A single vehicle leaves Nothing.
    ''' </summary>
    Public Sub Vehicle_Delete(ByRef U() As Vehicle, ByRef MyN As Integer)
        Dim i As Integer
        Dim n As Integer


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
                    For i = MyN + 1 To n
                        U(i).Copy(U(i - 1))
                    Next
                    ReDim Preserve U(n - 1)
                End If
            End If
        Catch ex As Exception
            'Do nothing
        End Try

    End Sub


    ''' <summary>
    ''' Draws every vehicle in plan without window filtering; the inner Try keeps one failing
    ''' vehicle from stopping the rest.
    ''' </summary>
    Public Sub DrawPlan_Vehicles(ByRef g As System.Drawing.Graphics, ByRef S() As Vehicle, _
                               ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, _
                               ByRef Xc As Double, ByRef Yc As Double, ByRef MyI As ProjectInformation)

        If S Is Nothing = False Then
            Try
                Dim j As Integer
                For j = 0 To S.GetUpperBound(0)
                    Try
                        S(j).DrawPlan(g, S(j), MyN, MyG, MyXo, MyYo, Xc, Yc, MyI)
                    Catch ex As Exception

                    End Try
                Next
            Catch ex As Exception

            End Try

        End If
    End Sub
    ''' <summary>
    ''' Draws vehicles in section. It skips any whose stage Z is outside the graph's vertical range,
    ''' whose wheel y range misses [Ymin, Ymax], or whose wheel x range misses the graph's X window.
    ''' </summary>
    Public Sub Vehicles_DrawSection(ByRef g As System.Drawing.Graphics, ByRef MyN1 As Integer, ByRef V() As Vehicle, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Xc As Double, ByRef Yc As Double, ByRef MyI As ProjectInformation, ByRef Ymin As Double, ByRef Ymax As Double)



        If V Is Nothing = False Then
            Try
                Dim j, nact As Integer
                Dim ytop, ybot As Double
                Dim xtop, xbot As Double
                For j = 0 To V.GetUpperBound(0)

                    Try
                        nact = Math.Min(MyN1, V(j).IsActive.GetUpperBound(0))

                        If V(j).Z(nact) >= MyG.Ymax Or V(j).Z(nact) < MyG.Ymin Then Continue For

                        ' The bounds use only the first and last axles' wheels, so they describe
                        ' wheel positions, not the body outline. ytop holds the minimum y and ybot
                        ' the maximum.
                        ytop = Math.Min(V(j).yA(V(j).xA.GetUpperBound(0), 0, nact), V(j).yA(V(j).xA.GetUpperBound(0), 1, nact))
                        ytop = Math.Min(V(j).yA(0, 0, nact), ytop)
                        ytop = Math.Min(V(j).yA(0, 1, nact), ytop)

                        ybot = Math.Max(V(j).yA(V(j).xA.GetUpperBound(0), 0, nact), V(j).yA(V(j).xA.GetUpperBound(0), 1, nact))
                        ybot = Math.Max(V(j).yA(0, 0, nact), ybot)
                        ybot = Math.Max(V(j).yA(0, 1, nact), ybot)

                        If ybot < Ymin Or ytop > Ymax Then Continue For

                        xtop = Math.Min(V(j).xA(V(j).xA.GetUpperBound(0), 0, nact), V(j).xA(V(j).xA.GetUpperBound(0), 1, nact))
                        xtop = Math.Min(V(j).xA(0, 0, nact), xtop)
                        xtop = Math.Min(V(j).xA(0, 1, nact), xtop)

                        xbot = Math.Max(V(j).xA(V(j).xA.GetUpperBound(0), 0, nact), V(j).xA(V(j).xA.GetUpperBound(0), 1, nact))
                        xbot = Math.Max(V(j).xA(0, 0, nact), xbot)
                        xbot = Math.Max(V(j).xA(0, 1, nact), xbot)

                        If xbot < MyG.Xmin Or xtop > MyG.Xmax Then Continue For

                        V(j).DrawSection(g, V(j), nact, MyG, MyXo, MyYo, Xc, Yc, MyI)
                    Catch ex As Exception

                    End Try
                Next
            Catch ex As Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Builds the vehicle section: a start marker, the upper bound line, each vehicle's ToString
    ''' record, then an end marker.
    ''' </summary>
    Public Function Vehicles_ToString(ByRef V() As Vehicle, ByRef DIVs As String) As String
        Dim i, n As Integer
        Dim tempo As String

        Vehicles_ToString += "**** START VEHICLE DATA****" + vbCrLf

        Try
            n = V.GetUpperBound(0)
        Catch ex As Exception
            n = -1
        End Try

        Vehicles_ToString += CStr(n) + vbCrLf

        If n >= 0 Then

            Try
                For i = 0 To V.GetUpperBound(0)
                    tempo = V(i).ToString(DIVs)
                    Vehicles_ToString += tempo
                Next

            Catch ex As Exception

            End Try
        End If


        Vehicles_ToString += "**** END VEHICLE DATA****" + vbCrLf

    End Function
    ''' <summary>
    ''' Same cursor scheme as PointLoads_FromString: skip the header, read the upper bound, parse
    ''' each record, then skip the closing line.
    ''' </summary>
    Public Sub Vehicles_FromString(ByRef e As String, ByRef n As Integer, ByRef U() As Vehicle, ByRef DIVS As String, ByRef MyVER As Double)
        Dim index2 As Integer = e.IndexOf(vbCrLf, n)
        Dim temp_substring As String = e.Substring(n, index2 - n)
        Dim i, NVEH As Integer

        n += temp_substring.Length + 2

        index2 = e.IndexOf(vbCrLf, n)
        temp_substring = e.Substring(n, index2 - n)
        NVEH = CInt(temp_substring)
        n += temp_substring.Length + 2

        Try
            If NVEH < 0 Then
                U = Nothing
            Else
                'Redim load array
                ReDim Preserve U(NVEH)

                For i = 0 To NVEH
                    U(i) = New Vehicle(0, 0, CStr(i), 0, 1)

                Next
            End If

        Catch ex As Exception
            NVEH = -1
        End Try

        ' A parse error in one vehicle stops the rest, and n stays where that parse stopped.
        If NVEH >= 0 Then

            Try


                For i = 0 To NVEH
                    U(i).FromString(e, n, DIVS, MyVER)


                Next
            Catch ex As Exception


            End Try

        End If
        ' Skips the end marker line.
        index2 = e.IndexOf(vbCrLf, n)
        temp_substring = e.Substring(n, index2 - n)
        n += temp_substring.Length + 2


    End Sub

#End Region

#Region "POINT LOAD TO SURCHARGE GRID"

    ''' <summary>
    ''' Adds the lateral pressure of every wheel of one active vehicle to the wall's QpresI and
    ''' QpresJ columns for MyN1. Only vehicles whose stage-0 X is at or left of the wall face RES.x
    ''' contribute; others return without adding anything.
    ''' </summary>
    Public Sub Vehicle_PlaceQxToWall(ByRef MyN1 As Integer, ByRef U As Vehicle, ByRef ST As Stage, ByRef MyW As WallResults,
                           ByRef Windex As Integer, ByRef MyU As Integer,
                           ByRef tempUserCode As General_SoilCode,
                           ByRef SoilCase1 As Integer, ByRef DS As DesignSection, ByRef DR_Side As Integer, ByRef EchoString As String, ByRef MyIndex As Integer,
                           ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
                           ByRef P3 As Project3D_Deep)

        'Place the vehicle wheel loads on the wall
        Dim k As Integer
        Dim j As Integer


        Dim n1 As Integer

        n1 = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        If U.IsActive(n1) = True Then
            Dim nThild As Integer

            Dim theta As Double = DS.AngleFromY * Math.PI / 180

            Dim Qn() As Double
            Dim Qp() As Double
            Dim X() As Double
            Dim Y() As Double
            Dim EL2() As Double
            Dim v() As Double
            Dim EQV2() As Double

            Dim Ymin, YR As Double 'First node below ground surface
            Dim xYELMaxMin As Double
            Dim LF As Double
            Dim RNode As Integer

            ' The start elevation is the lower of the surface from Y_Surface and the vehicle's Z
            ' at the clamped stage.
            Ymin = Math.Min(Y_Surface(n1, MyW.x, DS), U.Z(n1))
            YR = Ymin

            LF = LoadFactor_Vehicle(n1, U, MyIndex, DS, ST, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor)
            LF = LF * ST.mElasticLoads

            Dim LscalePlan As Double

            If MyU >= 2 Then
                LscalePlan = 0.25 * ModMain.UnitConvert(1).L / ModMain.UnitConvert(MyU - 1).L
            End If

            Try
                Dim yMax As Double = ST.WallTopActive
                Dim yMax_SoilOnLeft As Double

                If U.X(0) <= MyW.RES.x Then
                    'Soil is to the left of the wall
                    j = MyW.Find_iAtEL(Ymin)
                    xYELMaxMin = MyW.RES.x
                    yMax_SoilOnLeft = Y_Surface(n1, MyW.x, DS)
                    nThild = -1
                Else
                    Exit Sub
                End If

                yMax = Math.Min(yMax_SoilOnLeft, yMax)
                ' The wall span passed to the AREMA routine runs from min(surface, WallTopActive)
                ' down to WallBottomActive.
                Dim DYwalls As Double = yMax - ST.WallBottomActive

                ' No nodes remain below the start node, so nothing is added.
                If j >= MyW.QpresI.GetUpperBound(0) Then Exit Try

                'Need to create for loop here for multiple points; and need
                'to set up points as array function
                Dim I_Max As Integer
                I_Max = MyW.QpresI.GetUpperBound(0) - j
                ReDim Qn(I_Max)
                ReDim Qp(I_Max)
                ReDim v(I_Max)
                ReDim EQV2(I_Max)
                ReDim EL2(I_Max)
                ReDim X(I_Max)
                ReDim Y(I_Max)

                Dim P As PointLoad
                For k = 0 To I_Max
                    RNode = k + j
                    EL2(k) = MyW.RES.EL(RNode)
                    X(k) = xYELMaxMin
                    Y(k) = MyW.RES.y

                    v(k) = MyW.nPoissonI(RNode)

                    EQV2(k) = MyW.nPoissonJ(RNode)

                Next

                'Each axle carries two wheels, each with half of the axle load
                P = New PointLoad(n1, "TEMP")
                For k = 0 To U.AxleOffset.GetUpperBound(0)
                    For iW As Integer = 0 To 1
                        P.X = U.xA(k, iW, n1)
                        P.Y = U.yA(k, iW, n1)
                        P.Z(n1) = U.zA(k, iW, n1)
                        ' Each wheel carries half the axle load; for example, AxleLoad 20 gives 10
                        ' per wheel.
                        P.Pz(n1) = U.AxleLoad(k) * 0.5
                        P.IsActive(n1) = True

                        If DS.OptUseDistributionSurchargeApproachLEM = 8 Then
                            CALC_PointLoadQx_AREMA(n1, Qn, X, Y, EL2, v, P, 1, theta, DYwalls)
                            CALC_PointLoadQx_AREMA(n1, Qp, X, Y, EL2, EQV2, P, 1, theta, DYwalls)
                        Else
                            CALC_PointLoadQx(n1, Qn, X, Y, EL2, v, P, LF, theta)
                            CALC_PointLoadQx(n1, Qp, X, Y, EL2, EQV2, P, LF, theta)
                        End If
                    Next
                Next


                'Superposition !!
                For k = 0 To I_Max
                    RNode = k + j

                    ' Only the left-side branch is reached here, so positive sums are kept and
                    ' negative ones set to zero before being added to the stage column.
                    If nThild = -1 Then
                        Qn(k) = Math.Max(Qn(k), 0)
                        Qp(k) = Math.Max(Qp(k), 0)
                    ElseIf nThild = 1 Then
                        Qn(k) = -Math.Max(Qn(k), 0)
                        Qp(k) = -Math.Max(Qp(k), 0)
                    End If

                    MyW.QpresI(RNode, MyN1) += Qn(k)
                    MyW.QpresJ(RNode, MyN1) += Qp(k)
                Next
            Catch ex As Exception
                'Don't do anything
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Adds the vertical stress of each wheel, at half the axle load, to a stress grid. A wheel
    ''' whose depth is not greater than the grid's first depth Z(0, 0) is skipped. For example, with
    ''' Z(0, 0) = 2, a wheel at 1.5 is skipped and one at 2.5 is included.
    ''' </summary>
    Public Sub Vehicle_surchargeArrayQZ(ByRef MyN1 As Integer, ByRef qZ(,) As Double, ByRef X(,) As Double, ByRef Y(,) As Double, ByRef Z(,) As Double, ByRef v(,) As Double, ByRef U As Vehicle, ByRef LF As Double)

        Dim k, nact As Integer
        nact = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        ' The temporary load's arrays reach index nact, the stage it is evaluated at.
        Dim P As New MOD_PointLoads.PointLoad(nact, "TEMP")
        Dim LFa As Double = LF

        nact = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        If U.IsActive(nact) = True Then
            Try
                For k = 0 To U.AxleOffset.GetUpperBound(0)
                    Try
                        P.X = U.xA(k, 0, nact)
                        P.Y = U.yA(k, 0, nact)
                        P.Z(nact) = U.zA(k, 0, nact)
                        P.Pz(nact) = U.AxleLoad(k) * 0.5
                        P.IsActive(nact) = True

                        If Not (P.Z(nact) <= Z(0, 0)) Then
                            CALC_PointLoadQzArray(nact, qZ, X, Y, Z, v, P, LFa)
                        End If


                        P.X = U.xA(k, 1, nact)
                        P.Y = U.yA(k, 1, nact)
                        P.Z(nact) = U.zA(k, 1, nact)
                        P.Pz(nact) = U.AxleLoad(k) * 0.5


                        ' Continue For moves on to the next axle, which is safe because the second
                        ' wheel is the last step for this axle.
                        If P.Z(nact) <= Z(0, 0) Then Continue For
                        CALC_PointLoadQzArray(nact, qZ, X, Y, Z, v, P, LFa)
                    Catch ex As Exception

                    End Try
                Next

            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns the index of the first vehicle whose Detect hits the section point (X, Z) at stage
    ''' MyN, or -1 when none does or V is Nothing.
    ''' </summary>
    Function Vehicles_DetectSection(ByVal MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef V() As Vehicle, ByRef DS As DesignSection) As Integer
        Dim i As Integer
        Dim DT As Integer
        Dim ymin, ymax As Double
        'Default value (no detection)
        DT = -1

        Try
            For i = 0 To V.GetUpperBound(0)


                If V(i).Detect(V(i), MyN, X, Z, ymin, ymax) = True Then
                    DT = i
                    GoTo 100
                End If

            Next
        Catch ex As Exception
            'Do nothing
            DT = -1
        End Try
100:

        Vehicles_DetectSection = DT


    End Function


#End Region


End Module
