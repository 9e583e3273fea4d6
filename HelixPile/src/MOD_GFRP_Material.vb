' Holds fibre-reinforced bar materials: each has a name, modulus, unit weight, a type code and a
' list of bar diameters paired with strengths. The list is the stored form, and ResetDfys copies
' it into the parallel arrays d and fy that GetFy reads. Anything that changes the list must call
' ResetDfys before GetFy is used. Materials can be built from the built-in standard table, scaled
' between unit systems, deep-copied, and saved to or loaded from an XML tree or string.
#Region "Imports"
Imports System.Xml
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.InteropServices
Imports System.Text
#End Region

Module MOD_GFRP_Material
    Public Class GFRP_Material
        Public Name As String
        Public E As Double
        Public DiamCombos As New List(Of DiamStressCombo)
        ''' <summary>
        ''' Unit weight per length. ModifyUnits scales it by U.g.
        ''' </summary>
        Public g As Double '(lb/ft) (steel is 490)


        ''' <summary>
        ''' Compared against TYPE_GFRP and TYPE_CFRP. The standard table never sets it, so it keeps
        ''' its default of 0.
        ''' </summary>
        Public Type As Integer
        Public Const TYPE_GFRP As Integer = 0
        Public Const TYPE_CFRP As Integer = 1
        ''' <summary>
        ''' d and fy are index-aligned copies of DiamCombos, built only by ResetDfys. They are
        ''' Nothing until that runs, or when the list is empty.
        ''' </summary>
        Public d() As Double
        Public fy() As Double
        ''' <summary>
        ''' The table is written in unit system 1. For any other MyU it is converted once, with
        ''' rounding, before the arrays are built. The diameter and strength lists must stay the
        ''' same length, because both are indexed by i.
        ''' </summary>
        Public Sub SetStandardASTM_D7957(ByRef MyU As Integer)
            '2022-04 Selections based on fiber %
            'CP270.9 
            '   W/M           D(mm)   D(in)   Area(mm2  in2)   fy1(MPa) fy1(psi)   fy2(MPa)    fy2(ksi)    (avg)fy(MPa)  (avg)fy(ksi)
            '12.1	12.7    .5"	126.7   0.19635   1146    166255  
            'CF80(4
            '5.6	15.9    0.625 198	0.30680625	376	54618.30488	499	72428.42979	437.5	63523.36734	
            '3.85	19.1	0.75  285	0.4417875	335	48547.24645	459	66509.70501	397	57528.47573	
            '2.5	22.2	0.875	388	0.60016875	326	47226.83528	479	69451.49896	402.5	58339.16712	
            '1.6	25.4	1       507	0.785385	346	50196.21452	425	61635.50794	385.5	55915.86123	
            '1.27	28.7	1.128   645    0.998712	375	54438.2381	455	66054.50794	415	60246.37302	
            '1.00 32.3	1.27		817	1.266765	377	54781.56354	447	64933.79133	412	59857.67743	

            '2022-04
            'I-Beam CF80 (Column is carbon fiber weight!)
            'W/M       Diam    D(in)   Area(in2)   Fy(ksi)  62.05885075
            '3		    0.5	        0.196093878	124.5	
            '8		    0.625	    0.306835682	120	
            '10		    0.75	    0.441784224	108	
            '12		    0.875	    0.6011918	    93.9	
            '7		    1	        0.785107317	93	
            '5		    1.128	    0.998984618	90.2	
            '4		    1.27	    1.26705881	    84.6	
            '6.5		1.41	    1.561966133	    82	
            '7.5		1.693	    2.251936623	    77.3	

            E = 6500 'ksi
            g = 0.12225 'lb/ft
            Name = "ASTM D7957"
            Dim di() As Double
            Dim fyi() As Double
            ' These sizes are overwritten by the array literals below. Each literal holds nine
            ' values, indices 0 to 8.
            ReDim di(8)
            ReDim fyi(8)
            di = {0.25, 0.375, 0.5, 0.625, 0.75, 0.875, 1, 1.128, 1.27} 'Rao et. al. (2018) (CP 270.9) (originally inches)
            fyi = {124.5, 120, 108, 93.9, 93, 90.2, 84.6, 82, 77.3} 'Rao et. al. (2018) (CP 270.9) (originally ksi)

            For i = 0 To di.GetUpperBound(0)
                Dim DC As New DiamStressCombo
                DC.d = di(i)
                DC.fy = fyi(i)
                DiamCombos.Add(DC)
            Next
            ' Converting after the loop lets ModifyUnits reach every combo that was just added.
            If MyU <> 1 Then
                Dim U As UnitConversion = DetermineUnitConvertor(1, MyU)
                ModifyUnits(U, True)
            End If
            ' Without this step the new combos would not reach d and fy, and GetFy would fail.
            ResetDfys()
        End Sub
        Public Shared Sub ModifyUnitsList(ByRef M As List(Of GFRP_Material), ByRef U As UnitConversion, ByRef DoRound As Boolean)
            For Each mi In M
                mi.ModifyUnits(U, DoRound)
            Next
        End Sub
        ''' <summary>
        ''' Only scales values in place. It does not rebuild d and fy, so callers must run ResetDfys
        ''' afterwards if GetFy will be used.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            E *= U.E
            g *= U.g
            For Each D As DiamStressCombo In DiamCombos
                D.ModifyUnits(U, DoRound)
            Next
        End Sub
        ''' <summary>
        ''' Clears the arrays first. An empty list then leaves them Nothing instead of holding stale
        ''' values.
        ''' </summary>
        Public Sub ResetDfys()
            d = Nothing
            fy = Nothing
            Dim icnt As Integer = DiamCombos.Count - 1
            If icnt >= 0 Then
                ReDim d(icnt)
                ReDim fy(icnt)
                For i = 0 To icnt
                    d(i) = DiamCombos(i).d
                    fy(i) = DiamCombos(i).fy
                Next
            End If
        End Sub
        ''' <summary>
        ''' Replaces the contents of M with a single ASTM D7957 material, converted to unit system
        ''' MyU.
        ''' </summary>
        Public Shared Sub SetStandardMaterials(ByRef M As List(Of GFRP_Material), ByRef MyU As Integer)
            M.Clear()
            Dim M1 As New GFRP_Material
            M1.SetStandardASTM_D7957(MyU)
            M.Add(M1)
        End Sub
        Public Shared Sub WriteMaterialsToXML(ByRef x As XmlWriter, ByRef M As List(Of GFRP_Material))
            x.WriteStartElement("GFRP_Materials")
            ' Each material's ID is its Name, and each combo's ID is its 0-based position. The
            ' readers below ignore these attributes.
            x.WriteAttributeString("ID", "ALL")
            For Each mi In M
                mi.WriteToXML(x, mi.Name)
            Next
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears M, then builds a material from each GFRP_Material child. Other child nodes are
        ''' skipped.
        ''' </summary>
        Public Shared Sub ReadMaterialsFromXML(ByRef x1 As XmlNodeList, ByRef M As List(Of GFRP_Material))
            M.Clear()
            For Each x As XmlNode In x1
                Dim lx As String = x.LocalName
                Select Case lx
                    Case "GFRP_Material"
                        Dim Mi As New GFRP_Material
                        Mi.ReadFromXML(x.ChildNodes)
                        M.Add(Mi)
                End Select
            Next
        End Sub
        Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)
            x.WriteStartElement("GFRP_Material")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("Name", Name)
            x.WriteElementString("E", E)
            x.WriteElementString("g", g)
            x.WriteElementString("Type", Type)
            ' J starts at -1, so the first combo is written with ID 0.
            Dim J As Integer = -1
            For Each DC In DiamCombos
                J += 1
                DC.WriteToXML(x, J)
            Next
            x.WriteEndElement()
        End Sub
        Public Sub ReadFromXML(ByRef x1 As XmlNodeList)
            ' Clearing first stops a repeated read from adding duplicate combos. Fields with no
            ' matching element keep their current values.
            DiamCombos.Clear()
            For Each x As XmlNode In x1
                Dim lx As String = x.LocalName
                Select Case lx
                    Case "Name"
                        Name = x.InnerText
                    Case "E"
                        ' InnerText is converted implicitly to Double or Integer. Text that is not
                        ' numeric raises an exception, which readXMLString catches.
                        E = x.InnerText
                    Case "g"
                        g = x.InnerText
                    Case "Type"
                        Type = x.InnerText
                    Case "DiamStressCombo"
                        Dim DS As New DiamStressCombo
                        DS.ReadFromXML(x.ChildNodes)
                        DiamCombos.Add(DS)
                End Select
            Next
            ' Rebuilds d and fy from the combos that were just read, so GetFy works on the loaded
            ' material.
            ResetDfys()
        End Sub
        ''' <summary>
        ''' Returns tab-indented XML for the whole list, or an empty string if writing throws.
        ''' </summary>
        Public Shared Function writeToXMLString(ByRef M As List(Of GFRP_Material)) As String

            Dim sXML As New StringBuilder
            Try
                'settings for the writer.
                Dim xSettings As New XmlWriterSettings
                xSettings.Indent = True
                xSettings.IndentChars = (ControlChars.Tab)
                xSettings.Encoding = New UTF8Encoding
                'create the writer
                Dim x As XmlWriter = XmlWriter.Create(sXML, xSettings)
                WriteMaterialsToXML(x, M)
                x.Flush()
                x.Close()
            Catch ex As Exception
                Return ""
            End Try
            Return sXML.ToString

        End Function
        Public Shared Function readXMLString(ByRef xml As String, ByRef M As List(Of GFRP_Material)) As Boolean
            Try
                Dim x As XmlReader = XmlReader.Create(New StringReader(xml))

                Dim xDoc As New XmlDocument
                xDoc.Load(x)

                Dim oNodes As XmlNodeList
                ' Only a root element named GFRP_Materials is read. If there is no such root, M is
                ' left unchanged and True is still returned.
                oNodes = xDoc.SelectNodes("/GFRP_Materials")
                For Each ox As XmlNode In oNodes
                    Select Case ox.LocalName
                        Case "GFRP_Materials"
                            ReadMaterialsFromXML(ox.ChildNodes, M)
                    End Select

                Next
                x.Close()

            Catch ex As Exception
                ' If the failure happens partway through reading, M may already be cleared or
                ' partly filled.
                Return False
            End Try
            Return True

        End Function
        ''' <summary>
        ''' Looks up the strength for bar size dbar through Find_VALatX over the d and fy arrays, so
        ''' ResetDfys must have run. If the lookup fails, Nothing becomes 0 for a Double, so callers
        ''' see 0.
        ''' </summary>
        Public Function GetFy(ByRef dbar As Double) As Double
            Dim fyi As Double
            ' A single diameter has no segment to interpolate on, so its own size is matched.
            If d.Length = 1 AndAlso dbar = d(0) Then Return fy(0)
            If Find_VALatX(d, fy, dbar, fyi, 0) Then
                Return fyi
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Deep copy: each combo is copied into a new object. Later changes to the clone's list or
        ''' values do not affect the original.
        ''' </summary>
        Public Function Clone() As GFRP_Material
            Dim GFRP As New GFRP_Material
            GFRP.Name = Name
            GFRP.E = E
            GFRP.Type = Type
            GFRP.g = g
            For Each DC In DiamCombos
                Dim GC As New DiamStressCombo
                DC.CopyTo(GC)
                GFRP.DiamCombos.Add(GC)
            Next
            GFRP.ResetDfys()
            Return GFRP
        End Function
        ''' <summary>
        ''' M2 is cleared before m is read, so passing the same list as both arguments returns it
        ''' empty.
        ''' </summary>
        Public Shared Sub CopyList(ByRef m As List(Of GFRP_Material), ByRef M2 As List(Of GFRP_Material))
            M2.Clear()
            For Each mi In m
                M2.Add(mi.Clone)
            Next
        End Sub
    End Class
    ''' <summary>
    ''' One bar diameter and its strength. It is scaled and rounded on its own in ModifyUnits.
    ''' </summary>
    Public Class DiamStressCombo
        Public d As Double
        Public fy As Double


        Public Sub New()

        End Sub
        ''' <summary>
        ''' The diameter is scaled by U.Dx and the strength by U.fc. When DoRound is set, they are
        ''' rounded to U.rDx and U.rfc decimal places.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            d *= U.Dx
            fy *= U.fc
            If DoRound = True Then
                d = Math.Round(d, U.rDx)
                fy = Math.Round(fy, U.rfc)
            End If
        End Sub
        Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)
            x.WriteStartElement("DiamStressCombo")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("d", d)
            x.WriteElementString("fy", fy)
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Only d and fy elements are read. Values that are missing keep their defaults of 0.
        ''' </summary>
        Public Sub ReadFromXML(ByRef x1 As XmlNodeList)
            For Each x As XmlNode In x1
                Dim lx As String = x.LocalName

                Select Case lx
                    Case "d"
                        d = x.InnerText
                    Case "fy"
                        fy = x.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Copies both values into the existing object d2. No new object is created.
        ''' </summary>
        Public Sub CopyTo(ByRef d2 As DiamStressCombo)
            d2.d = d
            d2.fy = fy
        End Sub
    End Class
End Module
