' Moves wale data between XML and in-memory objects. One reader rebuilds a segment's results,
' including a per-stage array that grows as stage elements appear. Paired write and read routines
' round-trip HYDwaleLocationData, HYDwaleSEG and lists of WaleLoadingPattern. Each writer opens an
' element named by the caller, adds an ID attribute, writes one child element per field and closes
' it. Each reader walks a node list and matches children by local name, so child order does not
' matter and unlisted tags are skipped. Scalar values rely on implicit string conversion both
' ways, and a round trip works only while writers and readers use the same tag names.
Partial Module MOD_Wales3D 

    Partial Public Class WaleSegment



        ''' <summary>
        ''' Scalar results take the node's InnerText through implicit conversion, while arrays go
        ''' through ReadDoubleArrayFromXML. If a tag appears twice, the later one overwrites the
        ''' earlier.
        ''' </summary>
        Public Sub ReadXMLresults(ByRef wn As Xml.XmlNodeList)

            ' Clearing RES first keeps stage results from an earlier load from surviving. If the
            ' XML has no WalerBeamStageResults element, RES stays Nothing rather than becoming an
            ' empty array.
            MyWaler.RES = Nothing

            ' Iact holds the index of the last stage read, so starting at -1 puts the first stage
            ' at index 0.
            Dim Iact = -1
            For Each w As Xml.XmlNode In wn

                Select Case w.LocalName
                    Case "x"
                        ReadDoubleArrayFromXML(w, MyWaler.x)
                    Case "y"
                        ReadDoubleArrayFromXML(w, MyWaler.y)
                    Case "l"
                        ReadDoubleArrayFromXML(w, MyWaler.l)
                    Case "iSTRmax"
                        MyWaler.iSTRmax = w.InnerText
                    Case "MMax"
                        MyWaler.MMax = w.InnerText
                    Case "Pmax"
                        MyWaler.Pmax = w.InnerText
                    Case "QLmax"
                        MyWaler.QLmax = w.InnerText
                    Case "StressCheckMax"
                        MyWaler.StressCheckMax = w.InnerText
                    Case "StressCheckMaxM"
                        MyWaler.StressCheckMaxM = w.InnerText
                    Case "StressCheckMaxV"
                        MyWaler.StressCheckMaxV = w.InnerText
                    Case "Vmax"
                        MyWaler.Vmax = w.InnerText
                    Case "Wmax"
                        MyWaler.Wmax = w.InnerText
                    Case "WalerBeamStageResults"
                        ' Each stage element grows RES by one and keeps the earlier stages, so
                        ' stages sit in document order: three stage elements give indices 0, 1 and
                        ' 2. ReDim Preserve on a Nothing array simply creates it.
                        Iact += 1
                        ReDim Preserve MyWaler.RES(Iact)
                        ' Children fill only the newest stage, RES(Iact), and a repeated child tag
                        ' overwrites the earlier value in that stage.
                        For Each wc As Xml.XmlNode In w.ChildNodes
                            Select Case wc.LocalName
                                Case "DYmax"
                                    MyWaler.RES(Iact).DYmax = wc.InnerText
                                Case "ImaxDY"
                                    MyWaler.RES(Iact).ImaxDY = wc.InnerText
                                Case "ImaxM"
                                    MyWaler.RES(Iact).ImaxM = wc.InnerText
                                Case "ImaxV"
                                    MyWaler.RES(Iact).ImaxV = wc.InnerText
                                Case "iSTRmaxM"
                                    MyWaler.RES(Iact).iSTRmaxM = wc.InnerText
                                Case "iSTRmaxV"
                                    MyWaler.RES(Iact).iSTRmaxV = wc.InnerText
                                Case "Mmax"
                                    MyWaler.RES(Iact).Mmax = wc.InnerText
                                Case "Vmax"
                                    MyWaler.RES(Iact).Vmax = wc.InnerText
                                Case "StressCheckMax"
                                    MyWaler.RES(Iact).StressCheckMax = wc.InnerText
                                Case "StressCheckMaxM"
                                    MyWaler.RES(Iact).StressCheckMaxM = wc.InnerText
                                Case "StressCheckMaxV"
                                    MyWaler.RES(Iact).StressCheckMaxV = wc.InnerText
                                Case "QLmax"
                                    MyWaler.RES(Iact).QLmax = wc.InnerText
                                Case "DYI"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).DYI)
                                Case "DYJ"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).DYJ)
                                Case "FS"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).FS)
                                Case "Lub"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).Lub)
                                Case "Lux"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).Lux)
                                Case "Luy"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).Luy)
                                Case "MI"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).MI)
                                Case "MJ"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).MJ)
                                Case "McapL"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).McapL)
                                Case "McapR"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).McapR)
                                Case "VcapL"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).VcapL)
                                Case "VcapR"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).VcapR)
                                Case "PI"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).PI)
                                Case "PJ"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).PJ)
                                Case "VI"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).VI)
                                Case "VJ"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).VJ)
                                Case "QL"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).QL)
                                Case "wi"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).wi)
                                Case "wj"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).wj)
                                Case "StressCheck"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).StressCheck)
                                Case "StressCheckV"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).StressCheckV)
                                Case "StressCheckM"
                                    ReadDoubleArrayFromXML(wc, MyWaler.RES(Iact).StressCheckM)

                                ' The nested record list is read from this element's child nodes
                                ' by MOD_XmlResults.MyXML_Result.ReadXMLArray into the current
                                ' stage's MyXML.
                                Case "MyXML"
                                    MOD_XmlResults.MyXML_Result.ReadXMLArray(wc.ChildNodes, MyWaler.RES(Iact).MyXML)
                            End Select
                        Next


                End Select
            Next


        End Sub


        ''' <summary>
        ''' Writes one GENNAME element with an ID attribute and four child elements, whose tag names
        ''' ReadHYDwaleLocationDataToXML expects when reading back.
        ''' </summary>
        Public Sub WriteHYDwaleLocationDataToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef hs As HYDwaleLocationData)
            wn.WriteStartElement(GENNAME)
            wn.writeattributestring("ID", ID)
            wn.WriteElementString("OptLocateFromEnd", hs.OptLocateFromEnd)
            wn.WriteElementString("IsOnlyJoint", hs.IsOnlyJoint)
            wn.WriteElementString("xStart", hs.xStart)
            wn.WriteElementString("Lhyd", hs.Lhyd)
            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' hs is not reset, so any field whose tag is absent keeps the value it already had. The ID
        ''' attribute is not read.
        ''' </summary>
        Public Sub ReadHYDwaleLocationDataToXML(ByRef wn As Xml.XmlNodeList, ByRef hs As HYDwaleLocationData)

            For Each w As Xml.XmlNode In wn
                Select Case w.LocalName
                    Case "OptLocateFromEnd"
                        hs.OptLocateFromEnd = w.InnerText
                    Case "IsOnlyJoint"
                        hs.IsOnlyJoint = w.InnerText
                    Case "xStart"
                        hs.xStart = w.InnerText
                    Case "Lhyd"
                        hs.Lhyd = w.InnerText
                End Select
            Next
        End Sub




        'implementation in xml
        Public Sub WriteHYDsegToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef hs As HYDwaleSEG)
            ' The two nodes are nested as NN1 and NN2 elements through WriteNode3ToXML, and
            ' ReadHYDsegToXML matches those same names.
            wn.WriteStartElement(GENNAME)
            wn.writeattributestring("ID", ID)
            wn.WriteElementString("Type", hs.Type)
            wn.WriteElementString("L1", hs.L1)
            wn.WriteElementString("L2", hs.L2)
            WriteNode3ToXML(wn, hs.NN1, "NN1", "node3")
            WriteNode3ToXML(wn, hs.NN2, "NN2", "node3")
            wn.WriteElementString("JointStart_Free", hs.JointStart_Free)
            wn.WriteElementString("JointEnd_Free", hs.JointEnd_Free)
            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Counterpart of WriteHYDsegToXML. hs is not reset, so missing tags leave prior values,
        ''' and each NN1 or NN2 element is handed whole to ReadNodeFromXML.
        ''' </summary>
        Public Sub ReadHYDsegToXML(ByRef wn As Xml.XmlNodeList, ByRef hs As HYDwaleSEG)
            For Each w As Xml.XmlNode In wn
                Select Case w.LocalName
                    Case "Type"
                        hs.Type = w.InnerText
                    Case "L1"
                        hs.L1 = w.InnerText
                    Case "L2"
                        hs.L2 = w.InnerText
                    Case "NN1"
                        ReadNodeFromXML(w, hs.NN1)
                    Case "NN2"
                        ReadNodeFromXML(w, hs.NN2)
                    Case "JointStart_Free"
                        hs.JointStart_Free = w.InnerText
                    Case "JointEnd_Free"
                        hs.JointEnd_Free = w.InnerText
                End Select
            Next
        End Sub


        ''implementation in xml
        Public Shared Sub WriteWaleLoadingPatternsToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef hs As List(Of WaleLoadingPattern))
            ' Wraps the whole list in one GENNAME element, with one WaleLoadingPattern child per
            ' entry.
            wn.WriteStartElement(GENNAME)
            wn.writeattributestring("ID", ID)
            Dim I = -1
            For Each w In hs
                I += 1
                ' Each pattern's ID is its list position, passed as an Integer where a String is
                ' expected and converted implicitly, so three patterns get IDs 0, 1 and 2.
                WriteWaleLoadingPatternToXML(wn, "WaleLoadingPattern", I, w)
            Next
            wn.WriteEndElement()
        End Sub


        Public Shared Sub ReadWaleLoadingPatternsXML(ByRef wn As Xml.XmlNodeList, ByRef hs As List(Of WaleLoadingPattern))

            ' Emptying the list first makes loading replace rather than append, so with no
            ' WaleLoadingPattern children the list ends empty.
            hs.Clear()
            For Each w As Xml.XmlNode In wn
                Select Case w.LocalName
                    Case "WaleLoadingPattern"
                        ' A fresh object per element keeps list entries independent. List order
                        ' follows document order, and the ID attribute written by
                        ' WriteWaleLoadingPatternsToXML is not consulted.
                        Dim loadingPattern As New WaleLoadingPattern()
                        ReadWaleLoadingPatternXML(w.ChildNodes, loadingPattern)
                        hs.Add(loadingPattern)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes DSindex, SPindex, L1 and L2 as child elements under a GENNAME element carrying
        ''' the ID attribute, one element per pattern.
        ''' </summary>
        Public Shared Sub WriteWaleLoadingPatternToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef hs As WaleLoadingPattern)
            wn.WriteStartElement(GENNAME)
            wn.writeattributestring("ID", ID)
            wn.WriteElementString("DSindex", hs.DSindex)
            wn.WriteElementString("SPindex", hs.SPindex)
            wn.WriteElementString("L1", hs.L1)
            wn.WriteElementString("L2", hs.L2)
            wn.WriteEndElement()
        End Sub

    End Class


End Module
