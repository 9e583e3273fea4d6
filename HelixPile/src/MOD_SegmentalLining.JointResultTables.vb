' Turns lists of segmental-lining joint results into string tables for display and saves and
' restores those results as XML. The three shared table builders each take the project settings,
' which supply unit labels, rounding digits and the unit system, plus a list of ring results. The
' first builder gives one row per ring. The two gasket builders give one column per gasket result
' across all rings. On the XML side, WriteXMLlist and ReadXMLlist wrap the per-object WriteToXML
' and ReadXML, and the element names written must match the Select Case labels read back.
Imports System.Xml

Partial Module MOD_SegmentalLining
    Partial Class SegmentalJointResultHolder

#Region "TABLE"
        ''' <summary>
        ''' Builds a ring-by-column table: row 0 holds parameter names, row 1 holds unit labels, and
        ''' each following row holds one ring. Column 0 is the label column and columns 1 to 14 are
        ''' the values. Forces and stresses are rounded to RoundF+1 digits, areas to RoundA, moments
        ''' to RoundF, and ratios and factors of safety to 3.
        ''' </summary>
        Public Shared Function GenerateResultsTable(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef L As List(Of SegmentalJointResultHolder)) As String(,)
            ' VB upper bounds are inclusive, so this gives L.Count+2 rows (two header rows plus
            ' one per ring) and 15 columns. For example, three rings give rows 0 to 4. An empty L
            ' returns only the two header rows.
            Dim ResultsTable(L.Count + 1, 14) As String
            ResultsTable(0, 0) = "Parameter"
            ResultsTable(1, 0) = "Units"



            ResultsTable(0, 1) = "Joint " & GREEK_Sigma & ".max"
            ResultsTable(1, 1) = "(" & MyI.UnitFy & ")"


            ResultsTable(0, 2) = "TBM Contact resistance"
            ResultsTable(1, 2) = "(" & MyI.UnitF & ")"

            ResultsTable(0, 3) = "TBM Contact stress"
            ResultsTable(1, 3) = "(" & MyI.UnitFy & ")"

            ResultsTable(0, 4) = "RAT TBM Contact Press"
            ResultsTable(1, 4) = "-"

            ResultsTable(0, 5) = "Bursting force vertical"
            ResultsTable(1, 5) = "(" & MyI.UnitF & ")"
            ResultsTable(0, 6) = "Bursting force circumferencial"
            ResultsTable(1, 6) = "(" & MyI.UnitF & ")"
            ResultsTable(0, 7) = "As.min burst.v"
            ResultsTable(1, 7) = "(" & MyI.UnitA & ")"
            ResultsTable(0, 8) = "As.min burst.c"
            ResultsTable(1, 8) = "(" & MyI.UnitA & ")"


            ResultsTable(0, 9) = "Factored edge shear due to axial t.uMax"
            ResultsTable(1, 9) = "(" & MyI.UnitFy & ")"

            ResultsTable(0, 10) = "Factored edge shear strength " & GREEK_PHI & "vc"
            ResultsTable(1, 10) = "(" & MyI.UnitFy & ")"

            ResultsTable(0, 11) = "TBM Friction Torsion Resistance MTmax "
            ResultsTable(1, 11) = "(" & MyI.UnitM & ")"

            ResultsTable(0, 12) = "FS.torsion MTmax/MTBM "
            ResultsTable(1, 12) = " "

            ResultsTable(0, 13) = "TBM ring concrete torsion Resistance MTmax.Vc "
            ResultsTable(1, 13) = "(" & MyI.UnitM & ")"

            ResultsTable(0, 14) = "FS.torsion MTmax.Vc/MTBM "
            ResultsTable(1, 14) = " "

            ' i starts at 1 and is incremented before each write, so the first ring lands in row
            ' 2, after the header and unit rows.
            Dim i As Integer = 1
            For Each itm0 In L
                i += 1

                ' Labels are one-based: the ring in row 2 is shown as "Ring 1".
                ResultsTable(i, 0) = "Ring " & (i - 1)
                ' Math.Round returns a Double, which is stored into the String array by implicit
                ' conversion, so each cell holds the number's default text form.
                ResultsTable(i, 1) = Math.Round(itm0.ReturnMaxJointStress, MyI.RoundF + 1)
                ResultsTable(i, 2) = Math.Round(itm0.ContactResistance, MyI.RoundF + 1)
                ResultsTable(i, 3) = Math.Round(itm0.ContactTBMstress, MyI.RoundF + 1)
                ResultsTable(i, 4) = Math.Round(itm0.RAT_ContactStress, 3)


                ResultsTable(i, 5) = Math.Round(itm0.BurstForceVertical, MyI.RoundF + 1)
                ResultsTable(i, 6) = Math.Round(itm0.BurstForceCircumferencial, MyI.RoundF + 1)
                ResultsTable(i, 7) = Math.Round(itm0.MinReinfBurstingLong, MyI.RoundA)
                ResultsTable(i, 8) = Math.Round(itm0.MinReinfBurstingRadial, MyI.RoundA)
                ResultsTable(i, 9) = Math.Round(itm0.EdgeShearStressMax, MyI.RoundF + 1)
                ResultsTable(i, 10) = Math.Round(itm0.HoopEdgeConcreteShearStrength, MyI.RoundF + 1)
                ResultsTable(i, 11) = Math.Round(itm0.MTmax, MyI.RoundF)
                ResultsTable(i, 12) = Math.Round(itm0.FSTorsion_Friction, 3)
                ResultsTable(i, 13) = Math.Round(itm0.MTmaxVc, MyI.RoundF)
                ResultsTable(i, 14) = Math.Round(itm0.FSTorsion_ConcreteShear, 3)
            Next
            Return ResultsTable
        End Function
        ''' <summary>
        ''' Builds a table transposed against GenerateResultsTable: rows 0 to 10 are fields, column
        ''' 0 holds their headers, and columns 1 to NTOT hold one gasket result each, taken ring by
        ''' ring in list order.
        ''' </summary>
        Public Shared Function GenerateGasketResultsTable(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef L As List(Of SegmentalJointResultHolder)) As String(,)
            ' Counts gasket results over every ring first, because the array needs its final
            ' column count before filling.
            Dim NTOT As Integer = 0
            For Each itm0 In L
                NTOT += itm0.GasketResults.Count
            Next
            ' When no ring has gasket results, the function returns Nothing rather than a
            ' header-only table, so callers must handle Nothing.
            If NTOT = 0 Then Return Nothing

            ' Rows 0 to 10 by columns 0 to NTOT: the extra column 0 holds the headers, so three
            ' gasket results give four columns.
            Dim ResultTable(10, NTOT) As String

            ' p is the column cursor and starts at the header column. nd is the digit count for
            ' lengths such as offset, gap and relaxed deformation.
            Dim p As Integer = 0, nd As Integer = 3

            ' Only the length label depends on the unit system. Force and length units come from
            ' the project settings.
            Dim unitsL As String = "(mm)"
            If MyI.UnitSystem = ENUM_UNIT_SYSTEM.ENGLISH Then
                unitsL = "(in)"
            End If

            ResultTable(0, p) = "Ring No."
            ResultTable(1, p) = "Offset " & unitsL
            ResultTable(2, p) = "Gap " & unitsL
            ResultTable(3, p) = "Water tightness (bar)"
            ResultTable(4, p) = "Required F0 (" & MyI.UnitF & "/" & MyI.UnitL & ")"
            ResultTable(5, p) = "Bolt Tension (" & MyI.UnitF & ")"
            ResultTable(6, p) = "Bolt Shear (" & MyI.UnitF & ")"
            ResultTable(7, p) = "Relaxed tension (" & MyI.UnitF & ")"
            ResultTable(8, p) = "Relaxed deformation " & unitsL
            ResultTable(9, p) = "Bursting Fo.max (" & MyI.UnitF & "/" & MyI.UnitL & ")"
            ResultTable(10, p) = "RAT.bursting"

            ' i is the ring's position in L and starts at -1 so the first ring becomes 0. Ring
            ' numbers here are zero-based, unlike the "Ring n" labels of the joint table.
            Dim i As Integer = -1

            For Each itm0 In L
                i += 1
                For Each itm1 In itm0.GasketResults
                    p += 1
                    ResultTable(0, p) = i
                    ResultTable(1, p) = Math.Round(itm1.offset, nd)
                    ResultTable(2, p) = Math.Round(itm1.gap, nd)
                    ResultTable(3, p) = Math.Round(itm1.MaxPressure, 3)
                    ResultTable(4, p) = Math.Round(itm1.F0, MyI.RoundF + 1)
                    ResultTable(5, p) = Math.Round(itm1.BoltTension, MyI.RoundF + 1)
                    ResultTable(6, p) = Math.Round(itm1.BoltShear, MyI.RoundF + 1)
                    ResultTable(7, p) = Math.Round(itm1.Frelax, MyI.RoundF + 1)
                    ResultTable(8, p) = Math.Round(itm1.dxRelax, nd)
                    ' Both bursting cells default to "N/A" and are overwritten only when a
                    ' qualifying burst result is found below.
                    ResultTable(9, p) = "N/A"
                    ResultTable(10, p) = "N/A"
                    Dim FoMax As Double = 0
                    ' RATmax starts below any accepted value. Because only a positive RAT_vc is
                    ' accepted, RATmax stays at -1 whenever no burst result qualifies.
                    Dim RATmax As Double = -1


                    For Each itm2 In itm1.BurstRes
                        ' Keeps the burst result with the largest positive RAT_vc and takes its zB
                        ' as the reported Fo.max. The comparison is strict, so on ties the first
                        ' one wins. For example, RAT_vc values 0.4, 0.9 and 0.9 select the second
                        ' result. Values that are all 0 or negative select nothing.
                        If itm2.RAT_vc > RATmax And itm2.RAT_vc > 0 Then
                            FoMax = itm2.zB
                            RATmax = itm2.RAT_vc
                        End If

                    Next
                    ' A qualifying entry always has RATmax above 0, so this is true only when the
                    ' loop found one. Otherwise the "N/A" text remains.
                    If RATmax >= 0 Then
                        ResultTable(9, p) = Math.Round(FoMax, MyI.RoundF + 1)
                        ResultTable(10, p) = Math.Round(RATmax, 3)

                    End If

                Next
            Next

            Return ResultTable
        End Function
        ''' <summary>
        ''' Uses the same transposed layout and Nothing-on-empty rule as GenerateGasketResultsTable,
        ''' with six field rows for bolt serviceability checks per gasket result. The ring numbers
        ''' are again the zero-based positions in L.
        ''' </summary>
        Public Shared Function GenerateGasketBoltResultsTable(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef L As List(Of SegmentalJointResultHolder)) As String(,)
            Dim NTOT As Integer = 0
            For Each itm0 In L
                NTOT += itm0.GasketResults.Count
            Next
            If NTOT = 0 Then Return Nothing

            ' Rows 0 to 5 are the fields, column 0 holds the headers, and columns 1 to NTOT hold
            ' the gasket entries.
            Dim ResultTable(5, NTOT) As String

            Dim p As Integer = 0
            Dim uS = MyI.UnitSystem

            ResultTable(0, p) = "Ring No."
            ResultTable(1, p) = "Bolt Tension SLS (" & MyI.UnitF & ")"
            ResultTable(2, p) = "Bolt Shear SLS (" & MyI.UnitF & ")"
            ResultTable(3, p) = "Bolt strength T.des (" & MyI.UnitF & ")"
            ResultTable(4, p) = "Load Factor"
            ResultTable(5, p) = "Stress check"


            Dim i As Integer = -1

            For Each itm0 In L
                i += 1
                For Each itm1 In itm0.GasketResults
                    p += 1
                    ResultTable(0, p) = i


                    ResultTable(1, p) = Math.Round(itm1.BoltTension, MyI.RoundF + 1)
                    ResultTable(2, p) = Math.Round(itm1.BoltShear, MyI.RoundF + 1)
                    ResultTable(3, p) = Math.Round(itm1.BoltTallow, MyI.RoundF + 1)
                    ResultTable(4, p) = Math.Round(itm1.LF, 3)
                    ResultTable(5, p) = Math.Round(itm1.BoltStressCheck, 3)
                Next
            Next

            Return ResultTable
        End Function
#End Region

        ''' <summary>
        ''' Writes this holder as one element named GENNAME with an ID attribute. Each scalar result
        ''' becomes a child element holding its implicitly converted text. ReadXML depends on these
        ''' exact child names, so renaming one here without changing its Case label there loses that
        ''' value on reload.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByVal GENNAME As String = "SegmentalJointResultHolder")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("RingIndex", RingIndex)
            w.WriteElementString("RingTemplate", RingTemplate)
            w.WriteElementString("ContactResistance", ContactResistance)
            w.WriteElementString("ContactTBMstress", ContactTBMstress)
            w.WriteElementString("RAT_ContactStress", RAT_ContactStress)
            w.WriteElementString("BurstForceVertical", BurstForceVertical)
            w.WriteElementString("BurstForceCircumferencial", BurstForceCircumferencial)
            w.WriteElementString("MinReinfBurstingLong", MinReinfBurstingLong)
            w.WriteElementString("MinReinfBurstingRadial", MinReinfBurstingRadial)
            w.WriteElementString("EdgeShearStressMax", EdgeShearStressMax)
            w.WriteElementString("HoopEdgeConcreteShearStrength", HoopEdgeConcreteShearStrength)
            w.WriteElementString("MTmax", MTmax)
            w.WriteElementString("FSTorsion_Friction", FSTorsion_Friction)
            w.WriteElementString("FSTorsion_ConcreteShear", FSTorsion_ConcreteShear)
            w.WriteElementString("MTmaxVc", MTmaxVc)
            ' Nested lists are written only when non-empty. On reading, an absent element simply
            ' leaves the list as it was.
            If L.Count > 0 Then Call SegmentalJointResults.WriteXMLlist(w, L, "L", "L")
            If GasketResults.Count > 0 Then Call TunnelGasketResults.WriteXMLlist(w, GasketResults, "List", "GasketResults")
            If ErectionBoltResults.Count > 0 Then Call TunnelTopPanelHangingBoltResults.WriteXMLlist(w, ErectionBoltResults, "List", "ErectionBoltResults")
            ' The equation record is written last. ReadXML restores it from the child element it
            ' matches as "MyXML".
            Call MyXML.SaveToXML(w, "Equations", "MyXML")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' wn is the set of child nodes of one holder element. Each node is dispatched by its local
        ''' name, and unrecognised names are ignored. A field whose element is absent keeps its
        ''' current value. Text is assigned to the typed fields by implicit conversion.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xmlLoc As XmlNode In wn
                Dim var = xmlLoc.LocalName
                Select Case var
                    Case "RingIndex"
                        RingIndex = xmlLoc.InnerText
                    Case "RingTemplate"
                        RingTemplate = xmlLoc.InnerText
                    Case "ContactResistance"
                        ContactResistance = xmlLoc.InnerText
                    Case "ContactTBMstress"
                        ContactTBMstress = xmlLoc.InnerText
                    Case "RAT_ContactStress"
                        RAT_ContactStress = xmlLoc.InnerText
                    Case "BurstForceVertical"
                        BurstForceVertical = xmlLoc.InnerText
                    Case "BurstForceCircumferencial"
                        BurstForceCircumferencial = xmlLoc.InnerText
                    Case "MinReinfBurstingLong"
                        MinReinfBurstingLong = xmlLoc.InnerText
                    Case "MinReinfBurstingRadial"
                        MinReinfBurstingRadial = xmlLoc.InnerText
                    Case "EdgeShearStressMax"
                        EdgeShearStressMax = xmlLoc.InnerText
                    Case "HoopEdgeConcreteShearStrength"
                        HoopEdgeConcreteShearStrength = xmlLoc.InnerText
                    Case "MTmax"
                        MTmax = xmlLoc.InnerText
                    Case "FSTorsion_Friction"
                        FSTorsion_Friction = xmlLoc.InnerText
                    Case "FSTorsion_ConcreteShear"
                        FSTorsion_ConcreteShear = xmlLoc.InnerText
                    Case "MTmaxVc"
                        MTmaxVc = xmlLoc.InnerText
                    ' Nested lists are appended to rather than replaced, so reading into an object
                    ' that already holds results adds to them.
                    Case "L"
                        ' SegmentalJointResults.ReadXMLlist turns only children named
                        ' "SegmentalJointResults" into entries.
                        Call SegmentalJointResults.ReadXMLlist(xmlLoc.ChildNodes, L)
                    Case "GasketResults"
                        Call TunnelGasketResults.ReadXMLlist(xmlLoc.ChildNodes, GasketResults)
                    Case "ErectionBoltResults"
                        Call TunnelTopPanelHangingBoltResults.ReadXMLlist(xmlLoc.ChildNodes, ErectionBoltResults)
                    Case "MyXML"
                        Call MyXML.ReadXML(xmlLoc.ChildNodes)
                End Select
            Next

        End Sub
        ''' <summary>
        ''' Writes a wrapper element and then each holder in list order. Each holder uses the
        ''' default element name that ReadXMLlist looks for.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of SegmentalJointResultHolder), ByRef ID As String, Optional ByRef GENNAME As String = "SegmentalJointResultHolderList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim i As Integer = -1
            For Each ITM0 In L
                i += 1
                ' The zero-based position is passed as the item's ID and converted to text.
                ' ReadXMLlist does not read it back and relies on document order instead.
                ITM0.WriteToXML(w, i)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Rebuilds holders in document order and appends each one to L without clearing it.
        ''' Children with any other name are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of SegmentalJointResultHolder))
            For Each xmlLoc As XmlNode In wn
                Dim var = xmlLoc.LocalName
                Select Case var
                    Case "SegmentalJointResultHolder"
                        Dim curData As New SegmentalJointResultHolder
                        curData.ReadXML(xmlLoc.ChildNodes)
                        L.Add(curData)
                End Select
            Next

        End Sub

    End Class
    Partial Class SegmentalJointResults
        ''' <summary>
        ''' Per-joint results for a SegmentalJointResultHolder, stored in its L list and saved and
        ''' read through the shared list helpers below.
        ''' </summary>
        Public THETA As Double
        Public SegmentStartIndex As Integer
        Public SegmentEndIndex As Integer
        Public NodeRef As New Node3D
        Public RT As New MOD_RT_Line.RT_Line 'THIS IS A BRANCHOF THE MAINRT OF THE TUNNEL, WHICH CONTAINS THE VALUE OF THE RT STRESS INTERPOLATED ALONG THE JOINT FROM THE INTERCEPTING RT LINES
        ''' <summary>
        ''' Starts at -1 until a node index is assigned.
        ''' </summary>
        Public iNODE As Integer = -1
        Public tEffective As Double
        Public P As New List(Of Double)
        Public M As New List(Of Double) 'plastive block moment (it does not include the moment due to the normal load when the plastic block does not agree with the joint centerline (which are the insertion point of the normal load
        Public THETArot As New List(Of Double)
        Public StressBlockDC As New List(Of Double)
        Public edgeShearStress As New List(Of Double)
        Public edgeShearStrength As New List(Of Double)
        Public zFactor As Double = 0
        Public MyXML As New MOD_XmlResults.MyXML_Result()


        ''' <summary>
        ''' Same wrapper pattern as the holder list: items are written in list order, and each ID is
        ''' its zero-based position.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of SegmentalJointResults), ByRef ID As String, Optional ByRef GENNAME As String = "SegmentalJointResultsList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim i As Integer = -1
            For Each ITM0 In L
                i += 1
                ITM0.WriteToXML(w, i)
            Next

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Creates one SegmentalJointResults for each child element with that exact name, reads its
        ''' children, and appends it to L in document order.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of SegmentalJointResults))
            For Each xmlLoc As XmlNode In wn
                Dim var = xmlLoc.LocalName
                Select Case var
                    Case "SegmentalJointResults"
                        Dim curData As New SegmentalJointResults
                        curData.ReadXML(xmlLoc.ChildNodes)
                        L.Add(curData)
                End Select
            Next

        End Sub

    End Class
End Module
