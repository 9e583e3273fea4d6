' Saves the design section's collections and the shared 3D project's site records to XML, reads
' them back, and derives excavation and ground levels from stage surfaces. Each writer opens one
' wrapper element and writes a count element holding the last index (Count - 1, or -1 when empty).
' It then hands each item, with its index, to that item's own XML writer. Each reader walks the
' wrapper node's children, resets its target and rebuilds it item by item. Load group readers
' index into PileSupports, so helical piles must be read before load groups. The level functions
' compare the last point of a stage's left surface with the first point of its right surface.
Option Explicit On
Imports HelixPile.MOD_Main
Imports HelixPile.MODpaths
Imports HelixPile.ModConstr
Imports DeepEx
Imports System.Xml
Partial Module MOD_DesignSection
    Partial Public Class DesignSection
#Region "Read/Write"
        ''' <summary>
        ''' A Nothing list is saved the same as an empty one: LayerLinesNumber is -1 and no
        ''' SurfaceLine children follow.
        ''' </summary>
        Public Sub WriteAllLayerLinesToXML(ByRef X As XmlWriter)
            Dim NN As Integer
            Dim i As Integer
            If LayerLines Is Nothing Then
                NN = -1
            Else
                NN = LayerLines.Count - 1
            End If
            X.WriteStartElement("LayerLineData")
            X.WriteAttributeString("ID", "ALL")
            ' Holds the upper index rather than the count, so three lines are written as "2".
            X.WriteElementString("LayerLinesNumber", NN)
            If NN >= 0 Then
                For i = 0 To LayerLines.Count - 1
                    LayerLines(i).WriteToXML(X, i, "SurfaceLine")
                Next i
            End If
            X.WriteEndElement()
        End Sub
        ''' <summary>
        ''' LayerLines must already exist, because Clear is called on it without a Nothing check.
        ''' </summary>
        Public Sub ReadAllLayerLinesFromXML(ByRef XL As XmlNode)
            Dim NN As Integer
            Dim i As Integer
            LayerLines.Clear()
            For Each XL1 As XmlNode In XL.ChildNodes
                Select Case XL1.LocalName
                    Case "LayerLinesNumber"
                        NN = CInt(XL1.InnerText)
                    Case "SurfaceLine"
                        ' A new line is appended and then addressed by its ID. SurfaceLine IDs
                        ' must therefore run 0, 1, 2… in document order, as
                        ' WriteAllLayerLinesToXML emits them, so that ID i names the element just
                        ' added.
                        i = CInt(XL1.Attributes.GetNamedItem("ID").InnerText)
                        LayerLines.Add(New ModBorings.SurfaceLine)
                        LayerLines(i).ReadFromXML(XL1)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Same layout as the layer line writer, under different element names; a Nothing list
        ''' yields PorePressureLineNumber -1.
        ''' </summary>
        Public Sub WriteAllPorePressureLinesToXML(ByRef X As XmlWriter)
            Dim NN As Integer
            Dim i As Integer
            If PorePressureLines Is Nothing Then
                NN = -1
            Else
                NN = PorePressureLines.Count - 1
            End If
            X.WriteStartElement("PorePressureLineData")
            X.WriteAttributeString("ID", "ALL")
            X.WriteElementString("PorePressureLineNumber", NN)
            If NN >= 0 Then
                For i = 0 To PorePressureLines.Count - 1
                    PorePressureLines(i).WriteToXML(X, i, "SurfaceLine")
                Next i
            End If
            X.WriteEndElement()
        End Sub
        Public Sub ReadAllPorePressureLinesFromXML(ByRef XL As XmlNode)
            Dim NN As Integer
            Dim i As Integer
            PorePressureLines.Clear()
            For Each XL1 As XmlNode In XL.ChildNodes
                Select Case XL1.LocalName
                    Case "PorePressureLineNumber"
                        NN = CInt(XL1.InnerText)
                    Case "SurfaceLine"
                        ' As with layer lines, the ID is used as the list index right after an
                        ' Add, so IDs must ascend from 0 in document order.
                        i = CInt(XL1.Attributes.GetNamedItem("ID").InnerText)
                        PorePressureLines.Add(New ModBorings.SurfaceLine)
                        PorePressureLines(i).ReadFromXML(XL1)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' The whole groundwater definition is delegated to MODwater.WaterToXML under the "General"
        ''' label, inside a single WaterData wrapper.
        ''' </summary>
        Public Sub WriteAllWaterToXML(ByRef x As XmlWriter)
            x.WriteStartElement("WaterData")
            x.WriteAttributeString("ID", "ALL")
            MODwater.WaterToXML(x, Water, "General")

            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Only "Water" children are parsed; each is passed to MODwater.WaterFromXML together with
        ''' the caller's W, DS and WL, which that routine fills.
        ''' </summary>
        Public Sub ReadAllWaterDataFromXML(ByRef XL As XmlNode, ByRef W As MODwater.GroundWater, ByRef DS As DesignSection, ByRef WL As List(Of MODwater.GroundWaterStageData))
            Dim i As Integer
            For Each XL1 As XmlNode In XL.ChildNodes
                Select Case XL1.LocalName
                    Case "Number"
                        i = CInt(XL1.InnerText)
                    Case "Water"
                        MODwater.WaterFromXML(XL1, W, DS, WL)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Two sibling elements are written, MyLoads and then MyLoadsTrap, each with one entry per
        ''' pile support in pile order. PileSupports is used without a Nothing check.
        ''' </summary>
        Public Sub WriteAllLoadGroupsToXML(ByRef x As XmlWriter)
            Dim NN As Integer = PileSupports.Count - 1
            Dim i As Integer
            x.WriteStartElement("MyLoads")
            x.WriteAttributeString("ID", "ALL")
            x.WriteElementString("Number", NN)
            If NN >= 0 Then
                For i = 0 To NN
                    PileSupports(i).MyLoads.WriteToXML(x, i)
                Next
            End If
            x.WriteEndElement()

            x.WriteStartElement("MyLoadsTrap")
            x.WriteElementString("Number", NN)
            If NN >= 0 Then
                For i = 0 To NN
                    ' Every trap group is written with index 0, so the reader cannot match trap
                    ' groups to piles by ID and has to rely on their order.
                    PileSupports(i).myLoadsTrap.WriteToXML(x, 0)
                Next
            End If
            x.WriteEndElement()

        End Sub
        ''' <summary>
        ''' PileSupports(i) must already exist for every LoadGroup ID, so ReadAllHelicalPilesFromXML
        ''' has to run first. Its Clear would also discard any load groups attached to the old Pile
        ''' objects.
        ''' </summary>
        Public Sub ReadAllLoadGroupsFromXML(ByRef XL As XmlNode)
            Dim i As Integer
            For Each XL1 As XmlNode In XL.ChildNodes
                Select Case XL1.LocalName
                    Case "Number"
                        i = CInt(XL1.InnerText)
                    Case "LoadGroup"
                        i = CInt(XL1.Attributes.GetNamedItem("ID").InnerText)
                        ' The pile's load group is replaced by a fresh object before reading, so
                        ' no values from the previous group survive.
                        PileSupports(i).MyLoads = New MOD_LoadGroup.LoadGroup
                        PileSupports(i).MyLoads.ReadFromXML(XL1)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Trap groups are matched to piles by position: the n-th LoadGroup child goes to
        ''' PileSupports(n - 1). The element count must not exceed PileSupports.Count.
        ''' </summary>
        Public Sub readAllLoadGroupsTrapFromXML(ByRef XL As XmlNode)
            Dim i As Integer
            i = -1
            For Each XL1 As XmlNode In XL.ChildNodes
                Select Case XL1.LocalName
                    Case "LoadGroup"
                        i += 1
                        PileSupports(i).myLoadsTrap.ReadFromXML(XL1)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Surcharges is used without a Nothing check; an empty list writes Number -1 and no
        ''' children.
        ''' </summary>
        Public Sub WriteAllSurchargesToXML(ByRef x As XmlWriter)
            Dim NN As Integer = Surcharges.Count - 1
            x.WriteStartElement("Surcharges")
            x.WriteAttributeString("ID", "ALL")
            x.WriteElementString("Number", NN)
            If NN >= 0 Then
                For i = 0 To NN
                    Surcharges(i).WriteToXML(x, i)
                Next
            End If
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Despite the name, this method reads. Surcharges are appended in document order, so the
        ''' list position follows element order rather than the ID attribute.
        ''' </summary>
        Public Sub ReadAllSurchargesToXML(ByRef XL As XmlNode)
            Dim NN As Integer, i As Integer
            Surcharges.Clear()
            For Each XL1 As XmlNode In XL.ChildNodes
                Select Case XL1.LocalName
                    Case "Number"
                        NN = CInt(XL1.InnerText)
                    Case "Surcharge"
                        i = CInt(XL1.Attributes.GetNamedItem("ID").InnerText)
                        Dim TS As New MOD_StripSurcharges.Surcharge
                        TS.ReadFromXML(XL1)
                        Surcharges.Add(TS)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' The count element here is lowercase "number"; the reader matches that spelling exactly.
        ''' </summary>
        Public Sub WriteAllHelicalPilesToXML(ByRef x As XmlWriter)
            x.WriteStartElement("HelicalPiles")
            x.WriteAttributeString("ID", "ALL")
            Dim i As Integer, NN As Integer
            If PileSupports Is Nothing Then
                NN = -1
            Else
                NN = PileSupports.Count - 1
            End If
            x.WriteElementString("number", NN)
            If NN >= 0 Then
                For i = 0 To NN
                    PileSupports(i).MyPile.WriteToXML(x, i)
                Next
            End If
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Each HelicalPile element produces a brand-new Pile, so any loads or trap groups stored
        ''' on earlier Pile objects are gone after this call.
        ''' </summary>
        Public Sub ReadAllHelicalPilesFromXML(ByRef xl As XmlNode)
            Dim i As Integer
            For Each XL1 As XmlNode In xl.ChildNodes
                Select Case XL1.LocalName
                    Case "number"
                        i = CInt(XL1.InnerText)
                        ' The list is only reset when the "number" element is met. The writer
                        ' emits it before any HelicalPile, which keeps earlier piles from being
                        ' kept alongside the new ones.
                        PileSupports.Clear()
                    Case "HelicalPile"
                        PileSupports.Add(New MOD_PileClass.Pile)
                        i = PileSupports.Count - 1
                        PileSupports(i).MyPile.ReadFromXML(XL1)
                        ' Plate positions are rebuilt right after each pile's data is read, using
                        ' the project's HelicalAnchors setting, so derived geometry matches the
                        ' stored pile.
                        PileSupports(i).MyPile.GeneratePlatePositions(True, Project3D.HelicalAnchors)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' The bridge analysis writes its own contents inside a BridgeData wrapper whose ID is
        ''' fixed at 0.
        ''' </summary>
        Public Sub WriteBridgeToXML(ByRef X As XmlWriter)
            X.WriteStartElement("BridgeData")
            X.WriteAttributeString("ID", 0)
            BridgeAnalysis.WriteXML(X)
            X.WriteEndElement()
        End Sub
        Public Sub WriteAllFootingsToXML(ByRef X As XmlWriter)
            Dim NN = Footings.Count - 1
            Dim i As Integer
            X.WriteStartElement("FootingData")
            X.WriteAttributeString("ID", "ALL")
            X.WriteElementString("Number", NN)
            If NN >= 0 Then
                For i = 0 To NN
                    Footings(i).WriteXML(X, i, "Footing")
                Next
            End If
            X.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Both "Footing" and "GENNAME" children are accepted. Footings are appended in document
        ''' order, and each is constructed with False before reading its XML.
        ''' </summary>
        Public Sub ReadAllFootingsFromXML(ByRef XL As XmlNode)
            Dim T As MOD_Footings.Footing
            Dim i As Integer
            Footings.Clear()
            For Each XL1 As XmlNode In XL.ChildNodes
                Select Case XL1.LocalName
                    Case "Footing", "GENNAME"
                        T = New MOD_Footings.Footing(False)
                        T.ReadXML(XL1)
                        Footings.Add(T)
                End Select
            Next

        End Sub
        ''' <summary>
        ''' The upper index is written twice, as the ID attribute and as Number. With no stages both
        ''' are -1 and the loop body never runs.
        ''' </summary>
        Public Sub WriteAllStagesToXML(ByRef x As XmlWriter)
            Dim i As Integer
            Dim NN As Integer
            NN = Stages.Count - 1
            x.WriteStartElement("Stages")
            x.WriteAttributeString("ID", NN)
            x.WriteElementString("Number", NN)
            For i = 0 To NN
                StageToXML(x, Stages(i), i)
            Next
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Stages are loaded into Staging(0).S, which is replaced by a new empty list before any
        ''' child is read.
        ''' </summary>
        Public Sub ReadAllStagesFromXML(ByRef XL As XmlNode)
            Dim i As Integer
            Staging(0).S = New List(Of MOD_StageClass.Stage)
            For Each XL1 As XmlNode In XL.ChildNodes
                Select Case XL1.LocalName
                    Case "Number"
                        Dim N As Integer = CInt(XL1.InnerText)
                        ' Number holds the last index, so N + 1 placeholder stages are added. For
                        ' example, Number 2 creates slots 0, 1 and 2. This element must come
                        ' before any Stage element, or the indexed assignment below fails.
                        For i = 0 To N
                            Staging(0).S.Add(New MOD_StageClass.Stage)
                        Next
                    Case "Stage"
                        i = CInt(XL1.Attributes.GetNamedItem("ID").InnerText)
                        ' Each placeholder is replaced by a fresh Stage at its ID and filled by
                        ' StageFromXML, so Stage elements may appear in any order.
                        Staging(0).S(i) = New MOD_StageClass.Stage
                        StageFromXML(XL1, Staging(0).S(i))
                End Select
            Next
        End Sub
        ''' <summary>
        ''' A Nothing SPT_Records list on the project yields ID and Number of -1 and no children.
        ''' </summary>
        Public Sub WriteAllSPTrecordsToXML(ByRef x As XmlWriter)
            Dim NN As Integer = -1
            x.WriteStartElement("SPTrecords")
            If MOD_3D_Project.Project3D.SPT_Records IsNot Nothing Then
                NN = MOD_3D_Project.Project3D.SPT_Records.Count - 1
            End If
            x.WriteAttributeString("ID", NN)
            x.WriteElementString("Number", NN)
            If NN >= 0 Then
                For i = 0 To NN
                    MOD_3D_Project.Project3D.SPT_Records(i).WriteToXML(x, i)
                Next

            End If
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Unlike the SPT and DCP writers, no ID attribute is written on the wrapper, only the
        ''' Number element.
        ''' </summary>
        Public Sub WriteAllCPTrecordsToXML(ByRef x As XmlWriter)
            Dim NN As Integer = -1
            x.WriteStartElement("CPTrecords")
            If MOD_3D_Project.Project3D.CPTlogs IsNot Nothing Then
                NN = MOD_3D_Project.Project3D.CPTlogs.Count - 1
            End If
            x.WriteElementString("Number", NN)
            If NN >= 0 Then
                For i = 0 To NN
                    MOD_3D_Project.Project3D.CPTlogs(i).WriteToXML(x, i)
                Next

            End If
            x.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Same layout as the SPT writer: the upper index goes into both the ID attribute and
        ''' Number.
        ''' </summary>
        Public Sub WriteAllDCPrecordsToXML(ByRef x As XmlWriter)
            Dim NN As Integer = -1
            x.WriteStartElement("DCP_Records")
            If MOD_3D_Project.Project3D.DCP_Records IsNot Nothing Then
                NN = MOD_3D_Project.Project3D.DCP_Records.Count - 1
            End If
            x.WriteAttributeString("ID", NN)
            x.WriteElementString("Number", NN)
            If NN >= 0 Then
                For i = 0 To NN
                    MOD_3D_Project.Project3D.DCP_Records(i).WriteToXML(x, i)
                Next

            End If
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The Number value is parsed but does not size anything, because the list grows by Add.
        ''' Records are addressed by ID immediately after each Add, so IDs must ascend from 0 in
        ''' document order.
        ''' </summary>
        Public Sub ReadAllSPTrecords(ByRef XL As XmlNode)
            Dim i As Integer
            MOD_3D_Project.Project3D.SPT_Records.Clear()
            For Each XL1 As XmlNode In XL.ChildNodes
                Select Case XL1.LocalName
                    Case "Number"
                        Dim N As Integer = CInt(XL1.InnerText)
                    Case "SPT_Record"
                        i = CInt(XL1.Attributes.GetNamedItem("ID").InnerText)
                        MOD_3D_Project.Project3D.SPT_Records.Add(New MOD_SPT.SPT_Record)
                        MOD_3D_Project.Project3D.SPT_Records(i).ReadFromXML(XL1)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Each log is constructed with 0 and then filled from XML. It is always addressed as the
        ''' last element, so document order alone decides list order.
        ''' </summary>
        Public Sub ReadAllCPTrecords(ByRef XL As XmlNode)
            MOD_3D_Project.Project3D.CPTlogs.Clear()
            For Each XL1 As XmlNode In XL.ChildNodes
                Select Case XL1.LocalName
                    Case "CPTlog"
                        MOD_3D_Project.Project3D.CPTlogs.Add(New MOD_ImportCPT.CPTlog(0))
                        MOD_3D_Project.Project3D.CPTlogs(MOD_3D_Project.Project3D.CPTlogs.Count - 1).ReadFromXML(XL1)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Each record is fully read before it is added, so a record that fails to read is never
        ''' added to the list.
        ''' </summary>
        Public Sub ReadAllDCPrecords(ByRef XL As XmlNode)
            MOD_3D_Project.Project3D.DCP_Records.Clear()
            For Each XL1 As XmlNode In XL.ChildNodes
                Select Case XL1.LocalName
                    Case "DCP_Record"
                        Dim S As New MOD_DCP.DCP_Record
                        S.ReadFromXML(XL1)
                        MOD_3D_Project.Project3D.DCP_Records.Add(S)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Load tests are held in an array rather than a list, so the upper bound comes from
        ''' GetUpperBound(0). A Nothing array writes -1.
        ''' </summary>
        Public Sub WriteAllLoadTestrecordsToXML(ByRef x As XmlWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim i As Integer, NN As Integer = -1
            x.WriteStartElement("LoadTestRecords")
            If P3.LoadTestRecords IsNot Nothing Then
                NN = P3.LoadTestRecords.GetUpperBound(0)
            End If
            x.WriteAttributeString("ID", NN)
            x.WriteElementString("Number", NN)
            If NN >= 0 Then
                For i = 0 To NN
                    P3.LoadTestRecords(i).WriteToXML(x, i)
                Next
            End If
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The array is set to Nothing first and sized only by the Number element, which must come
        ''' before any LoadTestRecord. Number -1 gives a zero-length array, which a later save
        ''' writes again as -1.
        ''' </summary>
        Public Sub ReadAllLoadTestRecords(ByRef XL As XmlNode, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim i As Integer
            P3.LoadTestRecords = Nothing
            For Each XL1 As XmlNode In XL.ChildNodes
                Select Case XL1.LocalName
                    Case "Number"
                        Dim N As Integer = CInt(XL1.InnerText)
                        ReDim P3.LoadTestRecords(N)
                    Case "LoadTestRecord"
                        i = CInt(XL1.Attributes.GetNamedItem("ID").InnerText)
                        ' Each record goes to the slot named by its ID attribute, so records may
                        ' appear in any order within the sized array.
                        P3.LoadTestRecords(i) = New MOD_LoadTest.LoadTest
                        P3.LoadTestRecords(i).ReadFromXML(XL1)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Same layout as the axial load test writer, but it uses the LoadTestRecordsLat array and
        ''' a LateralLoadTestRecords wrapper.
        ''' </summary>
        Public Sub WriteAllLateralLoadTestrecordsToXML(ByRef x As XmlWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim i As Integer, NN As Integer = -1
            x.WriteStartElement("LateralLoadTestRecords")
            If P3.LoadTestRecordsLat IsNot Nothing Then
                NN = P3.LoadTestRecordsLat.GetUpperBound(0)
            End If
            x.WriteAttributeString("ID", NN)
            x.WriteElementString("Number", NN)
            If NN >= 0 Then
                For i = 0 To NN
                    P3.LoadTestRecordsLat(i).WriteToXML(x, i)
                Next
            End If
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The child elements are also named "LoadTestRecord" here. Number must precede them so
        ''' that ReDim sizes the array (N + 1 slots) before they are assigned by ID.
        ''' </summary>
        Public Sub ReadAllLateralLoadTestRecords(ByRef XL As XmlNode, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim i As Integer
            P3.LoadTestRecordsLat = Nothing
            For Each XL1 As XmlNode In XL.ChildNodes
                Select Case XL1.LocalName
                    Case "Number"
                        Dim N As Integer = CInt(XL1.InnerText)
                        ReDim P3.LoadTestRecordsLat(N)
                    Case "LoadTestRecord"
                        i = CInt(XL1.Attributes.GetNamedItem("ID").InnerText)
                        P3.LoadTestRecordsLat(i) = New MOD_LoadTest.LoadTest
                        P3.LoadTestRecordsLat(i).ReadFromXML(XL1)
                End Select
            Next
        End Sub
#End Region
#Region "Drill piles"
#End Region
        ''' <summary>
        ''' Returns the smallest excavation level over the stages of Staging(Windex). Stage 0 seeds
        ''' the minimum and is compared again in the loop, which does not change the result.
        ''' </summary>
        Public Function GetExcavationMax(ByRef Windex As Integer) As Double
            Dim sMax As Double
            sMax = GetExcavationLevel(Windex, 0)
            ' The loop runs to GetNumberOfStages() inclusive, so that value is used as the last
            ' valid stage index.
            For N = 0 To GetNumberOfStages()
                sMax = Math.Min(sMax, GetExcavationLevel(Windex, N))
            Next
            Return sMax
        End Function
        Public Function GetExcavationLevel(ByRef Windex As Integer, ByRef MyN As Integer) As Double
            Return GetExcavationLevel(Staging(Windex).S(MyN))
        End Function
        ''' <summary>
        ''' Takes the lower of two heights: the last point of SurfaceL and the first point of
        ''' SurfaceR. For example, ends at Y = 10 and Y = 6 give 6. Both arrays must hold at least
        ''' one point.
        ''' </summary>
        Public Shared Function GetExcavationLevel(ByRef ST As MOD_StageClass.Stage) As Double
            Return Math.Min(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)
        End Function
        ''' <summary>
        ''' Ground level minus excavation level. With the ends above (10 and 6) the height is 10 - 6
        ''' = 4, and it is never negative, since one value is the max and the other the min of the
        ''' same pair.
        ''' </summary>
        Public Shared Function GetExcavationHeight(ByRef ST As MOD_StageClass.Stage) As Double
            Return GetGroundLevel(ST) - GetExcavationLevel(ST)
        End Function
        Public Function GetGroundLevel(ByRef Windex As Integer, ByRef MyN As Integer) As Double
            Return GetGroundLevel(Staging(Windex).S(MyN))
        End Function
        ''' <summary>
        ''' Uses the same two surface points as GetExcavationLevel but takes the higher one, so
        ''' ground level is never below excavation level for a stage.
        ''' </summary>
        Public Shared Function GetGroundLevel(ByRef ST As MOD_StageClass.Stage) As Double
            Return Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)
        End Function
    End Class
End Module
