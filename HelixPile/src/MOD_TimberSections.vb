' Holds timber cross-section data for rectangular or round sections and derives area, second
' moments, weight and stiffness from it. Sections are saved and loaded either as delimited text or
' as XML. The text form is a header line, a line with the last list index, two lines per section,
' then an end line; writer and reader must keep the same field order. Every text read shares the
' position n ByRef, so each call continues where the previous one stopped. List readers clear the
' target list before adding new sections, and unit conversion scales dimensions in place.
Imports System.Math

Module MOD_TimberSections

    ''' <summary>
    ''' Area A is stored rather than computed on access, so it follows D and b only through the
    ''' two-argument constructor, RecalculateProperties or a unit conversion.
    ''' </summary>
    Public Class TimberSection
        Public Name As String
        Public SectionType As Integer 'rectangular = 1, round = 0
        Public A As Double
        Public D As Double
        Public b As Double
        Public TimbMatIndex As Integer
        Public UseCustomAllowableStresses As Boolean
        Public Fb As Double
        Public Fc As Double
        Public Fv As Double

        Public GradeType As Integer 'default is 2
        Public WoodType As Integer

        ''' <summary>
        ''' Dimensions stay at zero and Name at Nothing; readers use this and then fill the fields.
        ''' </summary>
        Public Sub New()
            SectionType = 1
            GradeType = 2
        End Sub

        ''' <summary>
        ''' Builds a rectangular section, for example (6, 8) gives A = 48 and Name "RE6x8"; CStr
        ''' formats decimals with the current culture.
        ''' </summary>
        Public Sub New(ByVal d1 As Double, ByVal b1 As Double)
            D = d1
            b = b1
            A = D * b
            Name = "RE" & CStr(D) & "x" & CStr(b)
            SectionType = 1
            GradeType = 2
        End Sub


        ''' <summary>
        ''' T2 is replaced by a new instance, so the caller's variable ends up pointing at a fresh
        ''' copy of every field rather than an overwritten object.
        ''' </summary>
        Public Sub CopyTo(ByRef T2 As TimberSection)
            T2 = New TimberSection
            T2.Name = Name
            T2.SectionType = SectionType
            T2.A = A
            T2.D = D
            T2.b = b
            T2.TimbMatIndex = TimbMatIndex
            T2.UseCustomAllowableStresses = UseCustomAllowableStresses
            T2.Fb = Fb
            T2.Fc = Fc
            T2.Fv = Fv

            T2.GradeType = GradeType
            T2.WoodType = WoodType
        End Sub
        ''' <summary>
        ''' MemberwiseClone gives shallow copies, but all fields are value types or strings, so the
        ''' clones can be changed without touching the originals.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of TimberSection)) As List(Of TimberSection)
            CloneList = New List(Of TimberSection)
            For Each o As TimberSection In L
                CloneList.Add(o.MemberwiseClone)
            Next
        End Function

        ''' <summary>
        ''' D and b scale by U.Dx, while A scales by its own factor U.A instead of being recomputed,
        ''' so A matches D*b afterwards only if U.A equals U.Dx squared; Fb, Fc and Fv are left
        ''' unscaled.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            D *= U.Dx
            b *= U.Dx
            A *= U.A

            If DoRound = True Then
                ' Rounding uses U.RDx decimal places for lengths and U.RA for area.
                D = Math.Round(D, U.RDx)
                b = Math.Round(b, U.RDx)
                A = Math.Round(A, U.RA)
            End If

        End Sub


        Public Shared Sub ModifyUnits(ByRef T As List(Of TimberSection), ByRef U As UnitConversion, ByRef DoRound As Boolean)
            For Each o As TimberSection In T
                o.ModifyUnits(U, DoRound)
            Next
        End Sub


        Public Function ToString(ByRef MyVER As Double, ByRef DIVS As String) As String
            ' A single space keeps the name line from being blank, and this also changes the
            ' object's own Name.
            If Name = "" Then Name = " "
            ToString = Name & vbCrLf
            ' Eleven fields follow the name, in the exact order FromString reads them back.
            ToString &= CStr(SectionType) & DIVS & CStr(A) & DIVS & CStr(D) & DIVS & CStr(b) & DIVS & CStr(TimbMatIndex) & DIVS & CStr(UseCustomAllowableStresses) & DIVS
            ToString &= CStr(GradeType) & DIVS & CStr(WoodType) & DIVS & CStr(Fb) & DIVS & CStr(Fc) & DIVS
            ToString &= CStr(Fv) & vbCrLf

        End Function

        ''' <summary>
        ''' Rectangle: b*D^3/12, so b = 6, D = 8 gives 6*512/12 = 256; a round section (type 0) uses
        ''' pi*D^4/64 with D as the diameter and ignores b.
        ''' </summary>
        Public Function ReturnIxx() As Double
            ReturnIxx = b * (D ^ 3) / 12
            If SectionType = 0 Then ReturnIxx = PI * ((D ^ 4) / 64)
        End Function

        ''' <summary>
        ''' Same formula with the axes swapped: the 6 by 8 section gives 8*216/12 = 144; round
        ''' sections return the same value as Ixx.
        ''' </summary>
        Public Function ReturnIyy() As Double
            ReturnIyy = D * (b ^ 3) / 12
            If SectionType = 0 Then ReturnIyy = PI * ((D ^ 4) / 64)
        End Function
        ''' <summary>
        ''' Each returned text is converted implicitly to the field's type; Name and Fv end at a
        ''' line break, and the other fields end at DIVS.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef MyVER As Double, ByRef DIVS As Char, ByRef n As Integer)
            Name = GetTextToCharNew(e, n, vbCrLf)
            SectionType = GetTextToCharNew(e, n, DIVS)
            A = GetTextToCharNew(e, n, DIVS)
            D = GetTextToCharNew(e, n, DIVS)
            b = GetTextToCharNew(e, n, DIVS)
            TimbMatIndex = GetTextToCharNew(e, n, DIVS)
            UseCustomAllowableStresses = GetTextToCharNew(e, n, DIVS)
            GradeType = GetTextToCharNew(e, n, DIVS)
            WoodType = GetTextToCharNew(e, n, DIVS)
            Fb = GetTextToCharNew(e, n, DIVS)
            Fc = GetTextToCharNew(e, n, DIVS)
            Fv = GetTextToCharNew(e, n, vbCrLf)
        End Sub

        Public Sub RecalculateProperties()
            If SectionType = 0 Then
                ' D = 10 gives about 78.54.
                A = PI * (D ^ 2) / 4
            Else
                A = D * b
            End If
        End Sub

        Public Shared Function TimberSectionsToString(ByRef T As List(Of TimberSection), ByRef MyVER As Double, ByRef DIVS As Char, ByRef AddDescribe As String) As String
            TimberSectionsToString = "*TimberSectionData: " & AddDescribe & vbCrLf
            ' The count line holds Count - 1, the last index, to match the reader's 0 To i loop;
            ' an empty list writes -1 and no section lines.
            Dim i As Integer = T.Count - 1
            TimberSectionsToString &= i & vbCrLf
            If i >= 0 Then
                For Each e As TimberSection In T
                    TimberSectionsToString &= e.ToString(MyVER, DIVS)
                Next
            End If
            TimberSectionsToString &= "*End of timber section data" & vbCrLf

        End Function
        Public Shared Sub TimberSectionsFromString(ByRef e As String, ByRef T As List(Of TimberSection), ByRef MyVER As Double, ByRef DIVS As Char, ByRef n As Integer)
            ' Skips the header line.
            GetTextToCharNew(e, n, vbCrLf)
            Dim i As Integer = GetTextToCharNew(e, n, vbCrLf)
            T.Clear()
            ' A stored -1 gives no passes, so an empty list round-trips as empty.
            For c = 0 To i
                Dim L As New TimberSection
                L.FromString(e, MyVER, DIVS, n)
                T.Add(L)
            Next
            ' Consumes the end line so n points past this block.
            GetTextToCharNew(e, n, vbCrLf)
        End Sub


        ''' <summary>
        ''' Thirteen sizes are built in unit system 1, listing both orientations of each non-square
        ''' pair, and are converted with rounding when the project uses another system.
        ''' </summary>
        Public Shared Function SetDefaultPostList(ByRef MyI As ProjectInformation) As List(Of TimberSection)
            SetDefaultPostList = New List(Of TimberSection)
            SetDefaultPostList.Add(New TimberSection(4, 4))
            SetDefaultPostList.Add(New TimberSection(4, 6))
            SetDefaultPostList.Add(New TimberSection(6, 4))
            SetDefaultPostList.Add(New TimberSection(6, 6))
            SetDefaultPostList.Add(New TimberSection(6, 8))
            SetDefaultPostList.Add(New TimberSection(8, 6))
            SetDefaultPostList.Add(New TimberSection(8, 8))
            SetDefaultPostList.Add(New TimberSection(8, 10))
            SetDefaultPostList.Add(New TimberSection(10, 8))
            SetDefaultPostList.Add(New TimberSection(10, 10))
            SetDefaultPostList.Add(New TimberSection(10, 12))
            SetDefaultPostList.Add(New TimberSection(12, 10))
            SetDefaultPostList.Add(New TimberSection(12, 12))


            If MyI.UnitSystem <> 1 Then
                Dim U As UnitConversion = DetermineUnitConvertor(1, MyI.UnitSystem)
                For Each q As TimberSection In SetDefaultPostList
                    q.ModifyUnits(U, True)
                Next
            End If

        End Function


        Public Function GetWeight(ByRef TIMB() As StructuralMaterial, ByRef MyI As ProjectInformation) As Double
            ' Area times ConvDX squared times the unit value g of the material at TimbMatIndex; an
            ' index outside the array throws.
            Return A * MyI.ConvDX ^ 2 * TIMB(TimbMatIndex).g
        End Function

        Public Function ReturnEI(ByRef MyI As ProjectInformation, ByRef Timber() As StructuralMaterial) As Double
            ' Uses Ixx only, so this is stiffness about the axis running along b, or about a
            ' diameter for round sections.
            Return ReturnIxx() * Timber(TimbMatIndex).E * MyI.ConvFY * MyI.ConvDX ^ 2
        End Function
        Public Function ReturnE(ByRef MyI As ProjectInformation, ByRef Timber() As StructuralMaterial) As Double
            ' E is scaled by ConvFY and divided by ConvDX squared.
            Return Timber(TimbMatIndex).E * MyI.ConvFY / MyI.ConvDX ^ 2
        End Function

        Public Shared Sub PassFromObjectToList(ByRef T As List(Of Object), ByRef SEC As List(Of TimberSection))
            SEC.Clear()
            ' Each element is cast to TimberSection, so any other type throws; the same objects
            ' are added, not copies.
            For Each o As TimberSection In T
                SEC.Add(o)
            Next
        End Sub
        Public Shared Sub WriteXMLlist(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef L As List(Of TimberSection))

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            Dim i As Integer = -1
            For Each o As TimberSection In L
                ' IDs are the zero-based positions in the list.
                i += 1
                o.WriteToXML(wn, "TimberSection", i)
            Next
            wn.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Only child nodes named TimberSection become sections; other names are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of TimberSection))
            L.Clear()
            For Each elem As System.Xml.XmlNode In wn
                Select Case elem.LocalName
                    Case "TimberSection"
                        Dim o As New TimberSection
                        o.ReadXML(elem.ChildNodes)
                        L.Add(o)
                End Select
            Next

        End Sub

        Public Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("Name", Name)
            ' Numbers and Booleans reach WriteElementString through implicit conversion to
            ' strings.
            wn.WriteElementString("SectionType", SectionType)
            wn.WriteElementString("A", A)
            wn.WriteElementString("D", D)
            wn.WriteElementString("b", b)
            wn.WriteElementString("TimbMatIndex", TimbMatIndex)
            wn.WriteElementString("UseCustomAllowableStresses", UseCustomAllowableStresses)
            wn.WriteElementString("Fb", Fb)
            wn.WriteElementString("Fc", Fc)
            wn.WriteElementString("Fv", Fv)
            wn.WriteElementString("GradeType", GradeType)
            wn.WriteElementString("WoodType", WoodType)
            wn.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Elements that are missing keep the constructor defaults (SectionType 1, GradeType 2),
        ''' and A is taken as stored without being recomputed from D and b.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)

            For Each Me1 As System.Xml.XmlNode In wn
                Select Case Me1.LocalName
                    Case "Name"
                        Name = Me1.InnerText
                    Case "SectionType"
                        SectionType = CInt(Me1.InnerText)
                    Case "A"
                        A = CDbl(Me1.InnerText)
                    Case "D"
                        D = CDbl(Me1.InnerText)
                    Case "b"
                        b = CDbl(Me1.InnerText)
                    Case "TimbMatIndex"
                        TimbMatIndex = CInt(Me1.InnerText)
                    Case "UseCustomAllowableStresses"
                        UseCustomAllowableStresses = CBool(Me1.InnerText)
                    Case "Fb"
                        Fb = CDbl(Me1.InnerText)
                    Case "Fc"
                        Fc = CDbl(Me1.InnerText)
                    Case "Fv"
                        Fv = CDbl(Me1.InnerText)
                    Case "GradeType"
                        GradeType = CInt(Me1.InnerText)
                    Case "WoodType"
                        WoodType = CInt(Me1.InnerText)
                End Select
            Next

        End Sub

    End Class



End Module
