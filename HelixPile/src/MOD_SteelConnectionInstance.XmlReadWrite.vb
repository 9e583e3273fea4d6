' Saves a steel connection instance's inputs and design results to XML, reads them back, and
' builds a text table of weld checks. ReadXML restores inputs by matching each child element's
' name. The result methods write one list element holding one results element per instance, each
' with scalar check maxima and any deep result records. Reading results matches elements to
' instances by position, not by the written ID, so the target list must already hold the instances
' in the order they were written. PrepareWeldResultTable combines instance fields with one deep
' result record passed in to build display strings.
Partial Module MOD_SteelConnectionInstance


    Partial Public Class SteelConnectionInstance

        ''' <summary>
        ''' Elements with unknown names are skipped. Each value is converted with CInt, CDbl or
        ''' CBool, so text that cannot convert raises an exception and stops the read at that
        ''' element.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)
            For Each N As Xml.XmlNode In wl
                Select Case N.LocalName
                    Case "NAME" : NAME = N.InnerText
                    Case "SECTION_TAG" : SECTION_TAG = N.InnerText
                    Case "WeldDesignation" : WeldDesignation = CInt(N.InnerText)
                    Case "STRUT_TAG" : STRUT_TAG = N.InnerText
                    Case "STRUT_TAG_TYPE" : STRUT_TAG_TYPE = CInt(N.InnerText)
                    Case "WALER_TAG" : WALER_TAG = N.InnerText

                    Case "Z" : Z = CDbl(N.InnerText)
                    Case "WebsAreNormal" : WebsAreNormal = CBool(N.InnerText)
                    Case "StiffenerWeld" : StiffenerWeld = CDbl(N.InnerText)
                    Case "BaseWeld" : BaseWeld = CDbl(N.InnerText)

                    Case "BasePlateWeld" : BasePlateWeld = CDbl(N.InnerText)
                    Case "AngHOR" : AngHOR = CDbl(N.InnerText)
                    Case "AngVER" : AngVER = CDbl(N.InnerText)
                    ' Collection elements pass their child nodes to the matching ReadList, which
                    ' fills the instance's existing list.
                    Case "BasePlateWelds" : Weld.ReadList(N.ChildNodes, BasePlateWelds)

                    Case "StrutWelds" : Weld.ReadList(N.ChildNodes, StrutWelds)
                    Case "Stiffeners" : SteelStiffener.ReadList(N.ChildNodes, Stiffeners)

                    Case "ConnectionBeamType" : ConnectionBeamType = CInt(N.InnerText)
                    ' Unlike the collection cases, the beam reader receives the element itself
                    ' rather than its child nodes.
                    Case "SteelBeamSection" : ReadSteelBeamFromXML(ConnectorBeam, N)
                    Case "ConnectorWeld" : ConnectorWeld = CDbl(N.InnerText)
                    Case "ConnectorWelds" : Weld.ReadList(N.ChildNodes, ConnectorWelds)
                    Case "Stub_L" : Stub_L = CDbl(N.InnerText)
                    Case "Stub_C" : Stub_C = CDbl(N.InnerText)
                    Case "CoverPlateTag" : CoverPlateTag = N.InnerText
                    Case "ConsiderMoment" : ConsiderMoment = CBool(N.InnerText)
                End Select
            Next
        End Sub
        Public Shared Sub WriteXMLresultList(ByRef w As Xml.XmlWriter, ByRef L As List(Of SteelConnectionInstance), Optional ByRef GENNAME As String = "SteelConnectionResults")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")
            ' The counter starts at -1 so the first instance is written with ID 0, the next with
            ' 1, and so on.
            Dim CNT As Integer = -1
            For Each I As SteelConnectionInstance In L
                CNT += 1
                I.WriteXMLresults(w, CNT, "SteelConnectionInstanceResults")
            Next
            w.WriteEndElement()
        End Sub
        Public Shared Sub ReadXMLresultList(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of SteelConnectionInstance))
            Dim cnt As Integer = -1
            ' LCCNT is the last valid index in L. With two instances and three results elements,
            ' the third element is ignored. With fewer elements than instances, the remaining
            ' instances keep their current results.
            Dim LCCNT As Integer = L.Count - 1
            For Each N As Xml.XmlNode In wn
                Select Case N.LocalName
                    Case "SteelConnectionInstanceResults"
                        cnt += 1
                        ' Each instance receives the child nodes of its results element, which are
                        ' then parsed by ReadXMLresults.
                        If cnt <= LCCNT Then L(cnt).ReadXMLresults(N.ChildNodes)
                End Select
            Next
        End Sub
        Public Sub WriteXMLresults(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "SteelConnectionInstanceResults")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("StiffenersRequired", StiffenersRequired)
            w.WriteElementString("WeldStressMax", WeldStressMax)
            w.WriteElementString("WeldStressRatioMax", WeldStressRatioMax)
            w.WriteElementString("StiffenerCheckMax", StiffenerCheckMax)
            w.WriteElementString("StiffenersOK", StiffenersOK)
            w.WriteElementString("ConnectorWeldStressCheckMax", ConnectorWeldStressCheckMax)
            w.WriteElementString("ConnectorAxialShearStressCheckMax", ConnectorAxialShearStressCheckMax)
            w.WriteElementString("ConnectorAxialMemberStressCheckMax", ConnectorAxialMemberStressCheckMax)

            ' When RES is Nothing, only the scalar maxima are written and no deep records appear.
            If RES IsNot Nothing Then
                Dim CNT As Integer = -1
                ' Deep records get positional IDs 0, 1, 2, matching the scheme used for the outer
                ' list.
                For Each R As SteelConnectionDeepResults In RES
                    CNT += 1
                    R.WriteToXML(w, CNT, "SteelConnectionDeepResults")
                Next
            End If
            w.WriteEndElement()
        End Sub
        Public Sub ReadXMLresults(ByRef wn As Xml.XmlNodeList)
            For Each N As Xml.XmlNode In wn
                Select Case N.LocalName
                    Case "StiffenersRequired" : StiffenersRequired = CBool(N.InnerText)
                    Case "WeldStressMax" : WeldStressMax = CDbl(N.InnerText)
                    Case "WeldStressRatioMax" : WeldStressRatioMax = CDbl(N.InnerText)
                    Case "StiffenerCheckMax" : StiffenerCheckMax = CDbl(N.InnerText)
                    Case "StiffenersOK" : StiffenersOK = CBool(N.InnerText)
                    Case "ConnectorWeldStressCheckMax" : ConnectorWeldStressCheckMax = CDbl(N.InnerText)
                    Case "ConnectorAxialShearStressCheckMax" : ConnectorAxialShearStressCheckMax = CDbl(N.InnerText)
                    Case "ConnectorAxialMemberStressCheckMax" : ConnectorAxialMemberStressCheckMax = CDbl(N.InnerText)
                    ' Each deep record is appended, so any entries already in RES stay ahead of
                    ' the ones read here. RES must exist before this runs.
                    Case "SteelConnectionDeepResults"
                        Dim R As New SteelConnectionDeepResults
                        R.ReadXML(N.ChildNodes)
                        RES.Add(R)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Builds a grid where the first index picks the column: label, units, value, max
        ''' permitted, min required. The second index picks the row. The array is 5 by (5 + Ncols).
        ''' Without base plate welds it holds a header row plus four rows; with them it holds two
        ''' more rows, for 5 by 7.
        ''' </summary>
        Public Function PrepareWeldResultTable(ByRef MyI As ProjectInformation, ByRef RS As SteelConnectionDeepResults) As String(,)
            Dim Ncols As Integer = 0
            If BasePlateWelds.Count > 0 Then Ncols = 2

            Dim OR1(,) As String = New String(4, 4 + Ncols) {}

            ' CCnt starts at 0, so the header fills row 0 and every later block increments it
            ' before writing.
            Dim CCnt As Integer
            OR1(0, CCnt) = " "
            OR1(1, CCnt) = "Units"
            OR1(2, CCnt) = "Value"
            OR1(3, CCnt) = "Max. Permitted"
            OR1(4, CCnt) = "Min. Required"


            CCnt = CCnt + 1
            OR1(0, CCnt) = "Weld size"
            OR1(1, CCnt) = "(" & MyI.UnitD & ")"
            ' The rounded numbers are stored as strings. Weld sizes use one more decimal than the
            ' project's length rounding.
            OR1(2, CCnt) = Math.Round(BaseWeld, MyI.RoundDX + 1)
            OR1(3, CCnt) = "N/A"
            OR1(4, CCnt) = Math.Round(RS.RES.TweldsMin, MyI.RoundDX + 1)

            CCnt = CCnt + 1
            OR1(0, CCnt) = "Stress at welds"
            OR1(1, CCnt) = "(" & MyI.UnitFy & ")"
            OR1(2, CCnt) = Math.Round(RS.RES.WeldsStress, MyI.RoundF + 2)
            OR1(3, CCnt) = Math.Round(RS.RES.WeldsStressMax, MyI.RoundF + 2)
            OR1(4, CCnt) = "N/A"

            CCnt = CCnt + 1
            OR1(0, CCnt) = "Sxx.Welds"
            OR1(1, CCnt) = MyI.UnitSxx
            OR1(2, CCnt) = Math.Round(RS.RES.Sxwelds, MyI.RoundSX)
            ' Section modulus rows carry no limits, so both limit columns are left blank.
            OR1(3, CCnt) = " "
            OR1(4, CCnt) = " "

            CCnt = CCnt + 1
            OR1(0, CCnt) = "Syy.Welds"
            OR1(1, CCnt) = MyI.UnitSxx
            OR1(2, CCnt) = Math.Round(RS.RES.Sywelds, MyI.RoundSX)
            OR1(3, CCnt) = " "
            OR1(4, CCnt) = " "
            If BasePlateWelds.Count > 0 Then
                CCnt = CCnt + 1
                OR1(0, CCnt) = "PL-Weld size"
                OR1(1, CCnt) = "(" & MyI.UnitD & ")"
                OR1(2, CCnt) = Math.Round(BasePlateWeld, MyI.RoundDX + 1)
                OR1(3, CCnt) = "N/A"
                ' The minimum required plate weld is the current size times the worst ratio. For
                ' example, a 0.25 weld with a ratio of 1.2 shows 0.3.
                OR1(4, CCnt) = Math.Round(BasePlateWeld * BaseWeldRatioMax, MyI.RoundDX + 1)

                CCnt = CCnt + 1
                OR1(0, CCnt) = "PL-Weld Check"
                OR1(1, CCnt) = " "
                ' The check value is shown with the length rounding plus one, even though it is a
                ' ratio.
                OR1(2, CCnt) = Math.Round(BaseWeldRatioMax, MyI.RoundDX + 1)
                OR1(3, CCnt) = "N/A"
                OR1(4, CCnt) = "N/A"
            End If


            Return OR1

        End Function

    End Class
End Module
