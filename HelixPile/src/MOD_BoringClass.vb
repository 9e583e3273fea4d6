' Models boreholes: each Boring keeps its plan position and ground Z, drilling metadata, and a
' layer list in which index 0 is a placeholder and layers 1..Nlayers run downward by top
' elevation. Boring lists follow the same rule, so drawing and name searches start at index 1.
' Borings are copied through CopyTo and Clone and serialized three ways: the delimited text of
' BoringToString and StringToBoring, WriteToXML with ReadXML, and ReadXmlGeobase. Layer edits such
' as insert, split, sort, surface trim and explode all keep a layer's EL as its top, with the next
' layer's EL as its bottom. Plan drawing maps X and Y to pixels and rebuilds a hit-test ellipse on
' every paint.
Option Strict Off
Option Explicit On

Module MOD_BoringClass
    ''' <summary>
    ''' Mode codes whose names give where borings are shown: at their actual location, at the side,
    ''' or at the side with a table. They are public fields, not constants, so other code can
    ''' reassign them.
    ''' </summary>
    Public BoringShow_OnActualLocation As Integer = 0
    Public BoringShow_OnSide As Integer = 1
    Public BoringShow_OnSideAndTable As Integer = 2
    ''' <summary>
    ''' Resets the project to one real boring. Each Boring(False) call creates two layers, so
    ''' MyLayers(1) exists. The first boring is the index-0 placeholder. Boring 1 gets location
    ''' (-50, 0, 100) and a single layer topped at EL 100, on soil 1, with OCR 1 and Ko 0.5.
    ''' ModBorings.Nborings is set to 1 to match.
    ''' </summary>
    Public Sub ResetBorings(ByRef P3 As MOD_3D_Project.Project3D_Deep)
        ModBorings.Nborings = 1
        P3.Borings.Clear()
        P3.Borings.Add(New Boring(False))
        P3.Borings.Add(New Boring(False))
        P3.Borings(1).Name = "Boring 1"
        P3.Borings(1).X = -50
        P3.Borings(1).Y = 0
        P3.Borings(1).Z = 100
        P3.Borings(1).MyLayers(1).EL = 100
        P3.Borings(1).MyLayers(1).LayerIndx = 1
        P3.Borings(1).MyLayers(1).OCR = 1
        P3.Borings(1).MyLayers(1).Ko = 0.5
    End Sub
    ''' <summary>
    ''' Runs the single-boring check on every boring in the list, including the placeholder at index
    ''' 0.
    ''' </summary>
    Public Sub CheckBoringsZeroKoClays(ByRef BL As List(Of Boring),
                                       ByRef SL As List(Of Soil))
        For Each B In BL
            CheckBoringsZeroKoClays(B, SL)
        Next
    End Sub
    ''' <summary>
    ''' Fills in Ko for layers that have none (Ko = 0) and point at a real soil (LayerIndx &gt; 0),
    ''' and only when that soil's SoilType is 1. SplitClayLayers labels that type as clay. The value
    ''' comes from the soil's KoJacky with OCR floored at 1, rounded to 4 decimals; an OCR of 0.8,
    ''' for example, is passed as 1. Any exception, such as a LayerIndx past the end of SL, is
    ''' swallowed and the layer keeps Ko = 0.
    ''' </summary>
    Public Sub CheckBoringsZeroKoClays(ByRef B As Boring, ByRef SL As List(Of Soil))
        For Each SLB In B.MyLayers
            If SLB.Ko = 0 And SLB.LayerIndx > 0 Then
                Try
                    If SL(SLB.LayerIndx).SoilType = 1 Then
                        SLB.Ko = Math.Round(SL(SLB.LayerIndx).KoJacky(Math.Max(SLB.OCR, 1)), 4)
                    End If
                Catch ex As Exception

                End Try
            End If
        Next
    End Sub
    ''' <summary>
    ''' One borehole. X and Y place it in plan, Z is its ground level, and MyLayers holds the soil
    ''' column. Index 0 of MyLayers is never a real layer; each later entry gives a layer's top
    ''' elevation, its soil-list index, OCR and Ko.
    ''' </summary>
    Public Class Boring
        Public DataBaseID As Integer = -1
        Public ProjectID As Integer
        Public Name As String
        ''' <summary>
        ''' TAG is copied only when CopyTags is set, is what ReturnFromTag matches on, and is not
        ''' written by WriteToXML.
        ''' </summary>
        Public TAG As String = ""  'ID GEOLOGICO (NO VA IN DATABASE)
        Public X As Double
        Public Y As Double
        Public Z As Double
        ''' <summary>
        ''' Index 0 is a placeholder. Layers 1..Nlayers are ordered from the highest EL down, and a
        ''' layer reaches down to the next entry's EL.
        ''' </summary>
        Public MyLayers As New List(Of SoilLayer)
        ''' <summary>
        ''' Kept as Object so that Nothing means unset. The XML readers store the raw text, and
        ''' ReturnTotalDepth falls back to layer elevations when the value is Nothing or negative.
        ''' </summary>
        Public TotalDepth As Object  'Max depth from ground to invert of bottommost layer
        ''' <summary>
        ''' Nothing when unknown. The readers store a Date built from an OLE Automation number, and
        ''' WriteToXML converts it back with ToOADate through late binding, which Option Strict Off
        ''' allows.
        ''' </summary>
        Public DateStarted As Object
        Public DateCompleted As Object
        Public HoleSize As Double
        Public DrillMethod As String
        Public LoggedBy As String
        Public CheckedBy As String
        Public Notes As String
        Public Contractor As String
        ''' <summary>
        ''' Water-table depths stay Nothing when absent, so WriteToXML skips them; the readers store
        ''' the element text as given.
        ''' </summary>
        Public DepthStartWaterTable As Object
        Public DepthWaterTable As Object
        Public Longitude As Double
        Public Latitude As Double
        ''' <summary>
        ''' -1 means no SPT index. This value is written to the text format only for version 19.24
        ''' and later.
        ''' </summary>
        Public SPTindex As Integer = -1
        Public DetectPath As New DetectionPath 'Path for cursor detection VIEW BY SIDE
        ''' <summary>
        ''' Each plan drawing style rebuilds this path as the drawn circle, and its IsSelected flag
        ''' adds a cyan outline.
        ''' </summary>
        Public DetectPathPlan As New DetectionPath 'Path for cursor detection VIEW BY PLAN
        ''' <summary>
        ''' Shared by every boring; all four plan symbol styles multiply their radius by it.
        ''' </summary>
        Public Shared PlanDrawScale As Double = 5.0 'Depends : unit system and view
        Public Style As Integer


        ''' <summary>
        ''' Values of Style that DrawPlan dispatches on; any other value makes DrawPlan draw
        ''' nothing.
        ''' </summary>
        Public Const Style_CircleStandard As Integer = 0
        Public Const Style_CircleNoFillCross As Integer = 1
        Public Const Style_CircleNoFillX As Integer = 2
        Public Const Style_CircleFillDiag As Integer = 3


        ''' <summary>
        ''' The front color fills two symbol quadrants and draws the cross, outline and label. The
        ''' back color fills the other two quadrants and is transparent by default.
        ''' </summary>
        Public FrontColor As Color = Color.Red
        Public BackColor As Color = Color.Transparent
        Public Samples As New List(Of BoreHoleSample)
        Public GeoUnits As New List(Of GeologicalUnit)
        Public Remarks As New List(Of GeoNote)
        ''' <summary>
        ''' Holds a PiezometerInstall when the XML had one, otherwise Nothing. CopyTo and WriteToXML
        ''' reach it through late binding or a cast.
        ''' </summary>
        Public Piezometer As Object
        Public LogNotes As New List(Of AdaptableNote)
        ''' <summary>
        ''' Shared counter for GetNextTag. It starts at -1, so the first tag handed out is BOR_0.
        ''' </summary>
        Public Shared NextItemTagCounter As Integer = -1
        Public SPT_Describe As Object = "140 lbs/30 inches"
        Public SPT_TYPE As Object
        Public TemplateTag As String
        Public FigureName As Object

        ''' <summary>
        ''' Unless NoLayers is True, two layers are added: the placeholder at index 0 and one real
        ''' layer at index 1 with SoilLayer defaults. Code that indexes MyLayers(1) right after
        ''' construction relies on this.
        ''' </summary>
        Public Sub New(Optional NoLayers As Boolean = False,
                       Optional SetTag As Boolean = False)
            If NoLayers = False Then
                MyLayers.Add(New SoilLayer())
                MyLayers.Add(New SoilLayer())
            End If
        End Sub
        ''' <summary>
        ''' Every call advances the shared counter, so successive calls give BOR_0, BOR_1, BOR_2 and
        ''' so on for the life of the process.
        ''' </summary>
        Public Shared Function GetNextTag() As String
            NextItemTagCounter += 1
            Return "BOR_" & CStr(NextItemTagCounter)

        End Function
        ''' <summary>
        ''' Returns the soil-list index of layer i, where 0 is the placeholder; i is passed ByRef
        ''' but left unchanged.
        ''' </summary>
        Function MyLayerIndex(ByRef i As Integer) As Integer
            Return MyLayers(i).LayerIndx
        End Function
        ''' <summary>
        ''' Gives an existing boring the same defaults that ResetBorings uses. MyLayers needs at
        ''' least two entries, as the default constructor provides.
        ''' </summary>
        Sub SetNewBoring()
            X = -50
            Y = 0
            Z = 100
            MyLayers(1).EL = 100
            MyLayers(1).Ko = 0.5
            MyLayers(1).OCR = 1
            MyLayers(1).LayerIndx = 1

        End Sub
        ''' <summary>
        ''' Resets every boring in the list, index 0 included, to a single layer of soil 1. It is an
        ''' instance method, but it works only on its arguments.
        ''' </summary>
        Sub ResetBoringLayersToSoilType1Boring(ByRef MyBor As List(Of Boring),
                                               ByRef Soils As List(Of Soil))

            For i = 0 To MyBor.Count - 1
                MyBor(i).ResetBoringLayersToSoilType1(Soils, 1)
            Next
        End Sub
        ''' <summary>
        ''' Replaces the whole column with one layer of soil SLindx, OCR 1 and Ko taken from that
        ''' soil's KoNC. EL is not set, so it keeps the SoilLayer default. It throws if SLindx is
        ''' outside Soils.
        ''' </summary>
        Sub ResetBoringLayersToSoilType1(ByRef Soils As List(Of Soil),
                                         Optional SLindx As Integer = 1)
            MyLayers.Clear()
            MyLayers.Add(New SoilLayer()) : MyLayers.Add(New SoilLayer())
            MyLayers(1).OCR = 1
            MyLayers(1).LayerIndx = SLindx
            MyLayers(1).Ko = Soils(SLindx).KoNC
        End Sub
        ''' <summary>
        ''' Builds a new Boring and fills it through CopyTo, which rebuilds its layer, sample, unit,
        ''' remark and note lists. CopyDBids decides whether DataBaseID and ProjectID come along;
        ''' CopyTags does the same for TemplateTag and TAG.
        ''' </summary>
        Function Clone(Optional ByRef CopyDBids As Boolean = False,
                        Optional ByRef CopyTags As Boolean = False) As Boring
            Dim B2 As New Boring(False, False)
            CopyTo(B2, CopyDBids, CopyTags)
            Return B2
        End Function
        ''' <summary>
        ''' Overwrites B2 field by field. When B2 is Nothing, a new boring without layers is created
        ''' and returned to the caller through ByRef. Fields that CopyTo does not assign keep B2's
        ''' own values.
        ''' </summary>
        Sub CopyTo(ByRef B2 As Boring, Optional ByRef CopyDBids As Boolean = False,
                   Optional ByRef CopyTags As Boolean = False)
            If B2 Is Nothing Then B2 = New Boring(True)

            ' In a single-line If, every statement after Then belongs to the If, so both IDs are
            ' copied only when CopyDBids is True. The tag line below works the same way with
            ' CopyTags.
            If CopyDBids Then B2.DataBaseID = DataBaseID : B2.ProjectID = ProjectID
            If CopyTags Then B2.TemplateTag = TemplateTag : B2.TAG = TAG

            B2.Name = Name : B2.X = X : B2.Y = Y : B2.Z = Z
            B2.MyLayers.Clear()
            B2.SPTindex = SPTindex
            B2.TotalDepth = TotalDepth : B2.DateStarted = DateStarted : B2.DateCompleted = DateCompleted

            B2.HoleSize = HoleSize
            B2.DrillMethod = DrillMethod
            B2.LoggedBy = LoggedBy : B2.CheckedBy = CheckedBy : B2.Notes = Notes : B2.Contractor = Contractor
            B2.Latitude = Latitude : B2.Longitude = Longitude
            B2.Style = Style : B2.BackColor = BackColor : B2.FrontColor = FrontColor
            B2.DepthStartWaterTable = DepthStartWaterTable : B2.DepthWaterTable = DepthWaterTable

            B2.SPT_Describe = SPT_Describe : B2.SPT_TYPE = SPT_TYPE
            B2.FigureName = FigureName
            B2.MyLayers.Clear()
            ' Every entry, placeholder included, becomes a new SoilLayer filled by Copy, so later
            ' edits to B2's layers leave this boring untouched.
            For i = 0 To MyLayers.Count - 1
                B2.MyLayers.Add(New SoilLayer)
                MyLayers(i).Copy(B2.MyLayers(i))
            Next

            ' Samples and log notes are cloned whatever CopyDBids says. Geological units and
            ' remarks below receive the flag.
            B2.Samples.Clear()
            For Each sb In Samples
                Dim S2 As BoreHoleSample = sb.Clone()
                B2.Samples.Add(S2)
            Next
            B2.GeoUnits.Clear()
            For Each G In GeoUnits
                Dim G2 As New GeologicalUnit
                G.CopyTo(G2, CopyDBids)
                B2.GeoUnits.Add(G2)
            Next

            B2.Remarks.Clear()
            For Each R In Remarks
                B2.Remarks.Add(R.Clone(CopyDBids))
            Next
            ' Runs only when this boring has a piezometer. Otherwise B2.Piezometer is not cleared
            ' and keeps whatever it held.
            If Piezometer IsNot Nothing Then
                Piezometer.Copy(B2.Piezometer, CopyDBids)
            End If
            B2.LogNotes.Clear()
            For Each LN In LogNotes
                B2.LogNotes.Add(LN.Clone())
            Next

        End Sub
        ''' <summary>
        ''' Rebuilds B2 as an element-by-element copy of B1, creating B2 when it is Nothing.
        ''' CopyTo's defaults apply, so database IDs and tags are not carried over. It is an
        ''' instance method that works only on its arguments.
        ''' </summary>
        Sub CopyTo(ByRef B1 As List(Of Boring), ByRef B2 As List(Of Boring))
            If B2 Is Nothing Then B2 = New List(Of Boring)
            B2.Clear()
            For i = 0 To B1.Count - 1
                B2.Add(New Boring(True))
                B1(i).CopyTo(B2(i))
            Next
        End Sub
        ''' <summary>
        ''' Unlike the instance CopyTo, this replaces b2 with a new list, always copies tags, and
        ''' copies database IDs as the flag asks. Each copy starts from Boring(False), whose two
        ''' default layers CopyTo clears.
        ''' </summary>
        Shared Sub CopyList(ByRef B1 As List(Of Boring), ByRef b2 As List(Of Boring), ByRef CopyDBids As Boolean)
            b2 = New List(Of Boring)
            For Each B As Boring In B1
                Dim BCopy As New Boring(False)
                B.CopyTo(BCopy, CopyDBids, True)
                b2.Add(BCopy)
            Next
        End Sub
        ''' <summary>
        ''' Appends one boring in the delimited text format, with fields separated by DIVS. The
        ''' header line holds name, X, Y, Z and the layer count. From version 19.24 on, a line with
        ''' SPTindex follows. Then comes one line per layer with EL, soil index, soil name, Ko and
        ''' OCR. Example with DIVS ",": "B1,-50,0,100,1" then "100,1,Clay,0.5,1".
        ''' </summary>
        Sub BoringToString(ByRef e As String, ByRef DIVS As String, ByRef MyVer As Double,
                           ByRef Soils As List(Of Soil))
            ' An empty name becomes a single space, and this also changes the boring's own Name
            ' field; StringToBoring reads the name up to the first DIVS.
            If Name = "" Then Name = " "
            e = e + Name & DIVS & X & DIVS & Y & DIVS & Z & DIVS & Nlayers() & vbCrLf
            ' The SPT line depends on the version, and StringToBoring uses the same 19.24
            ' threshold, so writer and reader must be given the same version number.
            If MyVer >= 19.24 Then e = e & CStr(SPTindex) & vbCrLf
            For L = 1 To Nlayers()
                ' The soil name is looked up in Soils, so every layer's index must be valid there;
                ' StringToBoring reads this field only to skip past it.
                e = e & MyLayers(L).EL & DIVS & MyLayers(L).LayerIndx & DIVS &
                    Soils(MyLayers(L).LayerIndx).Name & DIVS
                e = e & MyLayers(L).Ko & DIVS & MyLayers(L).OCR
                e = e & vbCrLf
            Next
        End Sub
        ''' <summary>
        ''' Parses a boring written by BoringToString, starting at character offset nST, and returns
        ''' the offset where reading stopped. After each field, nST moves forward by the length of
        ''' the stored value's ToString plus one for DIVS, or plus two after a vbCrLf line end. The
        ''' offsets therefore stay in step only while each value prints back exactly as it appeared
        ''' in the text.
        ''' </summary>
        Function StringToBoring(ByRef e As String, ByVal nST As Integer, ByRef DIVS As String, ByRef MyVER As Double) As Integer
            Dim myTEXT As String
            Dim NITEMS As Integer
            Dim i As Integer

            NITEMS = e.Length - 1

            Name = GetTextToChar(e, nST, NITEMS, DIVS, True)
            myTEXT = Name.ToString()
            ' The +1 skips the separator, which assumes DIVS is a single character.
            nST += myTEXT.Length + 1

            X = GetTextToChar(e, nST, NITEMS, DIVS, True)
            myTEXT = X.ToString()
            nST += myTEXT.Length + 1

            Y = GetTextToChar(e, nST, NITEMS, DIVS, True)
            myTEXT = Y.ToString()
            nST += myTEXT.Length + 1

            Z = GetTextToChar(e, nST, NITEMS, DIVS, True)
            myTEXT = Z.ToString()
            nST += myTEXT.Length + 1

            ' The layer count ends the header line, so it is read up to vbCrLf and the skip adds
            ' 2, for the CR and the LF.
            Dim nL As Integer = CInt(GetTextToChar(e, nST, NITEMS, vbCrLf, True))
            myTEXT = nL.ToString()
            nST += myTEXT.Length + 2
            ' The placeholder goes in first, so layer i from the text lands at MyLayers(i).
            MyLayers.Clear()
            MyLayers.Add(New SoilLayer())
            If MyVER >= 19.24 Then
                SPTindex = GetTextToCharNew(e, nST, ControlChars.Cr)
            Else
                SPTindex = -1
            End If

            For i = 1 To nL
                MyLayers.Add(New SoilLayer())

                myTEXT = GetTextToChar(e, nST, NITEMS, DIVS, True)   'lee EL
                MyLayers(i).EL = myTEXT
                myTEXT = myTEXT.ToString()
                nST += myTEXT.Length + 1

                myTEXT = GetTextToChar(e, nST, NITEMS, DIVS, True)   'lee LayerIndx
                MyLayers(i).LayerIndx = myTEXT
                myTEXT = myTEXT.ToString()
                nST += myTEXT.Length + 1

                ' The soil name is read only to advance past it; the soil is identified by
                ' LayerIndx.
                myTEXT = GetTextToChar(e, nST, NITEMS, DIVS, True)   'lee nombre
                nST += myTEXT.Length + 1

                ' Ko and OCR are stored first and then printed back to measure how far to advance.
                ' OCR ends the line, so its skip is length plus 2.
                MyLayers(i).Ko = GetTextToChar(e, nST, NITEMS, DIVS, True)   'lee Ko
                myTEXT = MyLayers(i).Ko.ToString()
                nST += myTEXT.Length + 1
                MyLayers(i).OCR = GetTextToChar(e, nST, NITEMS, vbCrLf, True)   'lee OCR
                myTEXT = MyLayers(i).OCR.ToString()
                nST += myTEXT.Length + 2

            Next
            Return nST

        End Function
        ''' <summary>
        ''' Replaces B with a placeholder Boring at index 0, followed by one boring for each Boring
        ''' child element, filled by ReadXmlGeobase. Other element names are ignored.
        ''' </summary>
        Shared Sub ReadBoringsFromXMLGeo(ByRef w As Xml.XmlNodeList, ByRef B As List(Of Boring))
            B.Clear()
            B.Add(New Boring)
            For Each x1 As Xml.XmlNode In w
                Dim set1 = x1.LocalName
                Select Case set1
                    Case "Boring"
                        Dim B1 As New Boring(False)
                        B1.ReadXmlGeobase(x1.ChildNodes)
                        B.Add(B1)
                    Case Else
                        Exit Select
                End Select
            Next

        End Sub
        ''' <summary>
        ''' Empties samples, units, remarks and notes, resets the layers to just the placeholder,
        ''' then sets fields from child elements by local name. SoilLayer elements are appended in
        ''' document order starting at index 1. Unknown names are ignored, and malformed numbers
        ''' throw from CInt or CDbl. Unlike ReadXML, the placeholder is added before reading, and
        ''' only the NAME and SoilLayer spellings are recognised.
        ''' </summary>
        Public Sub ReadXmlGeobase(ByRef x1 As Xml.XmlNodeList)
            MyLayers.Clear()
            MyLayers.Add(New SoilLayer)
            Samples.Clear() : GeoUnits.Clear()
            Remarks.Clear() : LogNotes.Clear()
            For Each BN As Xml.XmlNode In x1
                Select Case BN.LocalName
                    Case "NAME" : Name = BN.InnerText
                    ' Colors are stored as ARGB integers, the form that WriteToXML produces with
                    ' ToArgb.
                    Case "BackColor" : Dim A As Integer = CInt(BN.InnerText) : BackColor = Color.FromArgb(A)
                    Case "CheckedBy" : CheckedBy = BN.InnerText
                    Case "Contractor" : Contractor = BN.InnerText
                    Case "DataBaseID" : DataBaseID = CInt(BN.InnerText)
                    ' Dates are OLE Automation numbers, matching the ToOADate values that
                    ' WriteToXML writes.
                    Case "DateCompleted" : Dim A As Double = CDbl(BN.InnerText) : DateCompleted = Date.FromOADate(A)
                    Case "DateStarted" : Dim A As Double = CDbl(BN.InnerText) : DateStarted = Date.FromOADate(A)
                    Case "DrillMethod" : DrillMethod = BN.InnerText
                    Case "FrontColor" : Dim A As Integer = CInt(BN.InnerText) : FrontColor = Color.FromArgb(A)
                    Case "HoleSize" : HoleSize = CDbl(BN.InnerText)
                    Case "Latitude" : Latitude = CDbl(BN.InnerText)
                    Case "Longitude" : Longitude = CDbl(BN.InnerText)
                    Case "LoggedBy" : LoggedBy = BN.InnerText
                    Case "Notes" : Notes = BN.InnerText
                    Case "ProjectID" : ProjectID = CInt(BN.InnerText)
                    Case "SPTindex" : SPTindex = CInt(BN.InnerText)
                    Case "Style" : Style = CInt(BN.InnerText)
                    ' TotalDepth and the water-table depths keep the raw text. ReturnTotalDepth
                    ' and ModifyUnits later compare and multiply them through late binding, which
                    ' needs numeric text.
                    Case "TotalDepth" : TotalDepth = BN.InnerText
                    Case "X" : X = CDbl(BN.InnerText)
                    Case "Y" : Y = CDbl(BN.InnerText)
                    Case "Z" : Z = CDbl(BN.InnerText)

                    Case "DepthWaterTable" : DepthWaterTable = BN.InnerText
                    Case "DepthStartWaterTable" : DepthStartWaterTable = BN.InnerText
                    Case "TemplateTag" : TemplateTag = BN.InnerText
                    Case "SoilLayer"

                        Dim L As New SoilLayer()
                        L.ReadXML(BN.ChildNodes) : MyLayers.Add(L)
                    Case "BoreholeSample"
                        Dim S As New BoreHoleSample()
                        S.ReadFromXML(BN.ChildNodes)
                        Samples.Add(S)
                    Case "GeologicalUnit"
                        Dim G As New GeologicalUnit
                        G.ReadXML(BN.ChildNodes)
                        GeoUnits.Add(G)
                    Case "Remarks"
                        ' Only GeoNote children of Remarks are read; any other child is passed
                        ' over.
                        For Each R As Xml.XmlNode In BN.ChildNodes
                            Select Case R.LocalName
                                Case "GeoNote"
                                    Dim GN As New GeoNote 'import
                                    GN.ReadXML(R.ChildNodes)
                                    Remarks.Add(GN)
                            End Select
                        Next
                    Case "SPT_DESCRIBE" : SPT_Describe = BN.InnerText
                    Case "SPT_TYPE" : SPT_TYPE = BN.InnerText
                    Case "PiezometerInstall"
                        Dim P As New PiezometerInstall
                        P.ReadXML(BN.ChildNodes)
                        Piezometer = P
                    Case "FigureName"
                        FigureName = BN.InnerText
                    Case "AdaptableNote"
                        Dim N As New AdaptableNote
                        N.ReadFromXML(BN.ChildNodes)
                        If N IsNot Nothing Then LogNotes.Add(N)
                    Case Else
                        'do nothing
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Sorts borings 1..Count-1 by ascending X and leaves index 0 alone. Objects are not
        ''' swapped: their contents are exchanged through a temporary copy that includes IDs and
        ''' tags, so each slot keeps its object while the data CopyTo handles moves between them.
        ''' Example: X values [-, 30, 10, 20] become [-, 10, 20, 30].
        ''' </summary>
        Sub SortBoringListBasedOnX(ByRef B As List(Of Boring))
            If B.Count <= 1 Then Exit Sub
            For i = 1 To B.Count - 1
                For j = i + 1 To B.Count - 1
                    If B(i).X > B(j).X Then
                        Dim B2 As New Boring(True)
                        B(i).CopyTo(B2, True, True)
                        B(j).CopyTo(B(i), True, True)
                        B2.CopyTo(B(j), True, True)
                    End If
                Next
            Next
        End Sub
        ''' <summary>
        ''' Orders layers 1..Nlayers from the highest EL down, exchanging contents through a
        ''' temporary layer and leaving the placeholder in place. Returns True if any exchange
        ''' happened; otherwise the function result stays at its default False. Example: tops [100,
        ''' 80, 90] become [100, 90, 80] and the result is True.
        ''' </summary>
        Function SortLayersBasedOnElevation() As Boolean
            If MyLayers.Count <= 1 Then Exit Function
            For i = 1 To MyLayers.Count - 2
                For j = i + 1 To MyLayers.Count - 1
                    If MyLayers(i).EL < MyLayers(j).EL Then
                        Dim L As New SoilLayer
                        MyLayers(i).Copy(L)
                        MyLayers(j).Copy(MyLayers(i))
                        L.Copy(MyLayers(j))
                        SortLayersBasedOnElevation = True
                    End If
                Next
            Next
        End Function
        ''' <summary>
        ''' Counts real layers, leaving out the index-0 placeholder; it gives 0 when only the
        ''' placeholder exists.
        ''' </summary>
        Function Nlayers() As Integer
            Return MyLayers.Count - 1
        End Function
        ''' <summary>
        ''' These accessors take a 1-based layer index; index 0 returns the placeholder's values.
        ''' </summary>
        Function OCR(ByVal Lindx As Integer) As Double
            Return MyLayers(Lindx).OCR
        End Function
        Function EL(ByVal Lindex As Integer) As Double
            Return MyLayers(Lindex).EL
        End Function
        Function Ko(ByVal Lindex As Integer) As Double
            Return MyLayers(Lindex).Ko
        End Function
        ''' <summary>
        ''' Makes ySUR the top of the boring. With one layer, or when ySUR is at or above the
        ''' current top, only layer 1's EL changes. Otherwise the layer containing ySUR gets EL =
        ''' ySUR and every layer above it is removed. Example: tops [100, 90, 80] with ySUR 85 give
        ''' layer 2 from LayerIndexAtEL; its EL becomes 85, layer 1 is dropped, and [85, 80] remain.
        ''' </summary>
        Sub AdjustBoringForSurfaceElevation(ByRef ySUR As Double)
            If Nlayers() = 1 Then
                MyLayers(1).EL = ySUR
                Exit Sub
            End If
            If ySUR >= MyLayers(1).EL Then
                MyLayers(1).EL = ySUR
                Exit Sub
            End If
            Dim L As Integer = LayerIndexAtEL(ySUR)
            MyLayers(L).EL = ySUR
            If L > 1 Then
                ' Removing from L - 1 down to 1 keeps the indexes of the layers still to be
                ' removed valid and never touches the placeholder at 0.
                For i = L - 1 To 1 Step -1
                    MyLayers.RemoveAt(i)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Adds a layer with top ELval and soil iSL. When n is below Nlayers - 1, a new entry goes
        ''' in at n. It takes a copy of the layer it pushed down, now at n + 1, so OCR and Ko are
        ''' inherited from it. Otherwise the last layer is copied, appended, and given ELval, OCR 1
        ''' and iSL. Example: with 4 layers, n = 2 inserts at 2, while n = 3 appends.
        ''' </summary>
        Sub BoringInsertLayer(ByRef n As Integer, ByRef ELval As Double, ByRef iSL As Integer)
            If n < Nlayers() - 1 Then
                MyLayers.Insert(n, New SoilLayer())
                MyLayers(n + 1).Copy(MyLayers(n))
                MyLayers(n).EL = ELval
                MyLayers(n).LayerIndx = iSL
            Else
                Dim nLast As Integer = Nlayers()
                Dim LD As New SoilLayer()
                If nLast >= 1 Then
                    MyLayers(nLast).Copy(LD)
                End If
                MyLayers.Add(LD)
                Dim nLastNew As Integer = Nlayers()
                MyLayers(nLastNew).EL = ELval
                MyLayers(nLastNew).OCR = 1
                MyLayers(nLastNew).LayerIndx = iSL
            End If
        End Sub
        ''' <summary>
        ''' Adds a boundary at ELval by splitting the layer that contains it. The new entry is a
        ''' copy of that layer, so soil, OCR and Ko do not change. Nothing happens if a layer
        ''' already starts exactly at ELval. Example: with tops [100, 80, 60] and ELval 70, the
        ''' first layer whose top is below 70 is 3, so a copy of layer 2 with EL 70 is inserted at
        ''' 3, giving [100, 80, 70, 60].
        ''' </summary>
        Sub InsertLayerAtElevation(ByRef ELval As Double)
            Dim N As Integer = MyLayers.Count - 1
            For i = 1 To N
                If MyLayers(i).EL = ELval Then Exit Sub
            Next
            ' Above the top, a copy of layer 1 becomes the new first layer, which extends the top
            ' soil upward. Below the last top, a copy of the last layer is appended.
            If ELval > MyLayers(1).EL Then
                Dim L As New SoilLayer : MyLayers(1).Copy(L)
                L.EL = ELval : MyLayers.Insert(1, L)
                Exit Sub
            ElseIf ELval < MyLayers(N).EL Then
                Dim L As New SoilLayer : MyLayers(N).Copy(L)
                L.EL = ELval : MyLayers.Add(L)
                Exit Sub
            End If
            For i = 2 To N
                If ELval > MyLayers(i).EL Then
                    Dim L As New SoilLayer : MyLayers(i - 1).Copy(L)
                    L.EL = ELval : MyLayers.Insert(i, L)
                    Exit Sub
                End If
            Next
        End Sub
        ''' <summary>
        ''' Returns the index of a layer whose top equals Z exactly, or -1. If several match, the
        ''' last one wins. A boring with fewer than two layers always gives -1. The comparison is
        ''' exact on Doubles, so a value that differs only by rounding does not match.
        ''' </summary>
        Function Is_At_LayerChange(ByRef Z As Double) As Integer
            Is_At_LayerChange = -1
            Dim N As Integer = Nlayers()
            If N <= 1 Then Return Is_At_LayerChange
            For i = 1 To N
                If Z = MyLayers(i).EL Then Is_At_LayerChange = i
            Next
        End Function
        ''' <summary>
        ''' Shifts the boring vertically so that layer 1's top lands on ELtop. For example, a top of
        ''' 100 with ELtop 95 calls Move(0, -5), which lowers Z and every layer by 5.
        ''' </summary>
        Sub MoveToElevation(ByRef ELtop As Double)
            If MyLayers Is Nothing OrElse MyLayers.Count < 2 Then Exit Sub
            Dim ELtoATThisBoring As Double = MyLayers(1).EL
            Me.Move(0, ELtop - ELtoATThisBoring)
        End Sub
        ''' <summary>
        ''' Adds DX to X, and adds Dz to Z and to each real layer's EL. Y and the placeholder layer
        ''' are left unchanged.
        ''' </summary>
        Sub Move(DX As Double, Dz As Double)
            Dim N As Integer = Nlayers()
            Z = Z + Dz : X = X + DX
            For i = 1 To N
                MyLayers(i).EL += Dz
            Next
        End Sub
        ''' <summary>
        ''' Moves every boring in B, including the placeholder at index 0, by the same offsets. It
        ''' is an instance method that works only on its arguments.
        ''' </summary>
        Sub Move_Borings(DX As Double, Dz As Double, ByRef B As List(Of Boring))
            For i = 0 To B.Count - 1
                B(i).Move(DX, Dz)
            Next
        End Sub

        ''' <summary>
        ''' Scales plan position, Z, layer tops and TotalDepth by U.L, and the hole size by U.D.
        ''' TotalDepth is multiplied through late binding, so text read from XML must be numeric.
        ''' With DoRound, layer tops and X, Y, Z are rounded to 3 decimals, while TotalDepth and
        ''' HoleSize are left unrounded.
        ''' </summary>
        Sub ModifyUnits(ByRef U As UnitConversion, DoRound As Boolean)
            Dim N As Integer = Nlayers()
            Me.X *= U.L
            Me.Y *= U.L
            Me.Z *= U.L
            If Me.TotalDepth IsNot Nothing Then Me.TotalDepth *= U.L
            Me.HoleSize *= U.D
            For i = 1 To N
                MyLayers(i).EL *= U.L
            Next
            If DoRound Then
                For i = 1 To N
                    MyLayers(i).EL = Math.Round(MyLayers(i).EL, 3)
                Next
                Me.X = Math.Round(Me.X, 3)
                Me.Y = Math.Round(Me.Y, 3)
                Me.Z = Math.Round(Me.Z, 3)
            End If
        End Sub
        ''' <summary>
        ''' Adds each real layer's soil index to LSLS if it is not already there. Repeated calls
        ''' over several borings build a list of distinct soils in first-seen order.
        ''' </summary>
        Sub AddSoilTypesToSoilList(ByRef LSLS As List(Of Integer))
            For i = 1 To Nlayers()
                If Not LSLS.Contains(MyLayers(i).LayerIndx) Then
                    LSLS.Add(MyLayers(i).LayerIndx)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Returns a layer-only boring in which each layer points at its own soil slot. MySoilsOut
        ''' first receives every soil from MySoilsIn. Then, for each layer, Soil.RedimPreserve makes
        ''' room for one more index, which gets that layer's soil, and the layer copy is pointed at
        ''' it. Example: soils 0..2 with layers on soils [1, 1, 2] give the layers indexes 3, 4 and
        ''' 5. The returned boring carries no position or metadata.
        ''' </summary>
        Function SetBoringWithIndependentLayers(ByRef MySoilsIn As List(Of Soil), ByRef MySoilsOut As List(Of Soil)) As Boring
            Dim BOut As New Boring(True)
            ' BOut was created with no layers, so this adds its placeholder at index 0.
            BOut.MyLayers.Add(New SoilLayer)
            Dim NSL As Integer = MySoilsIn.Count - 1
            Soil.RedimPreserve(MySoilsOut, NSL)
            For i = 0 To NSL
                MySoilsOut(i) = MySoilsIn(i)
            Next
            For i = 1 To Nlayers()
                NSL += 1
                Soil.RedimPreserve(MySoilsOut, NSL)
                MySoilsOut(NSL) = MySoilsIn(MyLayers(i).LayerIndx)
                Dim L As New SoilLayer
                MyLayers(i).Copy(L) : L.LayerIndx = NSL
                BOut.MyLayers.Add(L)
            Next
            Return BOut

        End Function


        ''' <summary>
        ''' Scans from the bottom layer upward and returns the first layer whose top is at or above
        ''' EL, which is the layer containing EL. Example with tops [100, 80, 60]: EL 70 gives 2, EL
        ''' 80 gives 2, EL 50 gives 3 (below the bottom) and EL 110 gives the default 1.
        ''' </summary>
        Function LayerIndexAtEL(ByRef EL As Double) As Integer
            Dim d As Integer = 1
            For i = MyLayers.Count - 1 To 1 Step -1
                If EL <= MyLayers(i).EL Then Return i
            Next
            Return d
        End Function

        ''' <summary>
        ''' Draws borings 1..Count-1 in plan and passes OptUseXoYo through to each one.
        ''' </summary>
        Shared Sub DrawPlanBorings(ByRef B As List(Of Boring), ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer,
                               ByRef ShowTransp As Boolean, ByRef TransLevel As Integer, ByRef MyI As ProjectInformation, OptUseXoYo As Boolean)
            For i = 1 To B.Count - 1
                B(i).DrawPlan(g, MyG, Xo, Yo, MyI, OptUseXoYo)
            Next


        End Sub
        ''' <summary>
        ''' Chooses the symbol from Style. Each routine receives this boring's own colors, and a
        ''' value outside the four style constants draws nothing.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As ProjectInformation, OptUseXoYo As Boolean)

            Select Case Style
                Case Is = Style_CircleStandard
                    DrawPlanCircle(g, BackColor, Me.FrontColor, MyG, Xo, Yo, MyI, OptUseXoYo)
                Case Is = Style_CircleNoFillCross
                    DrawPlanCircleNoFillCross(g, BackColor, Me.FrontColor, MyG, Xo, Yo, MyI, OptUseXoYo)
                Case Is = Style_CircleNoFillX
                    DrawPlanCircleNoFillX(g, BackColor, Me.FrontColor, MyG, Xo, Yo, MyI, OptUseXoYo)
                Case Is = Style_CircleFillDiag
                    DrawPlanCircleFillDiagX(g, BackColor, Me.FrontColor, MyG, Xo, Yo, MyI, OptUseXoYo)
            End Select
        End Sub
        ''' <summary>
        ''' Maps X from MyG.Xmin and Y from MyG.Ymax, so screen y grows as Y falls; OptUseXoYo
        ''' instead centres the symbol on (Xo, Yo). The radius is 0.15, or 0.5 when UnitSystem is 1,
        ''' halved, multiplied by PlanDrawScale and ScaleX, with a floor of 2 px. Example:
        ''' UnitSystem 1, PlanDrawScale 5 and ScaleX 4 give 1.25 × 4 = 5 px, a diameter of 10 and a
        ''' cross half-length of 6.
        ''' </summary>
        Public Sub DrawPlanCircle(ByRef g As Graphics, ByRef BackColor As Color, ByRef FrontColor As Color, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As ProjectInformation, OptUseXoYo As Boolean)
            Dim Xm As Integer = CInt(Xo + (X - MyG.Xmin) * MyG.ScaleX)
            Dim Ym As Integer = CInt((Yo + (MyG.Ymax - Y) * MyG.ScaleY))

            If OptUseXoYo = True Then
                Xm = Xo : Ym = Yo
            End If

            Dim R As Double = 0.15
            If MyI.UnitSystem = 1 Then R = 0.5
            R *= 0.5
            R *= PlanDrawScale
            ' rc stays as the pixel radius, while rm is doubled below into the diameter. R2, the
            ' cross half-length, is a quarter longer than the radius and at least one pixel
            ' longer.
            Dim rm As Integer = CInt(Math.Max((R * MyG.ScaleX), 2.0))
            Dim rc As Integer = rm : Dim R2 As Integer
            Dim BRUSH As Brush = New SolidBrush(FrontColor)
            Dim BRUSHBACK As Brush = New SolidBrush(BackColor)
            Dim PEN As New Pen(FrontColor)
            R2 = CInt(Math.Max(rm * 1.25, rm + 1))
            rm *= 2

            ' GDI+ measures angles clockwise from the +x axis, so the front color fills the
            ' lower-right and upper-left quarters and the back color fills the other two.
            g.FillPie(BRUSH, Xm - rc, Ym - rc, rm, rm, 0, 90)
            g.FillPie(BRUSHBACK, Xm - rc, Ym - rc, rm, rm, 90, 90)
            g.FillPie(BRUSH, Xm - rc, Ym - rc, rm, rm, 180, 90)
            g.FillPie(BRUSHBACK, Xm - rc, Ym - rc, rm, rm, 270, 90)


            g.DrawLine(PEN, Xm - R2, Ym, Xm + R2, Ym)
            g.DrawLine(PEN, Xm, Ym - R2, Xm, Ym + R2)
            g.DrawEllipse(PEN, Xm - rc, Ym - rc, rm, rm)
            ' The hit-test ellipse is rebuilt on every paint, so cursor detection follows where
            ' the symbol was last drawn; a selected boring gets a 2 px cyan outline on top.
            DetectPathPlan.GRP.Reset()
            DetectPathPlan.GRP.AddEllipse(Xm - rc, Ym - rc, rm, rm)
            DetectPathPlan.GRP.CloseFigure()
            If DetectPathPlan.IsSelected = True Then
                Dim p As New Pen(Color.Cyan, 2)
                g.DrawPath(p, DetectPathPlan.GRP)
                p.Dispose()
            End If
            ' The font size in points equals the diameter, and the label sits 3 px right of centre
            ' and ffH above the circle's top. Because the diameter is at least 4, the label is
            ' always drawn.
            Dim ffH As Integer = Math.Min(rm, 15)
            If ffH > 2 Then
                Dim fF As New Font("Arial", CSng(rm), FontStyle.Regular)
                g.DrawString(Name, fF, BRUSH, CSng(Xm + 3), Ym - rm - ffH)
                fF.Dispose()
            End If
            ' Brushes and the pen are created per call and disposed here; the back brush is
            ' disposed even by styles that never use it.
            BRUSH.Dispose() : BRUSHBACK.Dispose() : PEN.Dispose()
        End Sub
        ''' <summary>
        ''' Same placement, sizing, hit path and label as DrawPlanCircle, but the circle is left
        ''' unfilled and only the outline and a + cross are drawn.
        ''' </summary>
        Public Sub DrawPlanCircleNoFillCross(ByRef g As Graphics, ByRef BackColor As Color, ByRef FrontColor As Color, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As ProjectInformation, OptUseXoYo As Boolean)
            Dim Xm As Integer = CInt(Xo + (X - MyG.Xmin) * MyG.ScaleX)
            Dim Ym As Integer = CInt((Yo + (MyG.Ymax - Y) * MyG.ScaleY))

            If OptUseXoYo = True Then
                Xm = Xo : Ym = Yo
            End If

            Dim R As Double = 0.15
            If MyI.UnitSystem = 1 Then R = 0.5
            R *= 0.5
            R *= PlanDrawScale

            Dim rm As Integer = CInt(Math.Max((R * MyG.ScaleX), 2.0))
            Dim rc As Integer = rm : Dim R2 As Integer
            Dim BRUSH As Brush = New SolidBrush(FrontColor)
            Dim BRUSHBACK As Brush = New SolidBrush(BackColor)
            Dim PEN As New Pen(FrontColor)
            R2 = CInt(Math.Max(rm * 1.25, rm + 1))
            rm *= 2

            Dim X1 As Integer = Xm - rc
            Dim Y1 As Integer = Ym - rc

            g.DrawLine(PEN, Xm - R2, Ym, Xm + R2, Ym)
            g.DrawLine(PEN, Xm, Ym - R2, Xm, Ym + R2)
            g.DrawEllipse(PEN, Xm - rc, Ym - rc, rm, rm)
            DetectPathPlan.GRP.Reset()
            DetectPathPlan.GRP.AddEllipse(Xm - rc, Ym - rc, rm, rm)
            DetectPathPlan.GRP.CloseFigure()
            If DetectPathPlan.IsSelected = True Then
                Dim p As New Pen(Color.Cyan, 2)
                g.DrawPath(p, DetectPathPlan.GRP)
                p.Dispose()
            End If
            Dim ffH As Integer = Math.Min(rm, 15)
            If ffH > 2 Then
                Dim fF As New Font("Arial", CSng(rm), FontStyle.Regular)
                g.DrawString(Name, fF, BRUSH, CSng(Xm + 3), Ym - rm - ffH)
                fF.Dispose()
            End If
            BRUSH.Dispose() : BRUSHBACK.Dispose() : PEN.Dispose()
        End Sub
        ''' <summary>
        ''' Draws an unfilled circle with a diagonal X. The half-length is multiplied by 0.707
        ''' (about 1/√2), so each diagonal arm reaches roughly as far from the centre as the
        ''' straight arms of the + style.
        ''' </summary>
        Public Sub DrawPlanCircleNoFillX(ByRef g As Graphics, ByRef BackColor As Color, ByRef FrontColor As Color, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As ProjectInformation, OptUseXoYo As Boolean)
            Dim Xm As Integer = CInt(Xo + (X - MyG.Xmin) * MyG.ScaleX)
            Dim Ym As Integer = CInt((Yo + (MyG.Ymax - Y) * MyG.ScaleY))

            If OptUseXoYo = True Then
                Xm = Xo : Ym = Yo
            End If
            Dim R As Double = 0.15
            If MyI.UnitSystem = 1 Then R = 0.5
            R *= 0.5
            R *= PlanDrawScale

            Dim rm As Integer = CInt(Math.Max((R * MyG.ScaleX), 2.0))
            Dim rc As Integer = rm : Dim R2 As Integer
            Dim BRUSH As Brush = New SolidBrush(FrontColor)
            Dim BRUSHBACK As Brush = New SolidBrush(BackColor)
            Dim PEN As New Pen(FrontColor)
            R2 = CInt(Math.Max(rm * 1.25, rm + 1))
            R2 = CInt(R2 * 0.707)
            rm *= 2

            Dim X1 As Integer = Xm - rc
            Dim Y1 As Integer = Ym - rc

            g.DrawLine(PEN, Xm - R2, Ym - R2, Xm + R2, Ym + R2)
            g.DrawLine(PEN, Xm + R2, Ym - R2, Xm - R2, Ym + R2)
            g.DrawEllipse(PEN, Xm - rc, Ym - rc, rm, rm)
            DetectPathPlan.GRP.Reset()
            DetectPathPlan.GRP.AddEllipse(Xm - rc, Ym - rc, rm, rm)
            DetectPathPlan.GRP.CloseFigure()
            If DetectPathPlan.IsSelected = True Then
                Dim p As New Pen(Color.Cyan, 2)
                g.DrawPath(p, DetectPathPlan.GRP)
                p.Dispose()
            End If
            Dim ffH As Integer = Math.Min(rm, 15)
            If ffH > 2 Then
                Dim fF As New Font("Arial", CSng(rm), FontStyle.Regular)
                g.DrawString(Name, fF, BRUSH, CSng(Xm + 3), Ym - rm - ffH)
                fF.Dispose()
            End If
            BRUSH.Dispose() : BRUSHBACK.Dispose() : PEN.Dispose()
        End Sub
        ''' <summary>
        ''' The quadrant fill is turned by 45 degrees. With GDI+ angles, the front color fills the
        ''' wedges centred on straight down (45–135) and straight up (225–315), the back color fills
        ''' left and right, and an X is drawn over them.
        ''' </summary>
        Public Sub DrawPlanCircleFillDiagX(ByRef g As Graphics, ByRef BackColor As Color, ByRef FrontColor As Color, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As ProjectInformation, OptUseXoYo As Boolean)
            Dim Xm As Integer = CInt(Xo + (X - MyG.Xmin) * MyG.ScaleX)
            Dim Ym As Integer = CInt((Yo + (MyG.Ymax - Y) * MyG.ScaleY))

            If OptUseXoYo = True Then
                Xm = Xo : Ym = Yo
            End If
            Dim R As Double = 0.15
            If MyI.UnitSystem = 1 Then R = 0.5
            R *= 0.5
            R *= PlanDrawScale
            Dim rm As Integer = CInt(Math.Max((R * MyG.ScaleX), 2.0))
            Dim rc As Integer = rm : Dim R2 As Integer
            Dim BRUSH As Brush = New SolidBrush(FrontColor)
            Dim BRUSHBACK As Brush = New SolidBrush(BackColor)
            Dim PEN As New Pen(FrontColor)
            R2 = CInt(Math.Max(rm * 1.25, rm + 1))
            R2 = CInt(R2 * 0.707)
            rm *= 2

            Dim X1 As Integer = Xm - rc
            Dim Y1 As Integer = Ym - rc

            g.FillPie(BRUSH, Xm - rc, Ym - rc, rm, rm, 45, 90)
            g.FillPie(BRUSHBACK, Xm - rc, Ym - rc, rm, rm, 135, 90)
            g.FillPie(BRUSH, Xm - rc, Ym - rc, rm, rm, 225, 90)
            g.FillPie(BRUSHBACK, Xm - rc, Ym - rc, rm, rm, 315, 90)

            g.DrawLine(PEN, Xm - R2, Ym - R2, Xm + R2, Ym + R2)
            g.DrawLine(PEN, Xm + R2, Ym - R2, Xm - R2, Ym + R2)
            g.DrawEllipse(PEN, Xm - rc, Ym - rc, rm, rm)

            DetectPathPlan.GRP.Reset()
            DetectPathPlan.GRP.AddEllipse(Xm - rc, Ym - rc, rm, rm)
            DetectPathPlan.GRP.CloseFigure()
            If DetectPathPlan.IsSelected = True Then
                Dim p As New Pen(Color.Cyan, 2)
                g.DrawPath(p, DetectPathPlan.GRP)
                p.Dispose()
            End If
            Dim ffH As Integer = Math.Min(rm, 15)
            If ffH > 2 Then
                Dim fF As New Font("Arial", CSng(rm), FontStyle.Regular)
                g.DrawString(Name, fF, BRUSH, CSng(Xm + 3), Ym - rm - ffH)
                fF.Dispose()
            End If
            BRUSH.Dispose() : BRUSHBACK.Dispose() : PEN.Dispose()
        End Sub

        ''' <summary>
        ''' Same as the overload above, with OptUseXoYo fixed at False, so each symbol sits at its
        ''' mapped coordinates.
        ''' </summary>
        Shared Sub DrawPlanBorings(ByRef B As List(Of Boring), ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer,
                                    ByRef ShowTransp As Boolean, ByRef TransLevel As Integer, ByRef MyI As ProjectInformation)
            For i = 1 To B.Count - 1
                B(i).DrawPlan(g, MyG, Xo, Yo, MyI, False)
            Next
        End Sub
        ''' <summary>
        ''' Draws only the borings whose indexes are listed in VIS, in VIS order; index 0 is drawn
        ''' too if it is listed.
        ''' </summary>
        Shared Sub DrawPlanBorings(ByRef B As List(Of Boring), ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer,
                                    ByRef ShowTransp As Boolean, ByRef TransLevel As Integer, ByRef MyI As ProjectInformation, ByRef VIS As List(Of Integer))
            For Each indx In VIS
                B(indx).DrawPlan(g, MyG, Xo, Yo, MyI, False)
            Next

        End Sub


        ''' <summary>
        ''' Exact name match ignoring case; returns the first index, including 0, or -1. Null
        ''' entries and null names are skipped, while a null NameToMatch throws.
        ''' </summary>
        Shared Function ReturnIndexFromName(ByRef B As List(Of Boring), ByRef NameToMatch As String) As Integer
            If B.Count = 0 Then Return -1
            For i = 0 To B.Count - 1
                If B(i) Is Nothing Then Continue For
                If B(i).Name Is Nothing Then Continue For
                If B(i).Name.ToLower = NameToMatch.ToLower Then Return i
            Next
            Return -1
        End Function
        ''' <summary>
        ''' First index with the given DataBaseID, or -1. Borings never saved keep the default -1,
        ''' so a search for -1 finds the first of them.
        ''' </summary>
        Shared Function ReturnIndexBasedOnDatabaseID(ByRef B As List(Of Boring), ByRef DBID As Integer) As Integer
            If B.Count = 0 Then Return -1
            For i = 0 To B.Count - 1
                If B(i).DataBaseID = DBID Then Return i
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Same lookup over this boring's samples; -1 when none match.
        ''' </summary>
        Function ReturnSampleIdexOnDatabaseID(ByRef DBID As Integer) As Integer
            If Samples.Count = 0 Then Return -1
            For i = 0 To Samples.Count - 1
                If Samples(i).DataBaseID = DBID Then Return i
            Next
            Return -1

        End Function
        ''' <summary>
        ''' DataBaseIDs of the geological units in list order, with duplicates kept.
        ''' </summary>
        Function ReturnListOfDBGeoUnits() As List(Of Integer)
            Dim L As New List(Of Integer)
            For Each G In GeoUnits
                L.Add(G.DataBaseID)
            Next
            Return L
        End Function
        ''' <summary>
        ''' Collects the IDs of notes held inside each geological unit, not the boring's own
        ''' Remarks, which ReturnListOfDBremarks covers.
        ''' </summary>
        Function ReturnListOfDBGeoNotes() As List(Of Integer)
            Dim L As New List(Of Integer)
            For Each G In GeoUnits
                For Each GN In G.GeoNotes
                    L.Add(GN.DataBaseID)
                Next
            Next
            Return L
        End Function
        ''' <summary>
        ''' Position of the unit with this DataBaseID in GeoUnits, or -1.
        ''' </summary>
        Function ReturnIndexOfGeoUnitFromDBindex(ByRef DBid As Integer) As Integer
            If GeoUnits.Count = 0 Then Return -1
            For i = 0 To GeoUnits.Count - 1
                If GeoUnits(i).DataBaseID = DBid Then Return i
            Next
            Return -1
        End Function
        ''' <summary>
        ''' DataBaseIDs of the boring-level remarks in list order.
        ''' </summary>
        Function ReturnListOfDBremarks() As List(Of Integer)
            Dim L As New List(Of Integer)
            For Each G In Remarks
                L.Add(G.DataBaseID)
            Next
            Return L
        End Function
        ''' <summary>
        ''' Position of the remark with this DataBaseID, or -1.
        ''' </summary>
        Function ReturnRemarkIndexFromDBid(ByRef DBid As Integer) As Integer
            If Remarks.Count = 0 Then Return -1
            For i = 0 To Remarks.Count - 1
                If Remarks(i).DataBaseID = DBid Then Return i
            Next
            Return -1

        End Function
        ''' <summary>
        ''' Distinct sampler types across all samples, with duplicates removed by
        ''' Mod_Math.ListRemoveDuplicates.
        ''' </summary>
        Function ReturnListOfSamplerTypes() As List(Of Integer)
            Dim L As New List(Of Integer)
            For Each S In Samples
                L.Add(S.Type)
            Next
            Call Mod_Math.ListRemoveDuplicates(L)
            Return L
        End Function
        ''' <summary>
        ''' Uses the stored TotalDepth when it is set and not negative; the late-bound comparison
        ''' accepts numeric text. Otherwise the depth comes from the layers: the top EL minus the
        ''' last layer's top, plus D. Example: tops 100 and 80 with UnitSystem 2 give D = 2, and 100
        ''' - (80 - 2) = 22.
        ''' </summary>
        Function ReturnTotalDepth(ByRef MyI As ProjectInformation) As Double
            If TotalDepth IsNot Nothing AndAlso Not (TotalDepth < 0) Then
                Return CDbl(TotalDepth)
            End If
            Dim D As Integer = ExplorationTypeBoring_Unknown
            If MyI.UnitSystem > 1 Then D = 2 'Meters
            Return MyLayers(1).EL - (MyLayers(MyLayers.Count - 1).EL - D)
        End Function
        ''' <summary>
        ''' Returns the first boring whose TAG equals the given tag exactly, case included, or
        ''' Nothing when the list is Nothing, the tag is empty, or nothing matches.
        ''' </summary>
        Shared Function ReturnFromTag(ByRef L As List(Of Boring), ByRef TAG_TO_MATCH As String) As Boring
            If L Is Nothing Then Return Nothing
            If TAG_TO_MATCH = "" Then Return Nothing
            For Each BX As Boring In L
                If BX.TAG = TAG_TO_MATCH Then Return BX
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Writes one Boring element with scalar fields as child elements, followed by every layer
        ''' (placeholder included) as SoilLayer, the samples, the units, a Remarks wrapper, the
        ''' piezometer and the log notes. Dates and Object fields are written only when set, so
        ''' ReadXML leaves missing ones as Nothing. Numbers become text through implicit conversion
        ''' under Option Strict Off, which follows the current culture.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("Boring")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("NAME", Name)
            ' Colors are written as ARGB integers, the form that both readers turn back with
            ' Color.FromArgb.
            w.WriteElementString("BackColor", BackColor.ToArgb)
            w.WriteElementString("CheckedBy", CheckedBy)
            w.WriteElementString("Contractor", Contractor)
            w.WriteElementString("DataBaseID", DataBaseID)
            If DateCompleted IsNot Nothing Then
                ' ToOADate is called late-bound on the Object field, so it needs a Date to be
                ' stored there.
                w.WriteElementString("DateCompleted", CStr(DateCompleted.ToOADate))
            End If
            If DateStarted IsNot Nothing Then
                w.WriteElementString("DateStarted", CStr(DateStarted.ToOADate))
            End If

            w.WriteElementString("DrillMethod", DrillMethod)
            w.WriteElementString("FrontColor", FrontColor.ToArgb)
            w.WriteElementString("HoleSize", HoleSize)
            w.WriteElementString("Latitude", Latitude)
            w.WriteElementString("Longitude", Longitude)
            w.WriteElementString("LoggedBy", LoggedBy)
            w.WriteElementString("Notes", Notes)
            w.WriteElementString("ProjectID", ProjectID)
            w.WriteElementString("SPTindex", SPTindex)
            w.WriteElementString("Style", Style)
            If TotalDepth IsNot Nothing Then
                w.WriteElementString("TotalDepth", CStr(TotalDepth))
            End If
            w.WriteElementString("X", X)
            w.WriteElementString("Y", Y)
            w.WriteElementString("Z", Z)
            w.WriteElementString("TemplateTag", TemplateTag)
            If DepthWaterTable IsNot Nothing Then
                w.WriteElementString("DepthWaterTable", CStr(DepthWaterTable))
            End If
            If DepthStartWaterTable IsNot Nothing Then
                w.WriteElementString("DepthStartWaterTable", CStr(DepthStartWaterTable))
            End If
            If SPT_Describe IsNot Nothing Then
                w.WriteElementString("SPT_DESCRIBE", CStr(SPT_Describe))
            End If
            If SPT_TYPE IsNot Nothing Then
                w.WriteElementString("SPT_TYPE", CStr(SPT_TYPE))
            End If

            If FigureName IsNot Nothing Then
                w.WriteElementString("FigureName", CStr(FigureName))
            End If
            ' Index 0 is written too, so ReadXML, which starts from an empty list, gets the
            ' placeholder back in position 0.
            For i = 0 To MyLayers.Count - 1
                MyLayers(i).WriteToXML(w, i)
            Next
            Dim j As Integer = -1
            For Each S In Samples
                j += 1
                S.WriteToXML(w, j)
            Next
            j = -1
            For Each G In GeoUnits
                j += 1
                G.WriteToXML(w, j)
            Next
            j = -1
            ' The Remarks wrapper is written even when there are no remarks, and the
            ' WriteEndElement after the loop closes it.
            w.WriteStartElement("Remarks") : w.WriteStartAttribute("ID", "ALL")
            For Each R In Remarks
                j += 1
                R.WriteToXML(w, j)
            Next
            w.WriteEndElement()
            If Piezometer IsNot Nothing Then
                Dim P As PiezometerInstall = Piezometer
                P.WriteToXML(w, "Piezometer")
            End If
            j = -1
            For Each N In LogNotes
                j += 1 : N.WriteToXML(w, j)
            Next

            ' Closes the Boring element opened at the start; every child writer above must close
            ' its own elements first.
            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Writes a Borings element whose Number child holds Count - 1, the count of real borings.
        ''' Every boring from index 0 follows, and any Nothing entry in B is first replaced in the
        ''' caller's list by a fresh Boring.
        ''' </summary>
        Shared Sub WriteBoringsToXML(ByRef X As Xml.XmlWriter, ByRef B As List(Of Boring), ByRef ID As String)
            X.WriteStartElement("Borings") : X.WriteAttributeString("ID", ID)
            Dim N As Integer = B.Count - 1 : X.WriteElementString("Number", N)
            For i = 0 To N
                If B(i) Is Nothing Then B(i) = New Boring(False)
                B(i).WriteToXML(X, i)
            Next
            X.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears B and appends one Boring for each Boring child in document order, so list
        ''' positions follow the file. Index 0 is therefore the placeholder when the file came from
        ''' WriteBoringsToXML. Each Boring element needs an integer ID attribute, or reading throws.
        ''' </summary>
        Shared Sub ReadBoringsFromXML(ByRef XL As Xml.XmlNode, ByRef B As List(Of Boring))
            Dim N As Integer
            B.Clear()
            For Each X1 As Xml.XmlNode In XL.ChildNodes
                Select Case X1.LocalName
                    Case "Number" : N = CInt(X1.InnerText)
                    Case "Boring"
                        Dim ID As Integer = CInt(X1.Attributes("ID").InnerText)
                        Dim NewB As New Boring(False) : NewB.ReadXML(X1.ChildNodes)
                        B.Add(NewB)
                    Case Else

                End Select
            Next
        End Sub
        ''' <summary>
        ''' Reads what WriteToXML writes. It starts from an empty layer list because the placeholder
        ''' is stored as the first SoilLayer. Name and Layer are also accepted as spellings of NAME
        ''' and SoilLayer. Collections are emptied first, and unknown elements are ignored.
        ''' </summary>
        Public Sub ReadXML(ByRef x1 As Xml.XmlNodeList)
            MyLayers.Clear()
            Samples.Clear() : GeoUnits.Clear()
            Remarks.Clear() : LogNotes.Clear()
            For Each BN As Xml.XmlNode In x1
                Select Case BN.LocalName
                    Case "NAME" : Name = BN.InnerText
                    Case "Name" : Name = BN.InnerText
                    Case "BackColor" : Dim A As Integer = CInt(BN.InnerText) : BackColor = Color.FromArgb(A)
                    Case "CheckedBy" : CheckedBy = BN.InnerText
                    Case "Contractor" : Contractor = BN.InnerText
                    Case "DataBaseID" : DataBaseID = CInt(BN.InnerText)
                    Case "DateCompleted" : Dim A As Double = CDbl(BN.InnerText) : DateCompleted = Date.FromOADate(A)
                    Case "DateStarted" : Dim A As Double = CDbl(BN.InnerText) : DateStarted = Date.FromOADate(A)
                    Case "DrillMethod" : DrillMethod = BN.InnerText
                    Case "FrontColor" : Dim A As Integer = CInt(BN.InnerText) : FrontColor = Color.FromArgb(A)
                    Case "HoleSize" : HoleSize = CDbl(BN.InnerText)
                    Case "Latitude" : Latitude = CDbl(BN.InnerText)
                    Case "Longitude" : Longitude = CDbl(BN.InnerText)
                    Case "LoggedBy" : LoggedBy = BN.InnerText
                    Case "Notes" : Notes = BN.InnerText
                    Case "ProjectID" : ProjectID = CInt(BN.InnerText)
                    Case "SPTindex" : SPTindex = CInt(BN.InnerText)
                    Case "Style" : Style = CInt(BN.InnerText)
                    Case "TotalDepth" : TotalDepth = BN.InnerText
                    Case "X" : X = CDbl(BN.InnerText)
                    Case "Y" : Y = CDbl(BN.InnerText)
                    Case "Z" : Z = CDbl(BN.InnerText)
                    Case "DepthWaterTable" : DepthWaterTable = BN.InnerText
                    Case "DepthStartWaterTable" : DepthStartWaterTable = BN.InnerText
                    Case "TemplateTag" : TemplateTag = BN.InnerText
                    Case "SoilLayer", "Layer"

                        Dim L As New SoilLayer()
                        L.ReadXML(BN.ChildNodes) : MyLayers.Add(L)
                    Case "BoreholeSample"
                        Dim S As New BoreHoleSample()
                        S.ReadFromXML(BN.ChildNodes)
                        Samples.Add(S)
                    Case "GeologicalUnit"
                        Dim G As New GeologicalUnit
                        G.ReadXML(BN.ChildNodes)
                        GeoUnits.Add(G)
                    Case "Remarks"
                        For Each R As Xml.XmlNode In BN.ChildNodes
                            Select Case R.LocalName
                                Case "GeoNote"
                                    Dim GN As New GeoNote 'import
                                    GN.ReadXML(R.ChildNodes)
                                    Remarks.Add(GN)
                            End Select
                        Next
                    Case "SPT_DESCRIBE" : SPT_Describe = BN.InnerText
                    Case "SPT_TYPE" : SPT_TYPE = BN.InnerText
                    Case "PiezometerInstall"
                        Dim P As New PiezometerInstall
                        P.ReadXML(BN.ChildNodes)
                        Piezometer = P
                    Case "FigureName"
                        FigureName = BN.InnerText
                    Case "AdaptableNote"
                        Dim N As New AdaptableNote
                        N.ReadFromXML(BN.ChildNodes)
                        If N IsNot Nothing Then LogNotes.Add(N)
                    Case Else
                        'do nothing
                End Select
            Next
            ' A Boring element with no layers still ends up with a placeholder, so MyLayers(0)
            ' exists and Nlayers returns 0.
            If MyLayers.Count = 0 Then
                MyLayers.Add(New SoilLayer)
            End If
        End Sub
        ''' <summary>
        ''' Splits clay layers (SoilType 1) that are thicker than DIV into thinner entries carrying
        ''' the same soil, Ko and OCR. The bottom layer, whose base is BOTmodel, gets new tops every
        ''' DIV below its own top. Each layer above, handled from the bottom up, is cut into equal
        ''' parts. Example: with a bottom top of 10, BOTmodel 0 and DIV 3, tops 7, 4 and 1 are
        ''' appended.
        ''' </summary>
        Sub SplitClayLayers(ByRef DIV As Double, ByRef BOTmodel As Double, ByRef SL As List(Of Soil))
            ' With DIV at zero or below, the bottom loop's ELPOS would never fall to BOTmodel, so
            ' such values exit at once.
            If DIV <= 0 Then Exit Sub
            Dim nL As Integer = MyLayers.Count - 1
            Dim ELBOTTOM As Double = BOTmodel
            Dim iL As Integer = nL : Dim ELPOS As Double

            If SL(MyLayers(iL).LayerIndx).SoilType = 1 Then
                If MyLayers(iL).EL - BOTmodel > DIV Then
                    Dim L As SoilLayer = MyLayers(iL)
                    ELPOS = Math.Round(MyLayers(iL).EL - DIV, 3)
                    While ELPOS > BOTmodel
                        Dim L2 As New SoilLayer With {
                            .EL = ELPOS, .Ko = L.Ko,
                            .OCR = L.OCR, .LayerIndx = L.LayerIndx
                            }
                        MyLayers.Add(L2) : ELPOS -= DIV
                    End While
                End If
            End If
            ' Going upward from nL - 1 means that insertions below layer iL never shift the
            ' indexes still to be visited. iL + 1 is always the original layer beneath, and the
            ' bottom layer's appended entries sit after it.
            If nL > 1 Then
                For iL = nL - 1 To 1 Step -1
                    If SL(MyLayers(iL).LayerIndx).SoilType = 1 Then 'suelo de arcilla
                        ELBOTTOM = MyLayers(iL + 1).EL
                        If MyLayers(iL).EL - ELBOTTOM > DIV Then
                            Dim L As SoilLayer = MyLayers(iL)
                            ' nSpacings is floor(thickness / DIV) + 1. For a clay layer from 20
                            ' down to 10 with DIV 3: 10 / 3 gives 3, plus 1 is 4 parts of 2.5, and
                            ' new tops go at 12.5, 15 and 17.5.
                            Dim nSpacings As Integer = CInt(Int((MyLayers(iL).EL - ELBOTTOM) / DIV) + 1)
                            Dim DZ As Double = (MyLayers(iL).EL - ELBOTTOM) / nSpacings
                            ELPOS = ELBOTTOM
                            For i = 1 To nSpacings - 1
                                ELPOS += DZ
                                Dim L2 As New SoilLayer With {
                                    .EL = ELPOS, .Ko = L.Ko,
                                    .OCR = L.OCR, .LayerIndx = L.LayerIndx
                                    }
                                ' Each new top is inserted right after layer iL, which pushes
                                ' earlier inserts down, so the rising ELPOS values end up in
                                ' descending order: 17.5, 15, 12.5.
                                MyLayers.Insert(iL + 1, L2)
                            Next
                        End If

                    End If

                Next
            End If
        End Sub

        ' Boring type constants for ExplorationTypeBoring field
        Public Const ExplorationTypeBoring_NotDefined As Integer = 0
        ''' <summary>
        ''' The codes run from 0 to 11 without gaps, and the loops in the helpers below run from 0
        ''' to ExplorationTypeBoring_WashBoring on that basis.
        ''' </summary>
        Public Const ExplorationTypeBoring_AirRotary As Integer = 1
        Public Const ExplorationTypeBoring_BeckerHammer As Integer = 2
        Public Const ExplorationTypeBoring_CasingAdvance As Integer = 3
        Public Const ExplorationTypeBoring_CoreDrilling As Integer = 4
        Public Const ExplorationTypeBoring_HollowStemAuger As Integer = 5
        Public Const ExplorationTypeBoring_MudRotary As Integer = 6
        Public Const ExplorationTypeBoring_Other As Integer = 7
        Public Const ExplorationTypeBoring_SonicDrilling As Integer = 8
        Public Const ExplorationTypeBoring_TexasConePenetrometer As Integer = 9
        Public Const ExplorationTypeBoring_Unknown As Integer = 10
        Public Const ExplorationTypeBoring_WashBoring As Integer = 11

        Public ExplorationTypeBoring As Integer = 0 'Id with constants Documentation

        ''' <summary>
        ''' Short code for a type ID, or an empty string for IDs outside 0..11;
        ''' GetExplorationBoringTypeFromCode maps codes back to IDs.
        ''' </summary>
        Public Function GetExplorationBoringTypeCode(typeID As Integer) As String
            Select Case typeID
                Case ExplorationTypeBoring_NotDefined : Return "NONE"
                Case ExplorationTypeBoring_AirRotary : Return "AR"
                Case ExplorationTypeBoring_BeckerHammer : Return "BH"
                Case ExplorationTypeBoring_CasingAdvance : Return "CA"
                Case ExplorationTypeBoring_CoreDrilling : Return "CO"
                Case ExplorationTypeBoring_HollowStemAuger : Return "HAS"
                Case ExplorationTypeBoring_MudRotary : Return "MR"
                Case ExplorationTypeBoring_Other : Return "OTHER"
                Case ExplorationTypeBoring_SonicDrilling : Return "SO"
                Case ExplorationTypeBoring_TexasConePenetrometer : Return "TCP"
                Case ExplorationTypeBoring_Unknown : Return "UNK"
                Case ExplorationTypeBoring_WashBoring : Return "WB"
                Case Else : Return ""
            End Select
        End Function

        ''' <summary>
        ''' Display name for a type ID, or an empty string for IDs outside 0..11.
        ''' </summary>
        Public Function GetExplorationBoringTypeDescription(typeID As Integer) As String
            Select Case typeID
                Case ExplorationTypeBoring_NotDefined : Return "Not Defined"
                Case ExplorationTypeBoring_AirRotary : Return "Air Rotary"
                Case ExplorationTypeBoring_BeckerHammer : Return "Becker Hammer"
                Case ExplorationTypeBoring_CasingAdvance : Return "Casing Advance"
                Case ExplorationTypeBoring_CoreDrilling : Return "Core Drilling"
                Case ExplorationTypeBoring_HollowStemAuger : Return "Hollow Stem Auger"
                Case ExplorationTypeBoring_MudRotary : Return "Mud Rotary"
                Case ExplorationTypeBoring_Other : Return "Other"
                Case ExplorationTypeBoring_SonicDrilling : Return "Sonic Drilling"
                Case ExplorationTypeBoring_TexasConePenetrometer : Return "Texas Cone Penetrometer"
                Case ExplorationTypeBoring_Unknown : Return "Unknown"
                Case ExplorationTypeBoring_WashBoring : Return "Wash Boring"
                Case Else : Return ""
            End Select
        End Function
        ''' <summary>
        ''' Maps a code to its type ID, ignoring case and surrounding spaces, so " has " gives 5.
        ''' Unknown codes give -1, and a Nothing code throws at Trim.
        ''' </summary>
        Public Function GetExplorationBoringTypeFromCode(code As String) As Integer
            Select Case code.Trim().ToUpper()
                Case "NONE" : Return ExplorationTypeBoring_NotDefined
                Case "AR" : Return ExplorationTypeBoring_AirRotary
                Case "BH" : Return ExplorationTypeBoring_BeckerHammer
                Case "CA" : Return ExplorationTypeBoring_CasingAdvance
                Case "CO" : Return ExplorationTypeBoring_CoreDrilling
                Case "HAS" : Return ExplorationTypeBoring_HollowStemAuger
                Case "MR" : Return ExplorationTypeBoring_MudRotary
                Case "OTHER" : Return ExplorationTypeBoring_Other
                Case "SO" : Return ExplorationTypeBoring_SonicDrilling
                Case "TCP" : Return ExplorationTypeBoring_TexasConePenetrometer
                Case "UNK" : Return ExplorationTypeBoring_Unknown
                Case "WB" : Return ExplorationTypeBoring_WashBoring
                Case Else : Return -1 ' Invalid code
            End Select
        End Function
        ''' <summary>
        ''' -1 is the only failure result, so exactly the twelve listed codes are valid, in any case
        ''' and with any surrounding spaces.
        ''' </summary>
        Public Function IsValidExplorationBoringTypeCode(code As String) As Boolean
            Return GetExplorationBoringTypeFromCode(code) <> -1
        End Function
        ''' <summary>
        ''' The codes are listed in type-ID order, so each code's position in the list equals its
        ''' ID.
        ''' </summary>
        Public Function GetAllExplorationBoringTypeCodes() As List(Of String)
            Return New List(Of String) From {
                        "NONE", "AR", "BH", "CA", "CO", "HAS", "MR", "OTHER",
                        "SO", "TCP", "UNK", "WB"
                    }
        End Function
        ''' <summary>
        ''' Maps IDs 0 through 11 to their descriptions, in ID order.
        ''' </summary>
        Public Function GetAllExplorationBoringTypes() As Dictionary(Of Integer, String)
            Dim types As New Dictionary(Of Integer, String)

            For i As Integer = 0 To ExplorationTypeBoring_WashBoring
                types.Add(i, GetExplorationBoringTypeDescription(i))
            Next

            Return types
        End Function
        ''' <summary>
        ''' One row per type with ID, code and description, built from the same two lookups.
        ''' </summary>
        Public Function GetExplorationBoringTypesAsDataTable() As DataTable
            Dim dt As New DataTable()
            dt.Columns.Add("TypeID", GetType(Integer))
            dt.Columns.Add("Code", GetType(String))
            dt.Columns.Add("Description", GetType(String))

            For i As Integer = 0 To ExplorationTypeBoring_WashBoring
                dt.Rows.Add(i, GetExplorationBoringTypeCode(i), GetExplorationBoringTypeDescription(i))
            Next

            Return dt
        End Function

        ''' <summary>
        ''' For example, 5 gives "HAS - Hollow Stem Auger", and an unknown ID gives " - ".
        ''' </summary>
        Public Function GetExplorationBoringTypeInfo(typeID As Integer) As String
            Return String.Format("{0} - {1}",
                            GetExplorationBoringTypeCode(typeID),
                            GetExplorationBoringTypeDescription(typeID))
        End Function
        ''' <summary>
        ''' Case-insensitive substring search over the descriptions, trimmed first. "rotary" matches
        ''' Air Rotary (1) and Mud Rotary (6). A blank term matches all twelve, and Nothing throws.
        ''' </summary>
        Public Function FindExplorationBoringTypesByDescription(partialDesc As String) As List(Of KeyValuePair(Of Integer, String))
            Dim results As New List(Of KeyValuePair(Of Integer, String))
            Dim searchTerm As String = partialDesc.Trim().ToLower()

            For i As Integer = 0 To ExplorationTypeBoring_WashBoring
                Dim description As String = GetExplorationBoringTypeDescription(i)
                If description.ToLower().Contains(searchTerm) Then
                    results.Add(New KeyValuePair(Of Integer, String)(i, description))
                End If
            Next

            Return results
        End Function

        ''' <summary>
        ''' Returns the top EL of the last layer, or the caller's value when there are no real
        ''' layers.
        ''' </summary>
        Function ReturnBottomElevation(ByRef ElbottomExisting As Double) As Double
            If MyLayers Is Nothing Then Return ElbottomExisting
            If MyLayers.Count <= 1 Then Return ElbottomExisting
            Dim n As Integer = MyLayers.Count - 1
            Return MyLayers(n).EL
        End Function
        ''' <summary>
        ''' Returns the indexes, from 1 up, of borings whose name contains the text, ignoring case.
        ''' The result is Nothing rather than an empty list when L is Nothing or holds only the
        ''' placeholder, and a boring with a Nothing name throws.
        ''' </summary>
        Shared Function ReturnIndexFromNameMatch(ByRef L As List(Of Boring), ByRef NAME_TO_MATCH As String) As List(Of Integer)
            If L Is Nothing Then Return Nothing
            If L.Count <= 1 Then Return Nothing
            Dim NL As New List(Of Integer)
            For i = 1 To L.Count - 1
                If L(i).Name.ToLower.Contains(NAME_TO_MATCH.ToLower) Then
                    NL.Add(i)
                End If
            Next
            Return NL

        End Function
        ''' <summary>
        ''' Returns layer 1's top, or the ground Z when the boring has no real layers.
        ''' </summary>
        Function TopElevation() As Double
            If MyLayers Is Nothing Then Return Me.Z
            If MyLayers.Count <= 1 Then Return Me.Z
            Return MyLayers(1).EL
        End Function
        ''' <summary>
        ''' Generate a list of elevations for layer-aware altitude searching
        ''' This ensures proper handling of layer transitions and interfaces
        ''' </summary>
        ''' <param name="groundSurfaceElevation">Ground surface elevation</param>
        ''' <param name="targetDepthBelowGround">Target depth to sample below ground</param>
        ''' <returns>List of optimized search elevations</returns>
        Public Function GenerateLayerAwareSearchElevations(groundSurfaceElevation As Double, targetDepthBelowGround As Double) As List(Of Double)
            ' The result runs downward, without repeats, from 0.5 below the surface to the target
            ' depth. It adds layer tops and bottoms inside that band, the middle of any in-band
            ' stretch thicker than 1, and quarter points of stretches thicker than 5. Example:
            ' ground 100 and depth 20, with tops at 100 and 90 as the last layer, give 99.5, 90,
            ' 87.5, 85, 82.5 and 80.
            Dim searchElevations As New List(Of Double)

            Try
                ' Calculate target elevation range
                Dim targetElevationBottom As Double = groundSurfaceElevation - targetDepthBelowGround
                Dim targetElevationTop As Double = groundSurfaceElevation - 0.5 ' Start 0.5m below surface

                ' Add starting elevation (below ground surface)
                searchElevations.Add(targetElevationTop)

                ' Process each layer to generate layer-aware elevations
                For i = 1 To MyLayers.Count - 1 ' Skip first layer (usually at or above surface)
                    Try
                        Dim layerTopElevation As Double = MyLayers(i).EL
                        Dim layerBottomElevation As Double

                        ' Determine layer bottom elevation
                        If i < MyLayers.Count - 1 Then
                            layerBottomElevation = MyLayers(i + 1).EL
                        Else
                            ' Last layer - extend to target depth or reasonable bottom
                            layerBottomElevation = Math.Min(targetElevationBottom, layerTopElevation - 10.0)
                        End If

                        ' Skip layers outside our search range
                        If layerTopElevation > targetElevationTop OrElse layerBottomElevation < targetElevationBottom Then
                            ' A layer is skipped whole when its top is above the start elevation
                            ' or its bottom is below the target. In the example above, the layer
                            ' topped at 100 adds nothing, and the last layer is kept only because
                            ' 90 - 10 equals 80.
                            Continue For
                        End If

                        ' Constrain layer bounds to search range
                        Dim searchLayerTop As Double = Math.Min(layerTopElevation, targetElevationTop)
                        Dim searchLayerBottom As Double = Math.Max(layerBottomElevation, targetElevationBottom)
                        Dim layerThickness As Double = searchLayerTop - searchLayerBottom

                        ' Add strategic elevations for this layer
                        If layerTopElevation <= targetElevationTop AndAlso layerTopElevation >= targetElevationBottom Then
                            ' Add layer top if within range
                            If Not searchElevations.Contains(layerTopElevation) Then
                                searchElevations.Add(layerTopElevation)
                            End If
                        End If

                        ' For layers with sufficient thickness, add multiple sample points
                        If layerThickness > 1.0 Then
                            ' Add layer middle
                            Dim middleElevation As Double = (searchLayerTop + searchLayerBottom) / 2.0
                            ' Contains compares Doubles exactly, so two values that differ only by
                            ' rounding both stay in the list.
                            If Not searchElevations.Contains(middleElevation) Then
                                searchElevations.Add(middleElevation)
                            End If

                            ' For thick layers, add additional sample points
                            If layerThickness > 5.0 Then
                                ' The two extra points lie a quarter and three quarters of the way
                                ' down the clipped stretch; for 90 to 80 they are 87.5 and 82.5.
                                Dim lowerQuarter As Double = searchLayerTop - (layerThickness * 0.25)
                                Dim upperQuarter As Double = searchLayerTop - (layerThickness * 0.75)

                                If Not searchElevations.Contains(lowerQuarter) Then
                                    searchElevations.Add(lowerQuarter)
                                End If
                                If Not searchElevations.Contains(upperQuarter) Then
                                    searchElevations.Add(upperQuarter)
                                End If
                            End If
                        End If

                        ' Add layer bottom if within range
                        If layerBottomElevation <= targetElevationTop AndAlso layerBottomElevation >= targetElevationBottom Then
                            If Not searchElevations.Contains(layerBottomElevation) Then
                                searchElevations.Add(layerBottomElevation)
                            End If
                        End If

                    Catch ex As Exception
                        ' Skip problematic layers
                        Continue For
                    End Try
                Next

                ' Ensure final elevation (target depth) is included
                If Not searchElevations.Contains(targetElevationBottom) Then
                    searchElevations.Add(targetElevationBottom)
                End If

                ' Sort elevations from top to bottom (descending order)
                searchElevations.Sort(Function(a, b) b.CompareTo(a))

                ' Remove duplicates
                Dim cleanedElevations As New List(Of Double)
                For Each elevation In searchElevations
                    If Not cleanedElevations.Contains(elevation) Then
                        cleanedElevations.Add(elevation)
                    End If
                Next

                Return cleanedElevations

            Catch ex As Exception
                ' Fallback to simple elevation list
                searchElevations.Clear()
                searchElevations.Add(groundSurfaceElevation - 0.5) ' Start below surface
                searchElevations.Add(groundSurfaceElevation - targetDepthBelowGround) ' Target depth
                Return searchElevations
            End Try
        End Function
        ''' <summary>
        ''' Gives each repeated use of a soil its own copy. For each layer i, every later layer with
        ''' the same soil index gets a clone of that soil, which is appended to L with a new tag and
        ''' a name suffix of "_" plus its future index, and the later layer is pointed at the clone.
        ''' Example: layers on soils [2, 2, 2] with L.Count 5 turn layers 2 and 3 into soils 5 and
        ''' 6. The first use keeps the original soil.
        ''' </summary>
        Public Sub ExplodeBoringLayers(ByRef L As List(Of Soil))
            If Me.MyLayers.Count <= 2 Then Exit Sub
            For i = 1 To Me.MyLayers.Count - 2
                Dim myIndx As Integer = Me.MyLayers(i).LayerIndx
                For j = i + 1 To Me.MyLayers.Count - 1
                    Dim ThisIndx As Integer = Me.MyLayers(j).LayerIndx
                    If ThisIndx = myIndx Then
                        Dim S1 As New Soil(False)
                        S1 = L(ThisIndx).Clone(False, False)
                        S1.TAG = Soil.GetNextTag()
                        S1.Name = S1.Name & "_" & CStr(L.Count)
                        L.Add(S1)
                        Me.MyLayers(j).LayerIndx = L.Count - 1
                    End If
                Next
            Next
        End Sub
    End Class

    ''' <summary>
    ''' One entry in a boring's layer list. The Boring methods treat EL as the layer's top and the
    ''' next entry's EL as its bottom, and LayerIndx selects a soil from the project's soil list.
    ''' </summary>
    Public Class SoilLayer
        Public EL As Double  'elevation
        Public LayerIndx As Integer  'layerID in geometry index
        Public OCR As Double
        Public Ko As Double

        ''' <summary>
        ''' Copies all four fields into S2. A Nothing S2 is replaced with a new layer through ByRef,
        ''' so the caller's variable receives it.
        ''' </summary>
        Sub Copy(ByRef S2 As SoilLayer)
            If S2 Is Nothing Then S2 = New SoilLayer
            S2.EL = EL : S2.LayerIndx = LayerIndx
            S2.Ko = Ko : S2.OCR = OCR
        End Sub

        ''' <summary>
        ''' Writes each field as a child element. CStr formats Doubles with the current culture, so
        ''' the text reads back with CDbl only under a culture that parses it the same way.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("SoilLayer")
            w.WriteStartAttribute("ID", ID)
            w.WriteElementString("EL", CStr(EL))
            w.WriteElementString("LayerIndx", CStr(LayerIndx))
            w.WriteElementString("OCR", CStr(OCR))
            w.WriteElementString("Ko", CStr(Ko))
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads the elements that WriteToXML writes, and also accepts Layers for the soil index.
        ''' Unknown elements are ignored, and missing ones leave their fields unchanged.
        ''' </summary>
        Public Sub ReadXML(ByRef x1 As Xml.XmlNodeList)
            For Each BN As Xml.XmlNode In x1
                Select Case BN.LocalName
                    Case "EL" : EL = CDbl(BN.InnerText)
                    Case "LayerIndx", "Layers" : LayerIndx = CInt(BN.InnerText)
                    Case "OCR" : OCR = CDbl(BN.InnerText)
                    Case "Ko" : Ko = CDbl(BN.InnerText)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Every field starts at 0. The object initializers in SplitClayLayers and the readers call
        ''' this constructor.
        ''' </summary>
        Sub New()
        End Sub
    End Class
End Module
