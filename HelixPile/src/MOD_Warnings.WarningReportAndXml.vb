' Adds report text and XML persistence to the Warning class. GenerateReportString builds a
' readable multi-line summary of one warning, in Italian when LangNumber is 1 and in English
' otherwise. WriteXMLlist wraps a list of warnings in one named element and calls WriteToXML for
' each, while ReadXMLlist clears the target list and rebuilds it through ReadXML on each "Warning"
' child. Option Strict Off lets non-string fields pass to WriteElementString and take InnerText
' back through implicit conversion.
Option Strict Off
Option Explicit On

Imports System.Xml

Partial Module MOD_Warnings

    Partial Public Class Warning

        ''' <summary>
        ''' iWar is only printed as the warning's number. A negative StageNo reads as all stages,
        ''' and a negative WLindex reads as all walls. WLindex 0 is the left wall and 1 the right;
        ''' any value above 1 adds no wall text. For example, iWar=3, Vital True, StageNo 2 and
        ''' WLindex 1 give "Warning number: 3, warning is critical." and then "Applies to stage
        ''' number 2, right wall.".
        ''' </summary>
        Public Function GenerateReportString(ByRef iWar As Integer) As String
            Dim myS As String = ""
            If LangNumber <> 1 Then
                myS &= "Warning number: " & iWar
                If Vital Then
                    myS &= ", warning is critical." & vbCrLf
                Else
                    myS &= ", warning is general recommendation." & vbCrLf
                End If
                myS &= "Applies to "
                If StageNo >= 0 Then myS &= "stage number " & StageNo
                If StageNo < 0 Then myS &= "all stages"
                If WLindex >= 0 Then
                    If WLindex = 0 Then myS &= ",  left wall."
                    If WLindex = 1 Then myS &= ", right wall."
                Else
                    myS &= ", all walls."
                End If
                myS &= vbCrLf

                myS &= "Description: " & Description & vbCrLf
                myS &= "Current value= " & Value & vbCrLf
                myS &= "Recommended value " & ValueRec & vbCrLf
                myS &= "Suggested action: " & Recommend & vbCrLf
                ' The item index line is added only when Index is zero or more.
                If Index >= 0 Then
                    myS &= "Applies to item index " & Index & vbCrLf
                End If
                ' The English text ends with an extra blank line, which separates warnings when
                ' reports are joined; the Italian branch adds none.
                myS &= vbCrLf

            Else 'italian
                myS &= "Avviso numero: " & iWar
                If Vital Then
                    myS &= ", l’avviso è critico." & vbCrLf
                Else
                    myS &= ", l’avviso è una raccomandazione generale." & vbCrLf
                End If
                myS &= "Relativo "
                If StageNo >= 0 Then myS &= "alla fase nr. " & StageNo
                If StageNo < 0 Then myS &= "a tutte le fasi "
                If WLindex >= 0 Then
                    If WLindex = 0 Then myS &= ", paratia sinistra."
                    If WLindex = 1 Then myS &= ", paratia destra."
                Else
                    myS &= ", entrambe le paratie."
                End If
                myS &= vbCrLf

                myS &= "Descrizione: " & Description & vbCrLf
                myS &= "Valore attuale = " & Value & vbCrLf
                myS &= "Valore raccomandato " & ValueRec & vbCrLf
                myS &= "Azione consigliata: " & Recommend & vbCrLf
                If Index >= 0 Then
                    myS &= "Relativo all’oggetto di indice " & Index & vbCrLf
                End If
            End If


            Return myS
        End Function

        ''' <summary>
        ''' Writes one element named GENNAME with ID="List", holding one "Warning" element per list
        ''' entry in list order.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of Warning), ByRef GENNAME As String)

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")
            ' Starts at -1 so the first warning gets ID 0; a list of three writes IDs "0", "1" and
            ' "2". An empty list writes only the empty wrapper element.
            Dim i As Integer = -1
            For Each myP As Warning In L
                i = i + 1
                myP.WriteToXML(w, i)
            Next
            w.WriteEndElement()

        End Sub

        ''' <summary>
        ''' wn is expected to be the wrapper's child nodes. The list is cleared first, so its old
        ''' contents never mix with what is read, and an empty node list leaves it empty.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of Warning))
            L.Clear()
            For Each wnn As XmlNode In wn
                ' Child nodes with any other name, including whitespace or comment nodes, are
                ' skipped.
                Select Case wnn.LocalName
                    Case "Warning"
                        Dim myW As New Warning
                        myW.ReadXML(wnn.ChildNodes)
                        L.Add(myW)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes each field as a child element named after the field, and the element names must
        ''' match the cases in ReadXML for a round trip to work.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("Warning")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("BaseID", BaseID)
            w.WriteElementString("Type", Type)
            w.WriteElementString("Name", Name)
            w.WriteElementString("Subject", Subject)
            w.WriteElementString("SubjectType", SubjectType)
            w.WriteElementString("AnalysisType", AnalysisType)
            w.WriteElementString("Description", Description)
            w.WriteElementString("Recommend", Recommend)
            w.WriteElementString("ActionDirection", ActionDirection)
            w.WriteElementString("MyU", MyU)
            w.WriteElementString("ValueRec", ValueRec)
            w.WriteElementString("UnitType", UnitType)
            w.WriteElementString("Comparison", Comparison)
            w.WriteElementString("ActionLauches", ActionDirection)
            w.WriteElementString("DSindex", DSindex)
            w.WriteElementString("WLindex", WLindex)
            w.WriteElementString("Index", Index)
            w.WriteElementString("StageNo", StageNo)
            w.WriteElementString("Value", Value)
            w.WriteElementString("Critical", Critical)
            w.WriteElementString("Vital", Vital)
            w.WriteElementString("IsResolved", IsResolved)
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Any field with no matching child element keeps its current value, which for warnings
        ''' from ReadXMLlist is the value set by New. The ID attribute is not read back. Elements
        ''' with unknown names are ignored.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)

            For Each w As XmlNode In wn
                Select Case w.LocalName
                    Case "BaseID"
                        BaseID = w.InnerText
                    Case "Type"
                        Type = w.InnerText
                    Case "Name"
                        Name = w.InnerText
                    Case "Subject"
                        Subject = w.InnerText
                    Case "SubjectType"
                        SubjectType = w.InnerText
                    Case "AnalysisType"
                        AnalysisType = w.InnerText
                    Case "Description"
                        Description = w.InnerText
                    Case "Recommend"
                        Recommend = w.InnerText
                    Case "ActionDirection"
                        ActionDirection = w.InnerText
                    Case "MyU"
                        MyU = w.InnerText
                    Case "ValueRec"
                        ValueRec = w.InnerText
                    Case "UnitType"
                        UnitType = w.InnerText
                    Case "Comparison"
                        Comparison = w.InnerText
                    ' Both "ActionDirection" and "ActionLauches" set ActionDirection, so the one
                    ' that comes later in the document wins.
                    Case "ActionLauches"
                        ActionDirection = w.InnerText
                    Case "DSindex"
                        ' From here on, InnerText is converted to each field's type on assignment,
                        ' so text that cannot be converted raises an error at run time.
                        DSindex = w.InnerText
                    Case "WLindex"
                        WLindex = w.InnerText
                    Case "Index"
                        Index = w.InnerText
                    Case "StageNo"
                        StageNo = w.InnerText
                    Case "Value"
                        Value = w.InnerText
                    Case "Critical"
                        Critical = w.InnerText
                    Case "Vital"
                        Vital = w.InnerText
                    Case "IsResolved"
                        IsResolved = w.InnerText
                End Select
            Next

        End Sub

    End Class

End Module
