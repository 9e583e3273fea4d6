' Reads steel section properties, stores beam-check settings and writes sections to XML, sharing
' the SteelBeam and Beam_Check structures across these routines. GetSteelBeamFromDataBaseNew scans
' a tab-separated section table for a matching designation, fills a SteelBeam and converts it to
' the caller's unit system when the table's stored unit differs. BeamCheckToString and
' StringToBeamCheck form a matched pair: the reader walks the same twelve fields in the same order
' the writer appends them, so both must change together. The rectangle and I-beam helpers are
' closed-form section property formulas.
Partial Module MOD_SteelBeams

    Public Function GetSteelBeamFromDataBaseNew(ByVal MyDES As String, ByRef MyBM As SteelBeam, ByVal ReadMetricDB As Boolean, ByRef MyU As Integer, ByRef DoRound As Boolean) As Boolean
        Dim MyFile As Integer, line As String, DATA() As String, RetValue As Boolean, MyS As String
        Dim st As Integer, U As Integer
        RetValue = False
        ' The combined table is the default; the Canadian flag switches the whole search to the
        ' other file.
        MyS = ParentDirectory & "TXTdata\DATABASE_v3comb.txt"
        If ReadCanadianSteelMemberDatabase Then
            MyS = ParentDirectory & "TXTdata\Database_Steel_Canadian.txt"
        End If
        ' st counts lines from zero, so the two header lines (st 0 and 1) are skipped before any
        ' row is parsed.
        st = (-1)
        Try
            ' File number 1 is fixed and closed first, so a handle left open on that number does
            ' not make FileOpen fail.
            MyFile = 1
            FileClose(MyFile)
            FileOpen(MyFile, MyS, OpenMode.Input)
            Do While EOF(MyFile) <> True
                st = st + 1
                line = LineInput(MyFile)
                If st >= 2 Then
                    ' Decimal separators are normalised to "." before the CDbl calls parse the
                    ' columns.
                    Smart_DecimalStringReplace(line, ".")
                    DATA = line.Split(ControlChars.Tab)
                    ' Rows with five or fewer columns are ignored; a matching row with fewer than
                    ' 21 columns throws during parsing, the Catch swallows it, and the function
                    ' returns False because RetValue is set only after every column has been read.
                    If DATA.GetUpperBound(0) > 4 Then
                        ' Designations match case-insensitively, and the first matching row wins
                        ' because Exit Do stops the scan.
                        If DATA(0).ToUpper = MyDES.ToUpper Then
                            MyBM.DES = MyDES
                            MyBM.Section = MyDES
                            MyBM.W = CDbl(DATA(1))
                            MyBM.Standard = CInt(DATA(2))
                            U = CInt(DATA(3))
                            MyBM.Type = 0
                            ' Both "C" and "U" in column 4 give Type 3; any other code leaves Type
                            ' 0.
                            If DATA(4) = "C" Then
                                MyBM.Type = 3
                            End If
                            If DATA(4) = "U" Then
                                MyBM.Type = 3
                            End If
                            MyBM.A = CDbl(DATA(5))
                            MyBM.D = CDbl(DATA(6))
                            MyBM.bf = CDbl(DATA(7))
                            MyBM.tw = CDbl(DATA(8))
                            MyBM.tf = CDbl(DATA(9))
                            MyBM.k = CDbl(DATA(SteelBeam_Type_DoubleH))
                            ' T is the depth minus twice k, e.g. D = 12 and k = 1 give T = 10.
                            MyBM.T = MyBM.D - 2 * MyBM.k
                            MyBM.Ixx = CDbl(DATA(11))
                            MyBM.Zxx = CDbl(DATA(12))
                            MyBM.Sxx = CDbl(DATA(13))
                            MyBM.rX = CDbl(DATA(14))
                            MyBM.Iyy = CDbl(DATA(15))
                            MyBM.Zyy = CDbl(DATA(16))
                            MyBM.Syy = CDbl(DATA(17))
                            MyBM.rY = CDbl(DATA(18))
                            MyBM.rT = Math.Round(rT_Beam(MyBM.Iyy, MyBM.A, MyBM.tw, MyBM.D - 2 * MyBM.k, MyBM.D, MyBM.k), 2)
                            MyBM.J = CDbl(DATA(19))
                            MyBM.Cw = CDbl(DATA(20))
                            RetValue = True
                            Exit Do
                        End If
                    End If
                End If
            Loop
        Catch ex As Exception
        End Try
        Try
            FileClose(MyFile)
        Catch ex As Exception
        End Try
        If RetValue = True Then
            ' U is the unit code stored in the row; UnitConvert is indexed from zero, so codes are
            ' 1-based and converted only when they differ from the requested MyU.
            If MyU <> U Then
                ModifyUnits_SteelBeam(MyBM, DetermineUnitConvertor(UnitConvert(U - 1), UnitConvert(MyU - 1)), DoRound)
            End If
        End If
        Return RetValue
    End Function
    Public Function GetSteelBeamDuctileDatabaseFile(ByVal MyDES As String, ByRef MyBM As SteelBeam, ByRef MyI As ProjectInformation) As Boolean
        Dim MyDIR As String, RetValue As Boolean
        RetValue = False
        MyDIR = ParentDirectory & "TXTdata\DuctilePiles\DIP_PILES.txt"

        Return RetValue
    End Function
    ''' <summary>
    ''' With CopyOnlyResults True, only the computed stresses, capacities and checks are copied, and
    ''' B2 keeps its own lengths, factors and code choice.
    ''' </summary>
    Public Sub CopyBeamCheck(ByRef B1 As Beam_Check, ByRef B2 As Beam_Check, ByRef CopyOnlyResults As Boolean)
        If CopyOnlyResults = False Then
            B2.Lx = B1.Lx
            B2.Ly = B1.Ly
            B2.Lb = B1.Lb
            B2.Ltotal = B1.Ltotal
            B2.Cb = B1.Cb
            B2.CmX = B1.CmX
            B2.CmY = B1.CmY
            B2.Kx = B1.Kx
            B2.Ky = B1.Ky
            B2.SteelCode = B1.SteelCode
            B2.SteelIndex = B1.SteelIndex
        End If
        B2.StressCheck = B1.StressCheck
        B2.Fa = B1.Fa
        B2.Fbx = B1.Fbx
        B2.Fby = B1.Fby
        B2.Pa = B1.Pa
        B2.MaX = B1.MaX
        B2.MaY = B1.MaY
        B2.VcapXX = B1.VcapXX
        B2.VcapYY = B1.VcapYY
        B2.StressCheckV = B1.StressCheckV
    End Sub
    ''' <summary>
    ''' Uses tf·bf³·h²/24 with h = D − tf, the distance between flange centrelines; e.g. tf = 1, bf
    ''' = 10, D = 21 gives 1·1000·400/24 ≈ 16666.7.
    ''' </summary>
    Public Function Steel_Ibeam_Cw(ByRef B As SteelBeam) As Double
        Dim Cw As Double
        Cw = B.tf * (B.bf ^ 3) * ((B.D - B.tf) ^ 2) / 24.0#
        Return Cw
    End Function
    ''' <summary>
    ''' Plastic modulus of a solid rectangle about its strong axis; b = 2, h = 6 gives 18.
    ''' </summary>
    Public Function RectZxx(ByRef b As Double, ByRef h As Double) As Double
        Return b * (h ^ 2) / 4
    End Function
    ''' <summary>
    ''' Elastic modulus b·h²/6; b = 2, h = 6 gives 12, so the shape factor Z/S is 1.5.
    ''' </summary>
    Public Function RectSxx(ByRef b As Double, ByRef h As Double) As Double
        Return b * (h ^ 2) / 6
    End Function
    ''' <summary>
    ''' Second moment of area b·h³/12; b = 2, h = 6 gives 36.
    ''' </summary>
    Public Function RectIxx(ByRef b As Double, ByRef h As Double) As Double
        Return b * (h ^ 3) / 12
    End Function


    ''' <summary>
    ''' Fields not assigned here, such as Ltotal, SteelCode, the shear capacities and StressCheckV,
    ''' keep their previous values.
    ''' </summary>
    Public Sub ResetBeamCheck(ByRef B As Beam_Check)
        B.AnA = 0
        B.AnB = 0
        B.IncludeWeight = True
        B.UseAngleA = False
        B.Lx = 0
        B.Ly = 0
        B.Lb = 0
        ' Cb is reset to zero while the moment and length factors reset to 1.0.
        B.Cb = 0.0
        B.CmX = 1.0
        B.CmY = 1.0
        B.Kx = 1.0
        B.Ky = 1.0
        ' StressCheck starts at −1, a value distinct from any zero result written later.
        B.StressCheck = (-1)
        B.Fa = 0
        B.Fbx = 0
        B.Fby = 0
        B.Pa = 0
        B.MaX = 0
        B.MaY = 0
    End Sub
    ''' <summary>
    ''' Appends one CRLF-terminated record of twelve comma-separated values to S; this order is the
    ''' one StringToBeamCheck reads.
    ''' </summary>
    Public Sub BeamCheckToString(ByRef S As String, ByRef B As Beam_Check)
        S = S & CStr(B.AnA) & "," & CStr(B.AnB) & "," & CStr(B.UseAngleA) & "," & CStr(B.Cb) & "," & CStr(B.CmX) & "," & CStr(B.CmY) & "," & CStr(B.IncludeWeight) & ","
        S = S & CStr(B.Kx) & "," & CStr(B.Ky) & "," & CStr(B.Lb) & "," & CStr(B.Lx) & "," & CStr(B.Ly) & vbCrLf
    End Sub
    ''' <summary>
    ''' Returns the index just past the record's CRLF, so successive calls can read consecutive
    ''' records from one string.
    ''' </summary>
    Public Function StringToBeamCheck(ByRef S As String, ByVal nST As Integer, ByRef B As Beam_Check) As Integer
        Dim U As Integer, test As String
        U = S.Length - 1
        B.AnA = GetTextToChar(S, nST, U, ",", True)
        test = B.AnA.ToString
        ' The cursor moves by the length of the parsed value re-rendered as text plus one for the
        ' comma; e.g. nST = 0 and AnA parsed as 0 gives nST = 2. This works only when ToString
        ' reproduces the stored text's length exactly.
        nST = nST + test.Length + 1
        B.AnB = GetTextToChar(S, nST, U, ",", True)
        test = B.AnB.ToString
        nST = nST + test.Length + 1
        B.UseAngleA = GetTextToChar(S, nST, U, ",", True)
        test = B.UseAngleA.ToString
        nST = nST + test.Length + 1
        B.Cb = GetTextToChar(S, nST, U, ",", True)
        test = B.Cb.ToString
        nST = nST + test.Length + 1
        B.CmX = GetTextToChar(S, nST, U, ",", True)
        test = B.CmX.ToString
        nST = nST + test.Length + 1
        B.CmY = GetTextToChar(S, nST, U, ",", True)
        test = B.CmY.ToString
        nST = nST + test.Length + 1
        B.IncludeWeight = GetTextToChar(S, nST, U, ",", True)
        test = B.IncludeWeight.ToString
        nST = nST + test.Length + 1
        B.Kx = GetTextToChar(S, nST, U, ",", True)
        test = B.Kx.ToString
        nST = nST + test.Length + 1
        B.Ky = GetTextToChar(S, nST, U, ",", True)
        test = B.Ky.ToString
        nST = nST + test.Length + 1
        B.Lb = GetTextToChar(S, nST, U, ",", True)
        test = B.Lb.ToString
        nST = nST + test.Length + 1
        B.Lx = GetTextToChar(S, nST, U, ",", True)
        test = B.Lx.ToString
        nST = nST + test.Length + 1
        ' The last field ends at vbCrLf rather than a comma, so the cursor advances by two
        ' separator characters.
        B.Ly = GetTextToChar(S, nST, U, vbCrLf, True)
        test = B.Ly.ToString
        nST = nST + test.Length + 2
        Return nST
    End Function
    ''' <summary>
    ''' Writes one element named GENNAME, carrying an id attribute, with a child element per section
    ''' property; the values are CStr text in the current culture.
    ''' </summary>
    Public Sub WriteSteelBeamToXML(ByRef B As SteelBeam, ByRef x As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "SteelBeamSection")
        x.WriteStartElement(GENNAME)
        x.WriteAttributeString("id", ID)
        x.WriteElementString("DES", B.DES)
        x.WriteElementString("Name", B.Name)
        x.WriteElementString("Section", B.Section)
        x.WriteElementString("Type", CStr(B.Type))
        x.WriteElementString("IsCustom", CStr(B.IsCustom))
        x.WriteElementString("IsComposite", CStr(B.IsComposite))
        x.WriteElementString("WebIsCompact", CStr(B.WebIsCompact))
        x.WriteElementString("WebIsCompactB", CStr(B.WebIsCompactB))
        x.WriteElementString("FlangeIsCompact", CStr(B.FlangeIsCompact))
        x.WriteElementString("FlangeIsCompactB", CStr(B.FlangeIsCompactB))
        ' The colour is stored as its signed ARGB integer.
        x.WriteElementString("MyColor", CStr(B.MyColor.ToArgb))
        x.WriteElementString("Rotation", CStr(B.Rotation))
        x.WriteElementString("IsFlat", CStr(B.IsFlat))
        x.WriteElementString("E", CStr(B.E))
        x.WriteElementString("Ixx", CStr(B.Ixx))
        x.WriteElementString("Iyy", CStr(B.Iyy))
        x.WriteElementString("Sxx", CStr(B.Sxx))
        x.WriteElementString("Syy", CStr(B.Syy))
        x.WriteElementString("A", CStr(B.A))
        x.WriteElementString("D", CStr(B.D))
        x.WriteElementString("tP", CStr(B.tP))
        x.WriteElementString("bf", CStr(B.bf))
        x.WriteElementString("tf", CStr(B.tf))
        x.WriteElementString("tw", CStr(B.tw))
        x.WriteElementString("T", CStr(B.T))
        x.WriteElementString("k", CStr(B.k))
        x.WriteElementString("Fy", CStr(B.Fy))
        x.WriteElementString("Fall", CStr(B.Fall))
        x.WriteElementString("Fmax", CStr(B.Fmax))
        x.WriteElementString("rX", CStr(B.rX))
        x.WriteElementString("rY", CStr(B.rY))
        x.WriteElementString("rT", CStr(B.rT))
        x.WriteElementString("J", CStr(B.J))
        x.WriteElementString("W", CStr(B.W))
        x.WriteElementString("Cw", CStr(B.Cw))
        x.WriteElementString("Zxx", CStr(B.Zxx))
        x.WriteElementString("Zyy", CStr(B.Zyy))
        x.WriteElementString("Standard", CStr(B.Standard))
        x.WriteElementString("IsWelded", CStr(B.IsWelded))
        x.WriteElementString("IsColdFormed", CStr(B.IsColdFormed))
        x.WriteEndElement()
    End Sub
End Module
