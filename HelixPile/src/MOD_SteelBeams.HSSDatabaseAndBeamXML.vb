' Reads hollow structural section rows from a tab-delimited text table to fill a combo box or a
' SteelBeam, and moves SteelBeam values through XML and Beam_Check values through a delimited
' string. Both table readers skip the first two lines and filter rows by the standard code in
' column 1, where 0 accepts every row. SteelBeamToXML and SteelBeamFromXML are matched by element
' name, and BeamCheckToString and StringToBeamCheck are matched by field order, so each pair must
' be changed together.
Imports System.Xml

Partial Module MOD_SteelBeams
    ''' <summary>
    ''' Fills myCBX with the section names in column 0 of the table, keeping only rows whose column
    ''' 1 code equals the requested standard.
    ''' </summary>
    Sub UpdateHSSsecitonListFromDB(ByRef myCBX As ComboBox, ByRef MyUnitSystem As Integer, ByRef MyStandard1 As Integer)

        ' Any error, such as a missing file or a non-numeric column 1, jumps to the close, so the
        ' combo box keeps whatever rows were added before the failure.
        On Error GoTo L0

        Dim FN As String = ParentDirectory & "TXTdata\" & "HSS-SECTION-DATA-NEW.txt"
        ' The standard is capped at 4, so a request of 7 lists rows coded 4, while a request of 0
        ' lists every row.
        Dim mt As Integer = Math.Min(MyStandard1, 4)
        Dim strLIN As String
        Dim F As Integer = 103
        myCBX.Items.Clear()

        Dim i As Integer = -1
        FileOpen(F, FN, OpenMode.Input)
        While EOF(F) = False
            strLIN = LineInput(F)
            i += 1
            ' The first two lines are headers: i is 0 and 1 for them, so data starts at i = 2.
            If i > 1 Then
                Dim MyV As String() = strLIN.Split(CChar(vbTab))
                If MyV(0) IsNot Nothing Then
                    Dim mu As Integer = MyV(1)
                    ' Column 1 is converted implicitly to Integer, and mt = 0 bypasses the
                    ' comparison.
                    If mt = 0 Or mu = mt Then
                        myCBX.Items.Add(MyV(0))
                    End If
                End If
            End If
        End While

L0:
        FileClose(F)

    End Sub
    ''' <summary>
    ''' Looks up the first row whose name equals DES and whose standard matches, fills W from it,
    ''' converts it to MyUnits and returns True; if no row matches or an error occurs, W is left as
    ''' passed and the result stays False.
    ''' </summary>
    Function HSS_Beam_FromDataBase(ByRef DES As String, ByRef W As SteelBeam, ByRef MyStandard As Integer, ByRef MyUnits As Integer) As Boolean
        On Error GoTo L0

        HSS_Beam_FromDataBase = False

        Dim FN As String = ParentDirectory & "TXTdata\" & "HSS-SECTION-DATA-NEW.txt"
        Dim F As Integer = 119
        Dim strLIN As String
        Dim X As SteelBeam


        FileOpen(F, FN, OpenMode.Input)

        Dim i As Integer = -1

        While EOF(F) = False
            strLIN = LineInput(F)
            i += 1
            If i = 0 Then
                Dim MyL0 As String() = strLIN.Split(CChar(vbTab))
            End If

            If i > 1 Then
                Dim MyV As String() = strLIN.Split(CChar(vbTab))
                If MyV(0) IsNot Nothing Then
                    Dim mu As Integer = MyV(1)
                    ' Unlike the list filler, the standard here is not capped at 4, so a value
                    ' above 4 only matches rows carrying that exact code.
                    If MyV(0) = DES AndAlso (MyStandard = 0 Or mu = MyStandard) Then
                        X.Name = MyV(0)
                        X.DES = MyV(0)
                        X.Section = X.DES

                        X.Type = 2 ' as specified here : BeamType.HollowRectangular

                        ' Column 2 gives the unit system the row's numbers are written in, and is
                        ' later compared with MyUnits.
                        Dim UNITS As Integer = MyV(2)
                        X.W = CDbl(MyV(3))
                        ' Only rows in unit system 2 have their weight scaled by this factor;
                        ' other rows keep column 3 unchanged.
                        If UNITS = 2 Then X.W *= 0.00980665
                        ' The single wall thickness in column 4 is used for flange, web and plate
                        ' thickness, and columns 5 and 6 are not read.
                        X.tf = CDbl(MyV(4))
                        X.tw = CDbl(MyV(4))
                        X.tP = CDbl(MyV(4))

                        X.A = CDbl(MyV(7))
                        X.Ixx = CDbl(MyV(8))
                        X.Sxx = CDbl(MyV(9))
                        X.rX = CDbl(MyV(10))
                        X.Zxx = CDbl(MyV(11))
                        X.Iyy = CDbl(MyV(12))
                        X.Syy = CDbl(MyV(13))
                        X.rY = CDbl(MyV(14))
                        X.Zyy = CDbl(MyV(15))
                        X.J = CDbl(MyV(16))
                        ' Computed as the square root of J over A, for example J = 10 and A = 2.5
                        ' give rT = 2.
                        X.rT = Math.Sqrt(CDbl(MyV(16)) / CDbl(MyV(7)))
                        ' The warping constant is set to a fixed value instead of being read from
                        ' the table.
                        X.Cw = 100000

                        X.D = CDbl(MyV(19))
                        X.bf = CDbl(MyV(20))

                        If MyUnits <> UNITS Then
                            ' UnitConvert is indexed from zero, so the unit codes in the file and
                            ' in MyUnits start at 1.
                            Dim UNITCONV As UnitConversion = DetermineUnitConvertor(UnitConvert(UNITS - 1), UnitConvert(MyUnits - 1))
                            ModifyUnits_SteelBeam(X, UNITCONV, True)
                        End If
                        ' Fy and E come from the caller's W, so the material settings survive
                        ' while the geometry is replaced.
                        X.Fy = W.Fy
                        X.E = W.E
                        W = X
                        HSS_Beam_FromDataBase = True
                        Exit While
                    End If
                End If

            End If
        End While

' Both a normal finish and an error pass through here, so the file number is released on either
' path.
L0:
        FileClose(F)
    End Function


    ''' <summary>
    ''' Writes one element named GENNAME with an ID attribute and one child element per SteelBeam
    ''' field, converting each value to text implicitly.
    ''' </summary>
    Sub SteelBeamToXML(ByRef x As XmlWriter, ByRef ID As String, ByRef S As SteelBeam, Optional ByRef GENNAME As String = "SteelBeamSection")
        x.WriteStartElement(GENNAME)
        x.WriteAttributeString("ID", ID)
        x.WriteElementString("DES", S.DES)

        x.WriteElementString("Name", S.Name)
        x.WriteElementString("Section", S.Section)

        x.WriteElementString("Type", S.Type)
        x.WriteElementString("IsCustom", S.IsCustom)
        x.WriteElementString("IsComposite", S.IsComposite)

        x.WriteElementString("WebIsCompact", S.WebIsCompact)
        x.WriteElementString("WebIsCompactB", S.WebIsCompactB)
        x.WriteElementString("FlangeIsCompact", S.FlangeIsCompact)
        x.WriteElementString("FlangeIsCompactB", S.FlangeIsCompactB)

        ' The color is stored as its ARGB integer so SteelBeamFromXML can rebuild it with
        ' Color.FromArgb.
        x.WriteElementString("MyColor", S.MyColor.ToArgb.ToString())
        x.WriteElementString("Rotation", S.Rotation)

        x.WriteElementString("IsFlat", S.IsFlat)

        x.WriteElementString("E", S.E)
        x.WriteElementString("Ixx", S.Ixx)
        x.WriteElementString("Iyy", S.Iyy)
        x.WriteElementString("Sxx", S.Sxx)
        x.WriteElementString("Syy", S.Syy)
        x.WriteElementString("A", S.A)
        x.WriteElementString("D", S.D)
        x.WriteElementString("tP", S.tP)
        x.WriteElementString("bf", S.bf)
        x.WriteElementString("tf", S.tf)
        x.WriteElementString("tw", S.tw)
        x.WriteElementString("T", S.T)
        x.WriteElementString("k", S.k)
        x.WriteElementString("Fy", S.Fy)
        x.WriteElementString("Fall", S.Fall)
        x.WriteElementString("Fmax", S.Fmax)


        x.WriteElementString("rX", S.rX)
        x.WriteElementString("rY", S.rY)
        x.WriteElementString("rT", S.rT)
        x.WriteElementString("J", S.J)

        x.WriteElementString("W", S.W)
        x.WriteElementString("Cw", S.Cw)

        x.WriteElementString("Zxx", S.Zxx)
        x.WriteElementString("Zyy", S.Zyy)

        x.WriteElementString("Standard", S.Standard)
        x.WriteElementString("IsWelded", S.IsWelded)
        x.WriteElementString("IsColdFormed", S.IsColdFormed)
        x.WriteEndElement()

    End Sub
    ''' <summary>
    ''' Copies each recognised child element of xL into S by local name, in any order; unknown
    ''' elements are ignored and absent ones leave S's existing values untouched, so the caller's S
    ''' supplies the defaults.
    ''' </summary>
    Sub SteelBeamFromXML(ByRef xL As XmlNode, ByRef ID As String, ByRef S As SteelBeam)
        For Each x As XmlNode In xL.ChildNodes
            Dim mmm As String
            mmm = x.LocalName
            Select Case mmm
                Case "DES"
                    S.DES = x.InnerText
                Case "Name"
                    S.Name = x.InnerText
                Case "Section"
                    S.Section = x.InnerText
                Case "Type"
                    S.Type = x.InnerText

                Case "IsCustom"
                    S.IsCustom = x.InnerText

                Case "IsComposite"
                    S.IsComposite = x.InnerText


                Case "WebIsCompact"
                    S.WebIsCompact = x.InnerText

                Case "WebIsCompactB"
                    S.WebIsCompactB = x.InnerText

                Case "FlangeIsCompact"
                    S.FlangeIsCompact = x.InnerText

                Case "FlangeIsCompactB"
                    S.FlangeIsCompactB = x.InnerText

                Case "MyColor"
                    ' Reverses the ARGB integer written by SteelBeamToXML; non-numeric text throws
                    ' here, because this routine has no error handler.
                    Dim ColorArgb As Integer = CType(x.InnerText, Integer)
                    S.MyColor = Color.FromArgb(ColorArgb)

                Case "Rotation"
                    S.Rotation = x.InnerText

                Case "IsFlat"
                    S.IsFlat = x.InnerText

                Case "E"
                    S.E = x.InnerText

                Case "Ixx"
                    S.Ixx = x.InnerText
                Case "Iyy"
                    S.Iyy = x.InnerText
                Case "Sxx"
                    S.Sxx = x.InnerText
                Case "Syy"
                    S.Syy = x.InnerText
                Case "A"
                    S.A = x.InnerText

                Case "D"
                    S.D = x.InnerText
                Case "tP"
                    S.tP = x.InnerText

                Case "bf"
                    S.bf = x.InnerText
                Case "tf"
                    S.tf = x.InnerText
                Case "tw"
                    S.tw = x.InnerText
                Case "T"
                    S.T = x.InnerText
                Case "k"
                    S.k = x.InnerText
                Case "Fy"
                    S.Fy = x.InnerText

                Case "Fall"
                    S.Fall = x.InnerText
                Case "Fmax"
                    S.Fmax = x.InnerText


                Case "rX"
                    S.rX = x.InnerText
                Case "rY"
                    S.rY = x.InnerText
                Case "rT"
                    S.rT = x.InnerText

                Case "J"
                    S.J = x.InnerText

                Case "W"
                    S.W = x.InnerText
                Case "Cw"
                    S.Cw = x.InnerText

                Case "Zxx"
                    S.Zxx = x.InnerText
                Case "Zyy"
                    S.Zyy = x.InnerText

                Case "Standard"
                    S.Standard = x.InnerText

                Case "IsWelded"
                    S.IsWelded = x.InnerText

                Case "IsColdFormed"
                    S.IsColdFormed = x.InnerText

            End Select
        Next
    End Sub
    ''' <summary>
    ''' Appends twelve fields to e separated by DIVS and ends the record with vbCrLf;
    ''' StringToBeamCheck reads them back in this exact order.
    ''' </summary>
    Sub BeamCheckToString(ByRef e As String, ByRef B As Beam_Check, ByRef DIVS As String)
        e &= B.AnA & DIVS & B.AnB & DIVS & B.UseAngleA & DIVS & B.Cb & DIVS & B.CmX & DIVS & B.CmY & DIVS & B.IncludeWeight & DIVS
        e &= B.Kx & DIVS & B.Ky & DIVS & B.Lb & DIVS & B.Lx & DIVS & B.Ly & vbCrLf
    End Sub
    ''' <summary>
    ''' Parses one record written by BeamCheckToString, starting at index nST of e, and returns the
    ''' index just past its closing vbCrLf so the next record can be read.
    ''' </summary>
    Function StringToBeamCheck(ByRef e As String, ByVal nST As Integer, ByRef B As Beam_Check, ByRef DIVS As String) As Integer
        Dim ds As String

        Dim nn = e.Length - 1
        Dim ns As Integer
        ns = nST

        ' Each field is read starting at ns, bounded by nn, which is the last index of e.
        B.AnA = GetTextToChar(e, ns, nn, DIVS, True)
        ds = B.AnA.ToString
        ' The cursor moves by the length of the parsed value's text plus one for the divider. For
        ' example, Kx = 1 advances ns by 2, so this only stays aligned if the value prints back
        ' exactly as it was written.
        ns += ds.Length + 1
        B.AnB = GetTextToChar(e, ns, nn, DIVS, True)
        ds = B.AnB.ToString
        ns += ds.Length + 1
        B.UseAngleA = GetTextToChar(e, ns, nn, DIVS, True)
        ds = B.UseAngleA.ToString
        ns += ds.Length + 1
        B.Cb = GetTextToChar(e, ns, nn, DIVS, True)
        ds = B.Cb.ToString
        ns += ds.Length + 1
        B.CmX = GetTextToChar(e, ns, nn, DIVS, True)
        ds = B.CmX.ToString
        ns += ds.Length + 1
        B.CmY = GetTextToChar(e, ns, nn, DIVS, True)
        ds = B.CmY.ToString
        ns += ds.Length + 1
        B.IncludeWeight = GetTextToChar(e, ns, nn, DIVS, True)
        ds = B.IncludeWeight.ToString
        ns += ds.Length + 1
        B.Kx = GetTextToChar(e, ns, nn, DIVS, True)
        ds = B.Kx.ToString
        ns += ds.Length + 1
        B.Ky = GetTextToChar(e, ns, nn, DIVS, True)
        ds = B.Ky.ToString
        ns += ds.Length + 1
        B.Lb = GetTextToChar(e, ns, nn, DIVS, True)
        ds = B.Lb.ToString
        ns += ds.Length + 1
        B.Lx = GetTextToChar(e, ns, nn, DIVS, True)
        ds = B.Lx.ToString
        ns += ds.Length + 1
        ' The last field ends at the line break instead of DIVS.
        B.Ly = GetTextToChar(e, ns, nn, vbCrLf, True)
        ds = B.Ly.ToString
        ' vbCrLf is two characters, so the final step adds 2 instead of 1.
        ns += ds.Length + 2
        Return ns
    End Function

End Module
