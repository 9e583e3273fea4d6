' Builds, stores and reloads lists of formatted calculation lines held as small markup strings.
' Each MyXML_Result keeps an ordered list of row strings in MyRow. The many Add_ methods each
' assemble one row from caller-supplied symbols, subscripts, exponents, values and a trailing
' note, then append it. The Return_ functions build the same kinds of cell and fraction fragments
' without a row wrapper and return them instead. Rows use c cells holding x text, s subscript and
' e exponent elements, plus f fractions with n and d parts. SaveToXML and ReadXML round-trip MyRow
' through an XmlWriter and an XmlNodeList, and the shared helpers write lists or arrays of
' results, read an array back, or resize a two-dimensional array of them.
Imports System.Xml
Module MOD_XmlResults

    ''' <summary>
    ''' One result block: an ordered collection of row markup strings, the builders that append to
    ''' it, and the XML code that stores and restores it. Instances carry no other state, so two
    ''' results differ only in their MyRow contents.
    ''' </summary>
    Public Class MyXML_Result
        ''' <summary>
        ''' Row markup strings in the order they were added; each Add_ builder appends exactly one
        ''' entry, and Add_Table appends one per non-empty line. The list is created here so
        ''' builders can call Add without a null check. ReadXML also tolerates it being Nothing and
        ''' recreates it on the first row read.
        ''' </summary>
        Public MyRow As New List(Of String)
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Resizes a two-dimensional array of results along its first dimension, keeping the second
        ''' dimension and the existing entries. newFirstDimSize is an upper bound, not a count:
        ''' passing 3 gives indices 0 to 3. Because xmlArray is ByRef, the caller's variable is
        ''' replaced by the new array. Existing objects are carried over by reference, so the old
        ''' and new arrays share them.
        ''' </summary>
        Public Shared Sub RedimPreserveMyXML(ByRef xmlArray(,) As MyXML_Result, newFirstDimSize As Integer)
            Dim myLB0 As Integer
            Dim myLB1 As Integer
            Dim myUb0 As Integer
            Dim myUB1 As Integer

            ' A missing array becomes newFirstDimSize+1 by 1, so 3 gives a 4 by 1 array. This
            ' early exit skips the fill loop below, so those slots stay Nothing instead of holding
            ' new instances.
            If xmlArray Is Nothing Then
                ReDim xmlArray(newFirstDimSize, 0)
                Exit Sub
            End If


            myUb0 = xmlArray.GetUpperBound(0)
            myUB1 = xmlArray.GetUpperBound(1)

            ' The new array keeps the old second-dimension upper bound. For example, an old array
            ' with bounds (1,2) resized to 4 gets bounds (4,2), which is fifteen slots.
            Dim Rtrk(newFirstDimSize, myUB1) As MyXML_Result
            ' Math.Min lets one loop serve both growing and shrinking. Growing from upper bound 1
            ' to 4 copies rows 0 and 1; shrinking from 4 to 1 also copies rows 0 and 1 and drops
            ' rows 2 to 4.
            For i As Integer = 0 To Math.Min(myUb0, newFirstDimSize)
                For j As Integer = 0 To myUB1
                    Rtrk(i, j) = xmlArray(i, j)
                Next
            Next
            ' Every slot still empty after the copy gets a fresh instance, whether it is a new row
            ' or an old slot that held Nothing, so callers can use any element without a null
            ' check. In the (1,2) to (4,2) example, rows 2 to 4 (nine slots) are filled here.
            For i As Integer = 0 To Rtrk.GetUpperBound(0)
                For j As Integer = 0 To Rtrk.GetUpperBound(1)
                    If Rtrk(i, j) Is Nothing Then Rtrk(i, j) = New MyXML_Result
                Next
            Next


            ' Assigning to the ByRef parameter is what hands the resized array back to the caller.
            xmlArray = Rtrk
        End Sub
        ''' <summary>
        ''' Writes one wrapper element named GENNAME with an ID attribute, then one MyXML_Result
        ''' child per list entry in list order. A Nothing list still produces the empty wrapper, so
        ''' a reader always finds the element. A Nothing entry inside the list raises an exception
        ''' at its SaveToXML call.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of MyXML_Result), ByRef ID As String, Optional ByRef GENNAME As String = "MyXML_ResultList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            If L IsNot Nothing Then
                ' Starts at -1 so the first increment gives 0; children get IDs 0, 1, 2 in list
                ' order, converted to text for the ID parameter.
                Dim I As Integer = -1
                For Each e As MyXML_Result In L
                    I += 1
                    ' Each child is written under the fixed name MyXML_Result, whatever GENNAME
                    ' the wrapper uses, because that is the name ReadXMLArray looks for.
                    e.SaveToXML(w, I, "MyXML_Result")
                Next
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Array counterpart of WriteXMLlist that produces identical markup: a GENNAME wrapper with
        ''' an ID attribute, and children named MyXML_Result with IDs 0, 1, 2 in array order. A
        ''' Nothing array yields the empty wrapper. A Nothing element raises an exception when its
        ''' SaveToXML is called.
        ''' </summary>
        Public Shared Sub WriteXMLArray(ByRef w As XmlWriter, ByRef L() As MyXML_Result, ByRef ID As String, Optional ByRef GENNAME As String = "MyXML_ResultList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            If L IsNot Nothing Then
                Dim I As Integer = -1
                For Each e As MyXML_Result In L
                    I += 1
                    e.SaveToXML(w, I, "MyXML_Result")
                Next
            End If
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Rebuilds an array from the child nodes of a list element written by WriteXMLArray or
        ''' WriteXMLlist. Only nodes whose LocalName is MyXML_Result are read; other nodes are
        ''' skipped without using up an index. The stored ID attributes are not read, so element
        ''' order comes from document order.
        ''' </summary>
        Public Shared Sub ReadXMLArray(ByRef wn As XmlNodeList, ByRef L() As MyXML_Result)
            ' Reset first so the result reflects only this node list. If no MyXML_Result node is
            ' found, L stays Nothing rather than becoming an empty array.
            L = Nothing
            Dim I As Integer = -1
            For Each w As XmlNode In wn
                Select Case w.LocalName
                    Case "MyXML_Result"
                        I += 1
                        ' Grows the array by one per matching node while keeping earlier elements,
                        ' so three matches end with upper bound 2.
                        ReDim Preserve L(I)
                        L(I) = New MyXML_Result
                        ' The element's own children hold the MyRow entries, so they are passed
                        ' down to ReadXML.
                        L(I).ReadXML(w.ChildNodes)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Writes this result as one element named GENNAME with an ID attribute and one MyRow child
        ''' per row string, in list order. WriteElementString escapes the row markup, so each row's
        ''' angle brackets and quotes are stored as text, not as nested elements. ReadXML relies on
        ''' this when it takes InnerText.
        ''' </summary>
        Public Sub SaveToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "MyXML_Result")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            ' A Nothing MyRow writes the element with only its ID, which reads back as an empty
            ' list.
            If MyRow IsNot Nothing Then
                For Each s In MyRow
                    w.WriteElementString("MyRow", s)
                Next
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Replaces MyRow with the text of every MyRow child, in document order. Clearing first
        ''' means that reading into an object that already has rows replaces them instead of
        ''' appending. InnerText returns the unescaped text, so each string read equals the one
        ''' SaveToXML wrote.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            If MyRow IsNot Nothing Then MyRow.Clear()
            For Each w As XmlNode In wn
                Select Case w.LocalName
                    Case "MyRow"
                        ' The list is recreated on demand so a result whose MyRow was set to
                        ' Nothing can still be loaded. If no MyRow child exists, the list stays as
                        ' it was after the clear: empty, or Nothing.
                        If MyRow Is Nothing Then MyRow = New System.Collections.Generic.List(Of String)
                        MyRow.Add(w.InnerText)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Appends one cell of the form PARAM_Subscr = PARAM1^exp1 sign2 PARENTHESES2 PARAM2^exp2
        ''' sign3 PARAM3^exp3 PARENTHESES3 ^exp = MyVAL ENDnote. Subscripts and exponents of the
        ''' right-hand terms are written only when non-empty, while the left-hand s element is
        ''' always written. The exp element placed after PARENTHESES3 is what sets this apart from
        ''' the symbolic Add_ThreeParameterMerge.
        ''' </summary>
        Public Sub Add_ThreeParameterMergeExternalPower(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef exp1 As String, ByRef sign2 As String, ByRef PARENTHESES2 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef exp2 As String, ByRef sign3 As String, ByRef PARAM3 As String, ByRef Subscr3 As String, ByRef exp3 As String, ByRef PARENTHESES3 As String, ByRef exp As String, ByRef MyVAL As String, ByRef ENDnote As String)
            ' Every value is inserted verbatim between single quotes. A value containing an
            ' apostrophe therefore ends the v attribute early, which is why Add_Table replaces
            ' apostrophes before building its rows.
            Dim S As String = "<row>" &
                                        "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/>"
            S = S & "<x v='= " & PARAM1 & "'/>"
            If Subscr1 <> "" Then
                S = S & "<s v='" & Subscr1 & "'/>"
            End If
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            ' The spaces inside the attribute separate the terms; with sign2 "+", PARENTHESES2 "("
            ' and PARAM2 "b", this writes the text " +(b ".
            S = S & "<x v=' " & sign2 & PARENTHESES2 & PARAM2 & " '/> "
            If Subscr2 <> "" Then
                S = S & "<s v='" & Subscr2 & "'/>"
            End If
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "<x v=' " & sign3 & PARAM3 & "'/> "
            If Subscr3 <> "" Then
                S = S & "<s v='" & Subscr3 & "'/>"
            End If
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            S = S & "<x v='" & PARENTHESES3 & "'/> "
            If exp <> "" Then S = S & "<e v='" & exp & "'/>"
            ' The final x element always carries "= ", the value, a space and the note, so an
            ' empty ENDnote still leaves a trailing space.
            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c></row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Appends one cell reading PARAM_Subscr = Min(PARAM1_Subscr1, PARAM2_Subscr2)= MyVAL
        ''' ENDnote. The s elements are written even when a subscript is empty, so empty subscripts
        ''' appear as empty s elements. Only PARAM is required; the other parameters default to
        ''' empty text.
        ''' </summary>
        Public Sub Add_TwoParameterMinComma(ByRef PARAM As String, Optional ByRef Subscr As String = "", Optional ByRef PARAM1 As String = "", Optional ByRef Subscr1 As String = "", Optional ByRef PARAM2 As String = "", Optional ByRef Subscr2 As String = "", Optional ByRef MyVAL As String = "", Optional ByRef ENDnote As String = "")
            MyRow.Add("<row>" &
                                        "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/><x v='= Min(" & PARAM1 & "'/><s v='" & Subscr1 & "'/><x v=', " & PARAM2 & "'/><s v='" & Subscr2 & "'/><x v=')= " & MyVAL & " " & ENDnote & "'/></c>" &
                                    "</row>")
        End Sub

        ''' <summary>
        ''' Appends PARAM_Subscr = PARAM1_Subscr1 + PARAM2_Subscr2 = MyVAL ENDnote in one cell, with
        ''' every s element written even when empty. All trailing parameters are optional, so a call
        ''' with fewer than ten arguments binds here rather than to the numeric overload below.
        ''' </summary>
        Public Sub Add_TwoParameterAdd(ByRef PARAM As String, Optional ByRef Subscr As String = "", Optional ByRef PARAM1 As String = "", Optional ByRef Subscr1 As String = "", Optional ByRef PARAM2 As String = "", Optional ByRef Subscr2 As String = "", Optional ByRef MyVAL As String = "", Optional ByRef ENDnote As String = "")
            MyRow.Add("<row>" &
                                         "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/><x v='= " & PARAM1 & "'/><s v='" & Subscr1 & "'/><x v='+ " & PARAM2 & "'/><s v='" & Subscr2 & "'/><x v='= " & MyVAL & " " & ENDnote & "'/></c>" &
                                     "</row>")
        End Sub
        ''' <summary>
        ''' Same symbolic sum as the optional overload, plus a numeric step before the result. With
        ''' VAL1 2.5, VAL2 3 and MyVAL "5.5", the last element reads "= 2.5 + 3= 5.5" followed by a
        ''' space and the note. The Doubles go through VB's default number-to-text conversion, so
        ''' the decimal separator follows the current culture.
        ''' </summary>
        Public Sub Add_TwoParameterAdd(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef MyVAL As String, ByRef ENDnote As String, ByRef VAL1 As Double, ByRef VAL2 As Double)
            MyRow.Add("<row>" &
                                         "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/><x v='= " & PARAM1 & "'/><s v='" & Subscr1 & "'/><x v='+ " & PARAM2 & "'/><s v='" & Subscr2 & "'/><x v='= " & VAL1 & " + " & VAL2 & "= " & MyVAL & " " & ENDnote & "'/></c>" &
                                     "</row>")
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr =, then the fraction PARAM1_Subscr1 over PARAM2_Subscr2 at row
        ''' level with v fixed at 0, then a cell joining SIGN and PARAM3 with Subscr3, then = MyVAL
        ''' ENDnote. SIGN and PARAM3 share one x element, so any space between them must be part of
        ''' SIGN.
        ''' </summary>
        Public Sub Add_TwoParameterFractionMergeOneParameter(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef SIGN As String, ByRef PARAM3 As String, ByRef Subscr3 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            MyRow.Add("<row>" &
                                    "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/><x v='='/></c>" &
                                    "<f v='0'>" &
                                        "<n><x v='" & PARAM1 & "'/><s v='" & Subscr1 & "'/></n>" &
                                        "<d><x v='" & PARAM2 & "'/><s v='" & Subscr2 & "'/></d>" &
                                    "</f>" &
                                    "<c><x v='" & SIGN & PARAM3 & "'/><s v='" & Subscr3 & "'/><x v='= " & MyVAL & " " & ENDnote & "'/></c>" &
                                    "</row>")
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr =, then a fraction with numerator NUM1 SignNum NUM2 and denominator
        ''' DENUM3 SignDenum DENUM4, each term with an optional subscript and exponent, then = MyVAL
        ''' ENDnote. This eighteen-argument overload differs from the sixteen-argument one further
        ''' down only by these two signs, which are glued to the front of each second term.
        ''' </summary>
        Public Sub Add_FractionTwoByTwo(ByRef PARAM As String, ByRef Subscr As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef NUM2 As String, ByRef SubNUM2 As String, ByRef exp2 As String, ByRef DENUM3 As String, ByRef SubDENUM3 As String, ByRef exp3 As String, ByRef DENUM4 As String, ByRef SubDENUM4 As String, ByRef exp4 As String, ByRef MyVAL As String, ByRef ENDnote As String, ByRef SignNum As String, ByRef SignDenum As String)
            Dim S As String = "<row>" &
                                    "<c><x v='" & PARAM & "'/>"
            ' Here the left-hand subscript is written only when non-empty, unlike the single-cell
            ' builders above that always emit it.
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            ' SignNum and NUM2 share one x element, so SignNum "-" with NUM2 "b" writes "-b" with
            ' no space.
            S = S & "<x v='" & SignNum & NUM2 & "'/>"
            If SubNUM2 <> "" Then S = S & "<s v='" & SubNUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "</n>"
            S = S & "<d>"
            S = S & "<x v='" & DENUM3 & "'/>"
            If SubDENUM3 <> "" Then S = S & "<s v='" & SubDENUM3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            S = S & "<x v='" & SignDenum & DENUM4 & "'/>"
            If SubDENUM4 <> "" Then S = S & "<s v='" & SubDENUM4 & "'/>"
            If exp4 <> "" Then S = S & "<e v='" & exp4 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" &
                  "</row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Same fraction as the overload with SignNum and SignDenum, but the lead cell ends with an
        ''' opening bracket and a cell after the fraction closes it and carries OverAllEXP, so that
        ''' exponent follows the whole bracketed fraction. The OverAllEXP element is written even
        ''' when empty, unlike the term exponents.
        ''' </summary>
        Public Sub Add_FractionTwoByTwo(ByRef PARAM As String, ByRef Subscr As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef NUM2 As String, ByRef SubNUM2 As String, ByRef exp2 As String, ByRef DENUM3 As String, ByRef SubDENUM3 As String, ByRef exp3 As String, ByRef DENUM4 As String, ByRef SubDENUM4 As String, ByRef exp4 As String, ByRef MyVAL As String, ByRef ENDnote As String, ByRef SignNum As String, ByRef SignDenum As String, ByRef OverAllEXP As String)
            Dim S As String = "<row>" &
                                    "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= ('/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "<x v='" & SignNum & NUM2 & "'/>"
            If SubNUM2 <> "" Then S = S & "<s v='" & SubNUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "</n>"
            S = S & "<d>"
            S = S & "<x v='" & DENUM3 & "'/>"
            If SubDENUM3 <> "" Then S = S & "<s v='" & SubDENUM3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            S = S & "<x v='" & SignDenum & DENUM4 & "'/>"
            If SubDENUM4 <> "" Then S = S & "<s v='" & SubDENUM4 & "'/>"
            If exp4 <> "" Then S = S & "<e v='" & exp4 & "'/>"
            S = S & "</d></f>"
            ' The closing bracket and OverAllEXP share one cell, separate from the result cell
            ' that follows.
            S = S & "<c><x v=')'/><e v='" & OverAllEXP & "'/></c>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Appends PARAM_Subscr = VAL1_SubVal1 SIGN2(VAL2_SubVal2^exp2 SIGNF, then the fraction
        ''' NUM1_SubNum1^exp1 over DENUM2_SubDENUM2, then a cell that closes the bracket with an
        ''' optional exponent exp and holds the result. The opening bracket is written with SIGN2
        ''' and the matching one in the final cell, so both are always present. The denominator has
        ''' no exponent parameter.
        ''' </summary>
        Public Sub Add_ParameterParenthesesParamMergeParameterFractionExponent(ByRef PARAM As String, ByRef Subscr As String, ByRef VAL1 As String, ByRef SubVal1 As String, ByRef SIGN2 As String, ByRef VAL2 As String, ByRef SubVal2 As String, ByRef exp2 As String, ByRef SIGNF As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef DENUM2 As String, ByRef SubDENUM2 As String, ByRef exp As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" & "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= " & VAL1 & " '/>"
            If SubVal1 <> "" Then S = S & "<s v='" & SubVal1 & "'/>"
            ' SIGN2 and the opening bracket come before VAL2 in one element; SIGN2 "-" with VAL2
            ' "b" gives "-(b ".
            S = S & "<x v='" & SIGN2 & "(" & VAL2 & " '/>"
            If SubVal2 <> "" Then S = S & "<s v='" & SubVal2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "<x v='" & SIGNF & " '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENUM2 & "'/>"
            If SubDENUM2 <> "" Then S = S & "<s v='" & SubDENUM2 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v=')'/>"
            If exp <> "" Then S = S & "<e v='" & exp & "'/>"
            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Appends a row holding only S, as plain text in one x element. Add_Table routes each
        ''' table line, and its title, through here.
        ''' </summary>
        Public Sub Add_SimpleText(ByRef S As String)
            MyRow.Add("<row>" &
                                    "<c><x v='" & S & "'/></c>" &
                                "</row>")
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr = MyVAL ENDnote; the s element is written even when Subscr is
        ''' empty.
        ''' </summary>
        Public Sub Add_SimpleEqual(ByRef PARAM As String, Optional ByRef Subscr As String = "", Optional ByRef MyVAL As String = "", Optional ByRef ENDnote As String = "")
            MyRow.Add("<row>" &
                                     "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/><x v='= " & MyVAL & " " & ENDnote & "'/></c>" &
                                 "</row>")
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr = PARAM1_Subscr1 * PARAM2_Subscr2 = MyVAL ENDnote with an asterisk
        ''' as the operator and every s element present. All parameters after PARAM are optional, so
        ''' calls with up to eight arguments bind to this overload.
        ''' </summary>
        Public Sub Add_TwoParameterMultiply(ByRef PARAM As String, Optional ByRef Subscr As String = "", Optional ByRef PARAM1 As String = "", Optional ByRef Subscr1 As String = "", Optional ByRef PARAM2 As String = "", Optional ByRef Subscr2 As String = "", Optional ByRef MyVAL As String = "", Optional ByRef ENDnote As String = "")
            MyRow.Add("<row>" &
                                     "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/><x v='= " & PARAM1 & "'/><s v='" & Subscr1 & "'/><x v='* " & PARAM2 & "'/><s v='" & Subscr2 & "'/><x v='= " & MyVAL & " " & ENDnote & "'/></c>" &
                                 "</row>")
        End Sub
        ''' <summary>
        ''' Same product with an extra step that joins VAL1 and VAL2 by a single space, not by an
        ''' operator: VAL1 "2" and VAL2 "3" give "= 2 3" before "= MyVAL ENDnote". Both values are
        ''' text here, unlike the Double overloads of the sum builders.
        ''' </summary>
        Public Sub Add_TwoParameterMultiply(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef MyVAL As String, ByRef ENDnote As String, ByRef VAL1 As String, ByRef VAL2 As String)
            MyRow.Add("<row>" &
                                     "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/><x v='= " & PARAM1 & "'/><s v='" & Subscr1 & "'/><x v='* " & PARAM2 & "'/><s v='" & Subscr2 & "'/><x v='= " & VAL1 & " " & VAL2 & "'/><x v='= " & MyVAL & " " & ENDnote & "'/></c>" &
                                 "</row>")
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr = PARAM1 x PARAM2 x PARAM3 with optional subscripts, then a numeric
        ''' step and the result. With VAL1 2, VAL2 3, VAL3 4 and MyVAL "24", the row ends "= 2 x 3 x
        ''' 4" and "= 24 " plus the note. This form uses a letter x as the operator, unlike
        ''' Add_TwoParameterMultiply.
        ''' </summary>
        Public Sub Add_ThreeParameterMultiply(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef PARAM3 As String, ByRef Subscr3 As String, ByRef VAL1 As Double, ByRef VAL2 As Double, ByRef VAL3 As Double, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String =
                                    "<row>" &
                                    "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/>"
            S = S & "<x v='= " & PARAM1 & "'/>"
            If Subscr1 <> "" Then
                S = S & "<s v='" & Subscr1 & "'/>"
            End If
            S = S & "<x v=' x " & PARAM2 & "'/> "
            If Subscr2 <> "" Then
                S = S & "<s v='" & Subscr2 & "'/>"
            End If
            S = S & "<x v=' x " & PARAM3 & "'/> "
            If Subscr3 <> "" Then
                S = S & "<s v='" & Subscr3 & "'/>"
            End If
            S = S & "<x v='= " & VAL1 & " x " & VAL2 & " x " & VAL3 & "'/> "
            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c></row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Symbolic-only form of the three-factor product, with the same layout and no numeric
        ''' step. The overload is chosen by argument count: ten here against thirteen.
        ''' </summary>
        Public Sub Add_ThreeParameterMultiply(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef PARAM3 As String, ByRef Subscr3 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String =
                                    "<row>" &
                                    "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/>"
            S = S & "<x v='= " & PARAM1 & "'/>"
            If Subscr1 <> "" Then
                S = S & "<s v='" & Subscr1 & "'/>"
            End If
            S = S & "<x v=' x " & PARAM2 & "'/> "
            If Subscr2 <> "" Then
                S = S & "<s v='" & Subscr2 & "'/>"
            End If
            S = S & "<x v=' x " & PARAM3 & "'/> "
            If Subscr3 <> "" Then
                S = S & "<s v='" & Subscr3 & "'/>"
            End If

            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c></row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr = PARAM1 sign2 PARAM2 sign3 PARAM3 with optional subscripts and
        ''' exponents, then the numbers joined by the same signs, then the result. With sign2 "+",
        ''' sign3 "-", VAL1 1, VAL2 2 and VAL3 0.5, the numeric step reads "= 1+2-0.5". The symbolic
        ''' exponents have no numeric counterpart, so an exponent shown on a term is not repeated in
        ''' that step.
        ''' </summary>
        Public Sub Add_ThreeParameterAdd(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef exp1 As String, ByRef sign2 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef exp2 As String, ByRef sign3 As String, ByRef PARAM3 As String, ByRef Subscr3 As String, ByRef exp3 As String, ByRef VAL1 As Double, ByRef VAL2 As Double, ByRef VAL3 As Double, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String =
                "<row>" &
                "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/>"
            S = S & "<x v='= " & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "<x v=' " & sign2 & PARAM2 & " '/> "
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "<x v=' " & sign3 & PARAM3 & "'/> "
            If Subscr3 <> "" Then S = S & "<s v='" & Subscr3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"

            S = S & "<x v='= " & VAL1 & sign2 & VAL2 & sign3 & VAL3 & "'/> "
            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c></row>"
            MyRow.Add(S)
        End Sub


        ''' <summary>
        ''' Symbolic-only overload of the three-term sum: the same terms, signs, subscripts and
        ''' exponents, with no numeric step. Fifteen arguments select it, against eighteen for the
        ''' numeric one.
        ''' </summary>
        Public Sub Add_ThreeParameterAdd(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef exp1 As String, ByRef sign2 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef exp2 As String, ByRef sign3 As String, ByRef PARAM3 As String, ByRef Subscr3 As String, ByRef exp3 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String =
                "<row>" &
                "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/>"
            S = S & "<x v='= " & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "<x v=' " & sign2 & PARAM2 & " '/> "
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "<x v=' " & sign3 & PARAM3 & "'/> "
            If Subscr3 <> "" Then S = S & "<s v='" & Subscr3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"

            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c></row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Three-term expression where PARENTHESES2 opens a group at the second term and
        ''' PARENTHESES3 closes it after the third, then the same layout repeated with numbers. With
        ''' sign2 "x", PARENTHESES2 "(", sign3 "+", PARENTHESES3 ")" and values 1, 2, 3, the numeric
        ''' element reads ")= 1x(2+3)". Its first character closes the symbolic group. Term
        ''' exponents appear only in the symbolic part.
        ''' </summary>
        Public Sub Add_ThreeParameterMerge(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef exp1 As String, ByRef sign2 As String, ByRef PARENTHESES2 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef exp2 As String, ByRef sign3 As String, ByRef PARAM3 As String, ByRef Subscr3 As String, ByRef exp3 As String, ByRef PARENTHESES3 As String, ByRef VAL1 As Double, ByRef VAL2 As Double, ByRef VAL3 As Double, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String =
                "<row>" &
                "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/>"
            S = S & "<x v='= " & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "<x v=' " & sign2 & PARENTHESES2 & PARAM2 & " '/> "
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "<x v=' " & sign3 & PARAM3 & "'/> "
            If Subscr3 <> "" Then S = S & "<s v='" & Subscr3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            ' PARENTHESES3 is used twice: first to close the symbolic group, then to close the
            ' numeric one.
            S = S & "<x v='" & PARENTHESES3 & "= " & VAL1 & sign2 & PARENTHESES2 & VAL2 & sign3 & VAL3 & PARENTHESES3 & "'/> "
            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c></row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Symbolic-only overload of the bracketed three-term expression, in which PARENTHESES3
        ''' gets its own x element after the third term. Every parameter after PARAM1 is optional,
        ''' so short calls bind here.
        ''' </summary>
        Public Sub Add_ThreeParameterMerge(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, Optional ByRef Subscr1 As String = "", Optional ByRef exp1 As String = "", Optional ByRef sign2 As String = "", Optional ByRef PARENTHESES2 As String = "", Optional ByRef PARAM2 As String = "", Optional ByRef Subscr2 As String = "", Optional ByRef exp2 As String = "", Optional ByRef sign3 As String = "", Optional ByRef PARAM3 As String = "", Optional ByRef Subscr3 As String = "", Optional ByRef exp3 As String = "", Optional ByRef PARENTHESES3 As String = "", Optional ByRef MyVAL As String = "", Optional ByRef ENDnote As String = "")
            Dim S As String =
                                    "<row>" &
                                    "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/>"
            S = S & "<x v='= " & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "<x v=' " & sign2 & PARENTHESES2 & PARAM2 & " '/> "
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "<x v=' " & sign3 & PARAM3 & "'/> "
            If Subscr3 <> "" Then S = S & "<s v='" & Subscr3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            S = S & "<x v='" & PARENTHESES3 & "'/> "
            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c></row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Like the symbolic Add_ThreeParameterMerge, but with an optional exponent exp on the
        ''' left-hand PARAM_Subscr, written before the equals sign.
        ''' </summary>
        Public Sub Add_ThreeParameterMergePower(ByRef PARAM As String, ByRef Subscr As String, ByRef exp As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef exp1 As String, ByRef sign2 As String, ByRef PARENTHESES2 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef exp2 As String, ByRef sign3 As String, ByRef PARAM3 As String, ByRef Subscr3 As String, ByRef exp3 As String, ByRef PARENTHESES3 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String =
                                    "<row>" &
                                    "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/>"
            If exp <> "" Then S = S & "<e v='" & exp & "'/>"
            S = S & "<x v='= " & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "<x v=' " & sign2 & PARENTHESES2 & PARAM2 & " '/> "
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "<x v=' " & sign3 & PARAM3 & "'/> "
            If Subscr3 <> "" Then S = S & "<s v='" & Subscr3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            S = S & "<x v='" & PARENTHESES3 & "'/> "
            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c></row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Four-term version of the numeric sum: four symbolic terms with optional subscripts and
        ''' exponents joined by sign2, sign3 and sign4, then VAL1 to VAL4 joined by the same signs,
        ''' then the result. With signs "+", "-", "+" and values 1, 2, 3, 4, the numeric step reads
        ''' "= 1+2-3+4".
        ''' </summary>
        Public Sub Add_FourParameterAdd(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef exp1 As String, ByRef sign2 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef exp2 As String, ByRef sign3 As String, ByRef PARAM3 As String, ByRef Subscr3 As String, ByRef exp3 As String, ByRef sign4 As String, ByRef PARAM4 As String, ByRef Subscr4 As String, ByRef exp4 As String, ByRef VAL1 As Double, ByRef VAL2 As Double, ByRef VAL3 As Double, ByRef VAL4 As Double, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String =
                "<row>" &
                "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/>"
            S = S & "<x v='= " & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "<x v=' " & sign2 & PARAM2 & " '/> "
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "<x v=' " & sign3 & PARAM3 & "'/> "
            If Subscr3 <> "" Then S = S & "<s v='" & Subscr3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            S = S & "<x v=' " & sign4 & PARAM4 & "'/> "
            If Subscr4 <> "" Then S = S & "<s v='" & Subscr4 & "'/>"
            If exp4 <> "" Then S = S & "<e v='" & exp4 & "'/>"


            S = S & "<x v='= " & VAL1 & sign2 & VAL2 & sign3 & VAL3 & sign4 & VAL4 & "'/> "

            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c></row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Symbolic-only four-term sum, chosen when the four Double values are left out; terms and
        ''' signs are written as in the numeric overload.
        ''' </summary>
        Public Sub Add_FourParameterAdd(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef exp1 As String, ByRef sign2 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef exp2 As String, ByRef sign3 As String, ByRef PARAM3 As String, ByRef Subscr3 As String, ByRef exp3 As String, ByRef sign4 As String, ByRef PARAM4 As String, ByRef Subscr4 As String, ByRef exp4 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String =
                "<row>" &
                "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/>"
            S = S & "<x v='= " & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "<x v=' " & sign2 & PARAM2 & " '/> "
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "<x v=' " & sign3 & PARAM3 & "'/> "
            If Subscr3 <> "" Then S = S & "<s v='" & Subscr3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            S = S & "<x v=' " & sign4 & PARAM4 & "'/> "
            If Subscr4 <> "" Then S = S & "<s v='" & Subscr4 & "'/>"
            If exp4 <> "" Then S = S & "<e v='" & exp4 & "'/>"

            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c></row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Five symbolic terms joined by sign2 to sign5, each with an optional subscript and
        ''' exponent, then the result. There is no numeric overload for five terms.
        ''' </summary>
        Public Sub Add_FiveParameterAdd(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef exp1 As String, ByRef sign2 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef exp2 As String, ByRef sign3 As String, ByRef PARAM3 As String, ByRef Subscr3 As String, ByRef exp3 As String, ByRef sign4 As String, ByRef PARAM4 As String, ByRef Subscr4 As String, ByRef exp4 As String, ByRef sign5 As String, ByRef PARAM5 As String, ByRef Subscr5 As String, ByRef exp5 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String =
                "<row>" &
                "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/>"
            S = S & "<x v='= " & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "<x v=' " & sign2 & PARAM2 & " '/> "
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "<x v=' " & sign3 & PARAM3 & "'/> "
            If Subscr3 <> "" Then S = S & "<s v='" & Subscr3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            S = S & "<x v=' " & sign4 & PARAM4 & "'/> "
            If Subscr4 <> "" Then S = S & "<s v='" & Subscr4 & "'/>"
            If exp4 <> "" Then S = S & "<e v='" & exp4 & "'/>"

            S = S & "<x v=' " & sign5 & PARAM5 & "'/> "
            If Subscr5 <> "" Then S = S & "<s v='" & Subscr5 & "'/>"
            If exp5 <> "" Then S = S & "<e v='" & exp5 & "'/>"
            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c></row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Same layout as Add_TwoParameterMinComma, but without the Min( prefix and with all
        ''' parameters required. The first term follows the equals sign directly, and the final text
        ''' starts with a closing bracket.
        ''' </summary>
        Public Sub Add_TwoParameterComma(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            MyRow.Add("<row>" &
                                        "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/><x v='= " & PARAM1 & "'/><s v='" & Subscr1 & "'/><x v=', " & PARAM2 & "'/><s v='" & Subscr2 & "'/><x v=')= " & MyVAL & " " & ENDnote & "'/></c>" &
                                    "</row>")
        End Sub

        ''' <summary>
        ''' Same layout as Add_TwoParameterMinComma, with "Max(" in place of "Min(" and all
        ''' parameters required.
        ''' </summary>
        Public Sub Add_TwoParameterMaxComma(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            MyRow.Add("<row>" &
                                        "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/><x v='= Max(" & PARAM1 & "'/><s v='" & Subscr1 & "'/><x v=', " & PARAM2 & "'/><s v='" & Subscr2 & "'/><x v=')= " & MyVAL & " " & ENDnote & "'/></c>" &
                                    "</row>")
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr = PARAM1 PARAM2 (PARAM3 - PARAM4), with an optional exponent EXP4
        ''' after the closing bracket, then the result. The minus sign is fixed and subscripts are
        ''' optional. PARAM1 and PARAM2 are written side by side with no operator.
        ''' </summary>
        Public Sub Add_TwoParameterMultiplyLastParenthesesPower(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef PARAM3 As String, ByRef Subscr3 As String, ByRef PARAM4 As String, ByRef Subscr4 As String, ByRef EXP4 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                                    "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/>"
            S = S & "<x v='= " & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            S = S & "<x v='" & PARAM2 & "'/>"
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            S = S & "<x v='(" & PARAM3 & "'/>"
            If Subscr3 <> "" Then S = S & "<s v='" & Subscr3 & "'/>"
            S = S & "<x v='- " & PARAM4 & "'/>"
            If Subscr4 <> "" Then S = S & "<s v='" & Subscr4 & "'/>"
            S = S & "<x v=')'/>"
            If EXP4 <> "" Then S = S & "<e v='" & EXP4 & "'/>"
            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c></row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Appends PARAM_Subscr = PARAM1 PARAM4 with the optional exponent EXP4 attached directly
        ''' to PARAM4, without brackets, then the result.
        ''' </summary>
        Public Sub Add_OneParameterMultiplyLastParenthesesPower(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM4 As String, ByRef Subscr4 As String, ByRef EXP4 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                                    "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/>"
            S = S & "<x v='= " & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            S = S & "<x v='" & PARAM4 & "'/>"
            If Subscr4 <> "" Then S = S & "<s v='" & Subscr4 & "'/>"
            If EXP4 <> "" Then S = S & "<e v='" & EXP4 & "'/>"
            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c></row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr = PARAM1(PARAM2) with the optional exponent EXP2 on the closing
        ''' bracket, then the result. PARAM and Subscr are required and the rest default to empty;
        ''' an empty EXP2 leaves the bracket without an exponent element.
        ''' </summary>
        Public Sub Add_TwoParameterLastParenthesesPower(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, Optional ByRef Subscr1 As String = "", Optional ByRef PARAM2 As String = "", Optional ByRef Subscr2 As String = "", Optional ByRef EXP2 As String = "", Optional ByRef MyVAL As String = "", Optional ByRef ENDnote As String = "")
            Dim S As String = "<row>" &
                                    "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/>"
            S = S & "<x v='= " & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            S = S & "<x v='(" & PARAM2 & "'/>"
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            S = S & "<x v=')'/>"
            If EXP2 <> "" Then S = S & "<e v='" & EXP2 & "'/>"
            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c></row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr = PARAM1(PARAM2-PARAM3)(PARAM4) with the optional exponent EXP4 on
        ''' the last bracket, then the result. The ")(" between the groups shares one x element with
        ''' PARAM4, so the first group closes and the second opens in the same text.
        ''' </summary>
        Public Sub Add_ParameterMultiplyParenthesesTwoParametersTimesLastParameterPower(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef PARAM3 As String, ByRef Subscr3 As String, ByRef PARAM4 As String, ByRef Subscr4 As String, ByRef EXP4 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String =
                                    "<row>" &
                                    "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/>"
            S = S & "<x v='= " & PARAM1 & "'/>"
            If Subscr1 <> "" Then
                S = S & "<s v='" & Subscr1 & "'/>"
            End If
            S = S & "<x v='(" & PARAM2 & "'/>"
            If Subscr2 <> "" Then
                S = S & "<s v='" & Subscr2 & "'/>"
            End If
            S = S & "<x v='-" & PARAM3 & "'/>"
            If Subscr3 <> "" Then
                S = S & "<s v='" & Subscr3 & "'/>"
            End If
            S = S & "<x v=')(" & PARAM4 & "'/>"
            If Subscr4 <> "" Then
                S = S & "<s v='" & Subscr4 & "'/>"
            End If
            S = S & "<x v=')'/>"
            If EXP4 <> "" Then
                S = S & "<e v='" & EXP4 & "'/>"
            End If
            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c></row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr = PARAM1_Subscr1 - PARAM2_Subscr2 = MyVAL ENDnote, with every s
        ''' element written even when empty. Parameters after PARAM1 default to empty text.
        ''' </summary>
        Public Sub Add_TwoParameterSubtract(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, Optional ByRef Subscr1 As String = "", Optional ByRef PARAM2 As String = "", Optional ByRef Subscr2 As String = "", Optional ByRef MyVAL As String = "", Optional ByRef ENDnote As String = "")
            MyRow.Add("<row>" &
                                    "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/><x v='= " & PARAM1 & "'/><s v='" & Subscr1 & "'/><x v='- " & PARAM2 & "'/><s v='" & Subscr2 & "'/><x v='= " & MyVAL & " " & ENDnote & "'/></c>" &
                                "</row>")
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr = PARAM1 - PARAM2 PARAM3 PARAM4 with optional subscripts, then the
        ''' numbers, then the result. The numeric step uses fixed operators: VAL1 10, VAL2 2, VAL3 3
        ''' and VAL4 1.5 give "= 10-2 x 3 x 1.5", so the three values after the minus are shown as a
        ''' product.
        ''' </summary>
        Public Sub Add_OneParameterMinusThreeSubtractExtended(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef PARAM3 As String, ByRef Subscr3 As String, ByRef PARAM4 As String, ByRef Subscr4 As String, ByRef VAL1 As Double, ByRef VAL2 As Double, ByRef VAL3 As Double, ByRef VAL4 As Double, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String =
                                    "<row>" &
                                    "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/>"
            S = S & "<x v='= " & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            S = S & "<x v='- " & PARAM2 & "'/>"
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            S = S & "<x v='" & PARAM3 & "'/>"
            If Subscr3 <> "" Then S = S & "<s v='" & Subscr3 & "'/>"
            S = S & "<x v='" & PARAM4 & "'/>"
            If Subscr4 <> "" Then S = S & "<s v='" & Subscr4 & "'/>"
            S = S & "<x v='= " & VAL1 & "-" & VAL2 & " x " & VAL3 & " x " & VAL4 & "'/>"
            S = S & "<x v='= " & MyVAL & " " & ENDnote & "'/></c></row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr =, then the fraction PARAM1_Subscr1 over PARAM2_Subscr2, then the
        ''' result. The s elements are written even when empty, and parameters from Subscr2 on are
        ''' optional.
        ''' </summary>
        Public Sub Add_TwoParameterFraction(ByRef PARAM As String, ByRef Subscr As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, Optional ByRef Subscr2 As String = "", Optional ByRef MyVAL As String = "", Optional ByRef ENDnote As String = "")
            MyRow.Add("<row>" &
                                    "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/><x v='='/></c>" &
                                    "<f v='0'>" &
                                        "<n><x v='" & PARAM1 & "'/><s v='" & Subscr1 & "'/></n>" &
                                        "<d><x v='" & PARAM2 & "'/><s v='" & Subscr2 & "'/></d>" &
                                    "</f>" &
                                    "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" &
                                    "</row>")
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr =, then a fraction NUM1 over DENUM2 where each part has an optional
        ''' subscript and exponent, then the result. The left-hand subscript is also written only
        ''' when non-empty.
        ''' </summary>
        Public Sub Add_TwoParameterFractionExtended(ByRef PARAM As String, ByRef Subscr As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef DENUM2 As String, ByRef SubDENUM2 As String, ByRef exp2 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                                    "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENUM2 & "'/>"
            If SubDENUM2 <> "" Then S = S & "<s v='" & SubDENUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" &
                  "</row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Adds to the symbolic fraction of the ten-argument overload a second fraction with the
        ''' numbers NUM1val over DENval, then the result. Each numeric exponent is written only when
        ''' the matching symbolic exponent text is non-empty, so both fractions keep the same shape.
        ''' For example, exp1 "2" with EXP1val 2 puts exponent 2 on both numerators, while exp1 ""
        ''' drops both even if EXP1val is set. Unset Doubles default to 0.
        ''' </summary>
        Public Sub Add_TwoParameterFractionExtended(ByRef PARAM As String, ByRef Subscr As String, ByRef NUM1 As String, ByRef SubNum1 As String, Optional ByRef exp1 As String = "", Optional ByRef DENUM2 As String = "", Optional ByRef SubDENUM2 As String = "", Optional ByRef exp2 As String = "", Optional ByRef MyVAL As String = "", Optional ByRef ENDnote As String = "", Optional ByRef NUM1val As Double = 0, Optional ByRef EXP1val As Double = 0, Optional ByRef EXP2val As Double = 0, Optional ByRef DENval As Double = 0)
            Dim S As String = "<row>" &
                        "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENUM2 & "'/>"
            If SubDENUM2 <> "" Then S = S & "<s v='" & SubDENUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "</d></f>"

            S = S & "<c><x v='='/></c>"
            S = S & "<f v='0'>" &
  "<n><x v='" & NUM1val & "'/>"
            ' The test is on exp1, the symbolic text, not on EXP1val, so an exponent value of 0 is
            ' still shown whenever exp1 is given.
            If exp1 <> "" Then S = S & "<e v='" & EXP1val & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENval & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & EXP2val & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Same two fractions as the extended overload, but FractionPower goes into the v attribute
        ''' of both f elements instead of 0, and every parameter is required. The exponent pairing
        ''' rule still holds: numeric exponents appear only where the symbolic exponent text is
        ''' non-empty.
        ''' </summary>
        Public Sub Add_TwoParameterFractionExtendedWithRoot(ByRef PARAM As String, ByRef Subscr As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef DENUM2 As String, ByRef SubDENUM2 As String, ByRef exp2 As String, ByRef MyVAL As String, ByRef ENDnote As String, ByRef NUM1val As Double, ByRef EXP1val As Double, ByRef EXP2val As Double, ByRef DENval As Double, ByRef FractionPower As Integer)
            Dim S As String = "<row>" &
                        "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= '/>"
            S = S & "</c>"
            S = S & "<f v='" & FractionPower & "'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENUM2 & "'/>"
            If SubDENUM2 <> "" Then S = S & "<s v='" & SubDENUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "</d></f>"

            S = S & "<c><x v='='/></c>"
            S = S & "<f v='" & FractionPower & "'>" &
  "<n><x v='" & NUM1val & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & EXP1val & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENval & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & EXP2val & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr =(, then the fraction NUM1 over DENUM2 with optional subscripts and
        ''' exponents, then a cell joining SING3 and PARAM3 with an optional subscript. The closing
        ''' bracket and EXPout are x and e elements placed directly in the row, outside any c cell,
        ''' before the result cell.
        ''' </summary>
        Public Sub Add_ParenthesesTwoParameterFractionMergeParameterParPower(ByRef PARAM As String, ByRef Subscr As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef DENUM2 As String, ByRef SubDENUM2 As String, ByRef exp2 As String, ByRef SING3 As String, ByRef PARAM3 As String, ByRef SUBnum3 As String, ByRef EXPout As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                       "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='=( '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENUM2 & "'/>"
            If SubDENUM2 <> "" Then S = S & "<s v='" & SubDENUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='" & SING3 & PARAM3 & "'/>"
            If SUBnum3 <> "" Then S = S & "<s v='" & SUBnum3 & "'/>"
            S = S & "</c>"
            S = S & "<x v=')'/>"
            If EXPout <> "" Then S = S & "<e v='" & EXPout & "'/>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Same as the bracketed form, except that no opening bracket is written and a single space
        ''' takes the place of the closing bracket. EXPout, if given, still follows that space at
        ''' row level.
        ''' </summary>
        Public Sub Add_ParenthesesTwoParameterFractionMergeOneParameterPower(ByRef PARAM As String, ByRef Subscr As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef DENUM2 As String, ByRef SubDENUM2 As String, ByRef exp2 As String, ByRef SING3 As String, ByRef PARAM3 As String, ByRef SUBnum3 As String, ByRef EXPout As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                       "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENUM2 & "'/>"
            If SubDENUM2 <> "" Then S = S & "<s v='" & SubDENUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='" & SING3 & PARAM3 & "'/>"
            If SUBnum3 <> "" Then S = S & "<s v='" & SUBnum3 & "'/>"
            S = S & "</c>"
            S = S & "<x v=' '/>"

            If EXPout <> "" Then S = S & "<e v='" & EXPout & "'/>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr =(, then the fraction NUM1 over DENUM2 with optional subscripts and
        ''' no term exponents, then an empty c cell. The closing bracket and optional EXPout follow
        ''' at row level, then the result.
        ''' </summary>
        Public Sub Add_ParenthesesTwoParameterFractionExternalPower(ByRef PARAM As String, ByRef Subscr As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef DENUM2 As String, ByRef SubDENUM2 As String, ByRef EXPout As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                       "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='=( '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENUM2 & "'/>"
            If SubDENUM2 <> "" Then S = S & "<s v='" & SubDENUM2 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v=''/>"
            S = S & "</c>"
            S = S & "<x v=')'/>"
            If EXPout <> "" Then S = S & "<e v='" & EXPout & "'/>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Appends PARAM_Subscr = Operat(, then the fraction PARAM1_Subscr1 over PARAM2_Subscr2,
        ''' then a cell whose text is VAL3, the closing bracket and " = MyVAL ENDnote". VAL3 comes
        ''' right after the fraction, so any separator must be part of it: VAL3 ", 4" with MyVAL
        ''' "0.5" gives ", 4) = 0.5 " plus the note.
        ''' </summary>
        Public Sub Add_OperatorTwoParameterFractionCommaValue(ByRef PARAM As String, ByRef Subscr As String, ByRef Operat As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef VAL3 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            MyRow.Add("<row>" &
                                    "<c><x v='" & PARAM & "'/><s v='" & Subscr & "'/><x v='= " & Operat & "('/></c>" &
                                    "<f v='0'>" &
                                        "<n><x v='" & PARAM1 & "'/><s v='" & Subscr1 & "'/></n>" &
                                        "<d><x v='" & PARAM2 & "'/><s v='" & Subscr2 & "'/></d>" &
                                    "</f>" &
                                    "<c><x v='" & VAL3 & ") = " & MyVAL & " " & ENDnote & "'/></c>" &
                                    "</row>")
        End Sub

        ''' <summary>
        ''' Appends the symbolic fraction NUM1 over the two denominator factors DENUM2 and DENUM3,
        ''' then "=" and the numeric fraction NUM1val over DENval DEN2val, then the result. Each
        ''' numeric exponent is written only when the matching symbolic exponent exp1, exp2 or exp3
        ''' is non-empty.
        ''' </summary>
        Public Sub Add_FractionOneByTwoExtended(ByRef PARAM As String, ByRef Subscr As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef DENUM2 As String, ByRef SubDENUM2 As String, ByRef exp2 As String, ByRef DENUM3 As String, ByRef SubDENUM3 As String, ByRef exp3 As String, ByRef MyVAL As String, ByRef ENDnote As String, ByRef NUM1val As Double, ByRef EXP1val As Double, ByRef EXP2val As Double, ByRef DENval As Double, ByRef EXP3val As Double, ByRef DEN2val As Double)
            Dim S As String = "<row>" &
                        "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENUM2 & "'/>"
            If SubDENUM2 <> "" Then S = S & "<s v='" & SubDENUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "<x v='" & DENUM3 & "'/>"
            If SubDENUM3 <> "" Then S = S & "<s v='" & SubDENUM3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='='/></c>"
            S = S & "<f v='0'>" &
  "<n><x v='" & NUM1val & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & EXP1val & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENval & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & EXP2val & "'/>"
            S = S & "<x v='" & DEN2val & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & EXP3val & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Symbolic-only form of the one-over-two fraction: NUM1 over the factors DENUM2 and
        ''' DENUM3, each with an optional subscript and exponent, then the result.
        ''' </summary>
        Public Sub Add_FractionOneByTwo(ByRef PARAM As String, ByRef Subscr As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef DENUM2 As String, ByRef SubDENUM2 As String, ByRef exp2 As String, ByRef DENUM3 As String, ByRef SubDENUM3 As String, ByRef exp3 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                        "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENUM2 & "'/>"
            If SubDENUM2 <> "" Then S = S & "<s v='" & SubDENUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "<x v='" & DENUM3 & "'/>"
            If SubDENUM3 <> "" Then S = S & "<s v='" & SubDENUM3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Appends a symbolic fraction with numerator factors NUM1 NUM2 over DENUM3, then "=" and
        ''' the numeric fraction NUM1val x Num2Val over DEN3val, then the result. Numeric exponents
        ''' follow the symbolic ones: EXP2val appears only when exp2 is non-empty.
        ''' </summary>
        Public Sub Add_FractionTwoByOneExtended(ByRef PARAM As String, ByRef Subscr As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef NUM2 As String, ByRef SubNUM2 As String, ByRef exp2 As String, ByRef DENUM3 As String, ByRef SubDENUM3 As String, ByRef exp3 As String, ByRef MyVAL As String, ByRef ENDnote As String, ByRef NUM1val As Double, ByRef EXP1val As Double, ByRef EXP2val As Double, ByRef Num2Val As Double, ByRef EXP3val As Double, ByRef DEN3val As Double)
            Dim S As String = "<row>" &
                                        "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "<x v='" & NUM2 & "'/>"
            If SubNUM2 <> "" Then S = S & "<s v='" & SubNUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "</n>"
            S = S & "<d>"
            S = S & "<x v='" & DENUM3 & "'/>"
            If SubDENUM3 <> "" Then S = S & "<s v='" & SubDENUM3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='='/></c>"
            S = S & "<f v='0'>" &
  "<n><x v='" & NUM1val & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & EXP1val & "'/>"
            ' The numeric numerator gets an explicit "x " before Num2Val, while the symbolic
            ' numerator puts NUM2 next to NUM1 with no operator.
            S = S & "<x v='x " & Num2Val & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & EXP2val & "'/>"
            S = S & "</n>"
            S = S & "<d>"
            S = S & "<x v='" & DEN3val & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & EXP3val & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Symbolic-only form of the two-over-one fraction. Every parameter after SubNum1 is
        ''' optional, and empty subscripts and exponents are left out.
        ''' </summary>
        Public Sub Add_FractionTwoByOne(ByRef PARAM As String, ByRef Subscr As String, ByRef NUM1 As String, ByRef SubNum1 As String, Optional ByRef exp1 As String = "", Optional ByRef NUM2 As String = "", Optional ByRef SubNUM2 As String = "", Optional ByRef exp2 As String = "", Optional ByRef DENUM3 As String = "", Optional ByRef SubDENUM3 As String = "", Optional ByRef exp3 As String = "", Optional ByRef MyVAL As String = "", Optional ByRef ENDnote As String = "")
            Dim S As String = "<row>" &
                                        "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "<x v='" & NUM2 & "'/>"
            If SubNUM2 <> "" Then S = S & "<s v='" & SubNUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "</n>"
            S = S & "<d>"
            S = S & "<x v='" & DENUM3 & "'/>"
            If SubDENUM3 <> "" Then S = S & "<s v='" & SubDENUM3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Two-over-one fraction followed by a cell holding SIGN, a space and PARAMEND with an
        ''' optional SUBSCRIPT_END, then the result. With SIGN "+" and PARAMEND "c", the extra cell
        ''' reads "+ c".
        ''' </summary>
        Public Sub Add_FractionTwoByOneMergeParameter(ByRef PARAM As String, ByRef Subscr As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef NUM2 As String, ByRef SubNUM2 As String, ByRef exp2 As String, ByRef DENUM3 As String, ByRef SubDENUM3 As String, ByRef exp3 As String, ByRef SIGN As String, ByRef PARAMEND As String, ByRef SUBSCRIPT_END As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                                        "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "<x v='" & NUM2 & "'/>"
            If SubNUM2 <> "" Then S = S & "<s v='" & SubNUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "</n>"
            S = S & "<d>"


            S = S & "<x v='" & DENUM3 & "'/>"
            If SubDENUM3 <> "" Then S = S & "<s v='" & SubDENUM3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='" & SIGN & " " & PARAMEND & "'/>"
            If SUBSCRIPT_END <> "" Then S = S & "<s v='" & SUBSCRIPT_END & "'/>"
            S = S & "</c>"

            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Sixteen-argument overload of the two-by-two fraction: NUM1 NUM2 over DENUM3 DENUM4, each
        ''' with an optional subscript and exponent, and no sign between the factors. The
        ''' eighteen-argument overload inserts SignNum and SignDenum between them.
        ''' </summary>
        Public Sub Add_FractionTwoByTwo(ByRef PARAM As String, ByRef Subscr As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef NUM2 As String, ByRef SubNUM2 As String, ByRef exp2 As String, ByRef DENUM3 As String, ByRef SubDENUM3 As String, ByRef exp3 As String, ByRef DENUM4 As String, ByRef SubDENUM4 As String, ByRef exp4 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                                    "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "<x v='" & NUM2 & "'/>"
            If SubNUM2 <> "" Then S = S & "<s v='" & SubNUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "</n>"
            S = S & "<d>"
            S = S & "<x v='" & DENUM3 & "'/>"
            If SubDENUM3 <> "" Then S = S & "<s v='" & SubDENUM3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            S = S & "<x v='" & DENUM4 & "'/>"
            If SubDENUM4 <> "" Then S = S & "<s v='" & SubDENUM4 & "'/>"
            If exp4 <> "" Then S = S & "<e v='" & exp4 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" &
                  "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Appends a fraction NUM1 over DENUM1 sign2(DENUM2 sign3 DENUM3), with the optional
        ''' expDLAST on the closing bracket inside the denominator. Each term has its own optional
        ''' subscript and exponent. sign2 and the opening bracket share DENUM2's x element, so sign2
        ''' "+" with DENUM2 "b" gives "+(b".
        ''' </summary>
        Public Sub Add_FractionOneByOneMergeParTwoPowerPower(ByRef PARAM As String, ByRef Subscr As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef DENUM1 As String, ByRef SubDENUM1 As String, ByRef expD1 As String, ByRef sign2 As String, ByRef DENUM2 As String, ByRef SubDENUM2 As String, ByRef expD2 As String, ByRef sign3 As String, ByRef DENUM3 As String, ByRef SubDENUM3 As String, ByRef expD3 As String, ByRef expDLAST As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                                    "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENUM1 & "'/>"
            If SubDENUM1 <> "" Then S = S & "<s v='" & SubDENUM1 & "'/>"
            If expD1 <> "" Then S = S & "<e v='" & expD1 & "'/>"
            S = S & "<x v='" & sign2 & "(" & DENUM2 & "'/>"
            If SubDENUM2 <> "" Then S = S & "<s v='" & SubDENUM2 & "'/>"
            If expD2 <> "" Then S = S & "<e v='" & expD2 & "'/>"
            S = S & "<x v='" & sign3 & DENUM3 & "'/>"
            If SubDENUM3 <> "" Then S = S & "<s v='" & SubDENUM3 & "'/>"
            If expD3 <> "" Then S = S & "<e v='" & expD3 & "'/>"
            S = S & "<x v=')'/>"
            If expDLAST <> "" Then S = S & "<e v='" & expDLAST & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" &
                  "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Appends PARAM_Subscr =, then a fraction whose numerator and denominator are built from
        ''' parallel arrays. At index i the text is the sign followed by the term, then the
        ''' subscript and exponent if non-empty. The loops run to the upper bounds of NUM and DENUM,
        ''' so the sign, subscript and exponent arrays need at least as many elements, otherwise
        ''' indexing raises an exception. With NUM {"a","b"} and signsNUM {"","+"}, the numerator
        ''' reads "a" then "+b".
        ''' </summary>
        Public Sub Add_FractionGeneric(ByRef PARAM As String, ByRef Subscr As String, ByRef signsNUM() As String, ByRef NUM() As String, ByRef SubNum() As String, ByRef expNum() As String, ByRef signsDEN() As String, ByRef DENUM() As String, ByRef SubDENUM() As String, ByRef expDEN() As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                                    "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= '/>"
            S = S & "</c>"
            S = S & "<f v='0'><n>"
            For i As Integer = 0 To NUM.GetUpperBound(0)
                ' The sign and the term share one x element, so the spacing around an operator
                ' comes only from the sign text itself.
                S = S & "<x v='" & signsNUM(i) & NUM(i) & "'/>"
                If SubNum(i) <> "" Then S = S & "<s v='" & SubNum(i) & "'/>"
                If expNum(i) <> "" Then S = S & "<e v='" & expNum(i) & "'/>"
            Next i
            S = S & "</n>"
            S = S & "<d>"
            For i As Integer = 0 To DENUM.GetUpperBound(0)
                S = S & "<x v='" & signsDEN(i) & DENUM(i) & "'/>"
                If SubDENUM(i) <> "" Then S = S & "<s v='" & SubDENUM(i) & "'/>"
                If expDEN(i) <> "" Then S = S & "<e v='" & expDEN(i) & "'/>"
            Next i
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub


        ''' <summary>
        ''' Appends PARAM_Subscr =, then every string in mytrms concatenated in order without
        ''' separators, then the result cell. The terms are spliced in verbatim, so each must
        ''' already be complete markup, such as the fragments the Return_ functions build. A
        ''' zero-length array yields just the lead and result cells.
        ''' </summary>
        Public Sub Add_GenericEquations(ByRef PARAM As String, ByRef Subscr As String, ByRef mytrms() As String, ByRef MyVal As String, ByRef EndNote As String)
            Dim S As String = "<row>" &
                                    "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= '/>"
            S = S & "</c>"
            For i As Integer = 0 To mytrms.GetUpperBound(0)
                S &= mytrms(i)
            Next
            S = S & "<c><x v='= " & MyVal & " " & EndNote & "'/></c></row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Returns the fraction Add_FractionGeneric builds, as a fragment with no row wrapper or
        ''' result cell, preceded by a PARAM cell only when PARAM is non-empty. The same
        ''' parallel-array rule applies: each sign, subscript and exponent array must be at least as
        ''' long as its term array.
        ''' </summary>
        Public Function Return_FractionGeneric(ByRef PARAM As String, ByRef Subscr As String, ByRef signsNUM() As String, ByRef NUM() As String, ByRef SubNum() As String, ByRef expNum() As String, ByRef signsDEN() As String, ByRef DENUM() As String, ByRef SubDENUM() As String, ByRef expDEN() As String) As String
            Dim S As String
            If PARAM <> "" Then
                S = "<c><x v='" & PARAM & "'/>"
                If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
                S = S & "</c>"
            End If
            ' When PARAM is empty, S is still unassigned here. VB's & treats Nothing as empty
            ' text, so the fragment then begins directly with the f element.
            S = S & "<f v='0'><n>"
            For i As Integer = 0 To NUM.GetUpperBound(0)
                S = S & "<x v='" & signsNUM(i) & NUM(i) & "'/>"
                If SubNum(i) <> "" Then S = S & "<s v='" & SubNum(i) & "'/>"
                If expNum(i) <> "" Then S = S & "<e v='" & expNum(i) & "'/>"
            Next i
            S = S & "</n>"
            S = S & "<d>"
            For i As Integer = 0 To DENUM.GetUpperBound(0)
                S = S & "<x v='" & signsDEN(i) & DENUM(i) & "'/>"
                If SubDENUM(i) <> "" Then S = S & "<s v='" & SubDENUM(i) & "'/>"
                If expDEN(i) <> "" Then S = S & "<e v='" & expDEN(i) & "'/>"
            Next i
            S = S & "</d></f>"

            Return S
        End Function

        ''' <summary>
        ''' Like the overload above, but a non-empty ExtPower wraps the fraction in square brackets
        ''' and puts ExtPower as the exponent after the closing one. With ExtPower "2", the fragment
        ''' is the optional PARAM cell, "[", the fraction, "]" and an exponent 2, all at the same
        ''' level.
        ''' </summary>
        Public Function Return_FractionGeneric(ByRef PARAM As String, ByRef Subscr As String, ByRef signsNUM() As String, ByRef NUM() As String, ByRef SubNum() As String, ByRef expNum() As String, ByRef signsDEN() As String, ByRef DENUM() As String, ByRef SubDENUM() As String, ByRef expDEN() As String, ByRef ExtPower As String) As String
            Dim S As String
            If PARAM <> "" Then
                S = "<c><x v='" & PARAM & "'/>"
                If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
                S = S & "</c>"
            End If
            ' The bracket sits outside any cell, next to the optional PARAM cell, so it pairs with
            ' the closing bracket written after the fraction.
            If ExtPower <> "" Then S = S & "<x v='['/>"

            S = S & "<f v='0'><n>"
            For i As Integer = 0 To NUM.GetUpperBound(0)
                S = S & "<x v='" & signsNUM(i) & NUM(i) & "'/>"
                If SubNum(i) <> "" Then S = S & "<s v='" & SubNum(i) & "'/>"
                If expNum(i) <> "" Then S = S & "<e v='" & expNum(i) & "'/>"
            Next i
            S = S & "</n>"
            S = S & "<d>"
            For i As Integer = 0 To DENUM.GetUpperBound(0)
                S = S & "<x v='" & signsDEN(i) & DENUM(i) & "'/>"
                If SubDENUM(i) <> "" Then S = S & "<s v='" & SubDENUM(i) & "'/>"
                If expDEN(i) <> "" Then S = S & "<e v='" & expDEN(i) & "'/>"
            Next i
            S = S & "</d></f>"
            If ExtPower <> "" Then
                S = S & "<x v=']'/>"
                S = S & "<e v='" & ExtPower & "'/>"
            End If


            Return S
        End Function

        ''' <summary>
        ''' Shortcut for the thirteen-argument Add_FractionSimple. It passes empty signs, exponents
        ''' and ExtPower, so the row holds a plain PARAM_Subscr cell, NUM_SubNum over
        ''' DENUM_SubDENUM, and the result.
        ''' </summary>
        Public Sub Add_FractionSimple(ByRef PARAM As String, ByRef Subscr As String, ByRef NUM As String, ByRef SubNum As String, ByRef DENUM As String, ByRef SubDENUM As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Add_FractionSimple(PARAM, Subscr, "", NUM, SubNum, "", "", DENUM, SubDENUM, "", "", MyVAL, ENDnote)
        End Sub

        ''' <summary>
        ''' Appends one fraction row in the layout of Return_FractionSimple, wrapped in row tags,
        ''' with an optional result cell. Unlike most builders, no equals sign follows PARAM, and
        ''' PARAM's cell is left out entirely when PARAM is empty. With PARAM, MyVAL and ENDnote all
        ''' empty, the row holds only the fraction.
        ''' </summary>
        Public Sub Add_FractionSimple(ByRef PARAM As String, ByRef Subscr As String, ByRef signsNUM As String, ByRef NUM As String, ByRef SubNum As String, ByRef expNum As String, ByRef signsDEN As String, ByRef DENUM As String, ByRef SubDENUM As String, ByRef expDEN As String, ByRef ExtPower As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>"
            If PARAM <> "" Then
                S &= "<c><x v='" & PARAM & "'/>"
                If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
                S = S & "</c>"
            End If
            If ExtPower <> "" Then S = S & "<x v='['/>"
            S = S & "<f v='0'><n>"

            S = S & "<x v='" & signsNUM & NUM & "'/>"
            If SubNum <> "" Then S = S & "<s v='" & SubNum & "'/>"
            If expNum <> "" Then S = S & "<e v='" & expNum & "'/>"

            S = S & "</n>"
            S = S & "<d>"

            S = S & "<x v='" & signsDEN & DENUM & "'/>"
            If SubDENUM <> "" Then S = S & "<s v='" & SubDENUM & "'/>"
            If expDEN <> "" Then S = S & "<e v='" & expDEN & "'/>"

            S = S & "</d></f>"
            If ExtPower <> "" Then
                S = S & "<x v=']'/>"
                S = S & "<e v='" & ExtPower & "'/>"
            End If
            ' The result cell is written when either the value or the note is non-empty; MyVAL "4"
            ' with ENDnote "" gives "= 4 ".
            If MyVAL <> "" Or ENDnote <> "" Then S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>"

            S = S & "</row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Returns a single-term fraction fragment without appending to MyRow. It holds the
        ''' optional PARAM cell, an optional opening square bracket, and the fraction with one
        ''' signed numerator term and one signed denominator term, each with an optional subscript
        ''' and exponent. When ExtPower is non-empty, a closing bracket with ExtPower as exponent
        ''' follows.
        ''' </summary>
        Public Function Return_FractionSimple(ByRef PARAM As String, ByRef Subscr As String, ByRef signsNUM As String, ByRef NUM As String, ByRef SubNum As String, ByRef expNum As String, ByRef signsDEN As String, ByRef DENUM As String, ByRef SubDENUM As String, ByRef expDEN As String, ByRef ExtPower As String) As String
            Dim S As String
            If PARAM <> "" Then
                S = "<c><x v='" & PARAM & "'/>"
                If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
                S = S & "</c>"
            End If
            If ExtPower <> "" Then S = S & "<x v='['/>"

            S = S & "<f v='0'><n>"

            S = S & "<x v='" & signsNUM & NUM & "'/>"
            If SubNum <> "" Then S = S & "<s v='" & SubNum & "'/>"
            If expNum <> "" Then S = S & "<e v='" & expNum & "'/>"

            S = S & "</n>"
            S = S & "<d>"

            S = S & "<x v='" & signsDEN & DENUM & "'/>"
            If SubDENUM <> "" Then S = S & "<s v='" & SubDENUM & "'/>"
            If expDEN <> "" Then S = S & "<e v='" & expDEN & "'/>"

            S = S & "</d></f>"
            If ExtPower <> "" Then
                S = S & "<x v=']'/>"
                S = S & "<e v='" & ExtPower & "'/>"
            End If
            Return S
        End Function
        ''' <summary>
        ''' Returns the fraction PARAM1_Subscr1 over PARAM2_Subscr2 with an optional leading cell
        ''' holding SIGN and a space. With SIGN empty, the unassigned S concatenates as empty text
        ''' and the fragment starts at the f element.
        ''' </summary>
        Public Function Return_TwoParameterFraction(ByRef SIGN As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String) As String
            Dim S As String
            If SIGN <> "" Then
                S = "<c>"
                S = S & "<x v='" & SIGN & " '/>"
                S = S & "</c>"
            End If
            S = S & "<f v='0'>" &
                    "<n><x v='" & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & PARAM2 & "'/>"
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            S = S & "</d></f>"
            Return S
        End Function
        ''' <summary>
        ''' Returns one cell with the optional PARentheses1, VAL1 with an optional subscript, and
        ''' SIGN, then the fraction PARAM1 over PARAM2 with optional subscripts, then a closing cell
        ''' with PARentheses2 when that is non-empty. With PARentheses1 "(", VAL1 "a", SIGN "+" and
        ''' PARentheses2 ")", the fragment reads as (a + fraction).
        ''' </summary>
        Public Function Return_OneParameterMergeTwoParameterFraction(ByRef PARentheses1 As String, ByRef VAL1 As String, ByRef VAL1sub As String, ByRef SIGN As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef PARentheses2 As String) As String
            Dim S As String = "<c>"
            If PARentheses1 <> "" Then S = S & "<x v='" & PARentheses1 & "'/>"
            S = S & "<x v='" & VAL1 & " '/>"
            If VAL1sub <> "" Then S = S & "<s v='" & VAL1sub & "'/>"
            S = S & "<x v='" & SIGN & " '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & PARAM2 & "'/>"
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            S = S & "</d></f>"
            If PARentheses2 <> "" Then S = S & "<c><x v='" & PARentheses2 & "'/></c>"

            Return S
        End Function

        ''' <summary>
        ''' Same fragment as the nine-argument overload, plus an optional exponent VAL1exp on VAL1,
        ''' placed after its subscript.
        ''' </summary>
        Public Function Return_OneParameterMergeTwoParameterFraction(ByRef PARentheses1 As String, ByRef VAL1 As String, ByRef VAL1sub As String, ByRef SIGN As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef PARentheses2 As String, ByRef VAL1exp As String) As String
            Dim S As String = "<c>"
            If PARentheses1 <> "" Then S = S & "<x v='" & PARentheses1 & "'/>"
            S = S & "<x v='" & VAL1 & " '/>"
            If VAL1sub <> "" Then S = S & "<s v='" & VAL1sub & "'/>"
            If VAL1exp <> "" Then S = S & "<e v='" & VAL1exp & "'/>"
            S = S & "<x v='" & SIGN & " '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & PARAM2 & "'/>"
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            S = S & "</d></f>"
            If PARentheses2 <> "" Then S = S & "<c><x v='" & PARentheses2 & "'/></c>"

            Return S
        End Function
        ''' <summary>
        ''' Returns only the fraction NUM1 over DENUM2, each part with an optional subscript and
        ''' exponent, with no cells around it. The unassigned starting S concatenates as empty text.
        ''' </summary>
        Public Function Return_TwoParameterFractionExtended(ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef DENUM2 As String, ByRef SubDENUM2 As String, ByRef exp2 As String)
            Dim S As String
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENUM2 & "'/>"
            If SubDENUM2 <> "" Then S = S & "<s v='" & SubDENUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "</d></f>"

            Return S
        End Function

        ''' <summary>
        ''' Returns only the fraction NUM1 over the two denominator factors DENUM2 and DENUM3, each
        ''' with an optional subscript and exponent. It matches Add_FractionOneByTwo without the
        ''' lead cell, equals sign or result.
        ''' </summary>
        Public Function Return_FractionOneByTwo(ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef DENUM2 As String, ByRef SubDENUM2 As String, ByRef exp2 As String, ByRef DENUM3 As String, ByRef SubDENUM3 As String, ByRef exp3 As String) As String
            Dim S As String
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENUM2 & "'/>"
            If SubDENUM2 <> "" Then S = S & "<s v='" & SubDENUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "<x v='" & DENUM3 & "'/>"
            If SubDENUM3 <> "" Then S = S & "<s v='" & SubDENUM3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            S = S & "</d></f>"

            Return S
        End Function

        ''' <summary>
        ''' Returns one cell holding VAL1 followed by a space, with an optional subscript and
        ''' exponent. This is the same kind of cell fragment that Add_GenericEquations accepts in
        ''' its term array.
        ''' </summary>
        Public Function Return_OneParameter(ByRef VAL1 As String, ByRef VAL1sub As String, ByRef VAL1exp As String) As String
            Dim S As String = "<c>"
            S = S & "<x v='" & VAL1 & " '/>"
            If VAL1sub <> "" Then S = S & "<s v='" & VAL1sub & "'/>"
            If VAL1exp <> "" Then S = S & "<e v='" & VAL1exp & "'/>"
            S = S & "</c>"
            Return S
        End Function


        ''' <summary>
        ''' Appends PARAM_Subscr = VAL1, then the fraction PARAM1_Subscr1 over PARAM2_Subscr2, then
        ''' the result. There is no sign parameter, so VAL1 carries any operator: VAL1 "2 +" writes
        ''' "= 2 + " before the fraction.
        ''' </summary>
        Public Sub Add_OneParameterPlusTwoParameterFraction(ByRef PARAM As String, ByRef Subscr As String, ByRef VAL1 As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                                       "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= " & VAL1 & " '/></c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & PARAM2 & "'/>"
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr = VAL1_VAL1sub SIGN, then the fraction PARAM1_Subscr1 over
        ''' PARAM2_Subscr2 with v 0, then the result. Everything after VAL1sub is optional, so a
        ''' call that stops after the subscript writes an empty sign and a fraction with empty
        ''' parts.
        ''' </summary>
        Public Sub Add_OneParameterMergeTwoParameterFraction(ByRef PARAM As String, ByRef Subscr As String, ByRef VAL1 As String, ByRef VAL1sub As String, Optional ByRef SIGN As String = "", Optional ByRef PARAM1 As String = "", Optional ByRef Subscr1 As String = "", Optional ByRef PARAM2 As String = "", Optional ByRef Subscr2 As String = "", Optional ByRef MyVAL As String = "", Optional ByRef ENDnote As String = "")
            Dim S As String = "<row>" &
                                    "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= " & VAL1 & " '/>"
            If VAL1sub <> "" Then S = S & "<s v='" & VAL1sub & "'/>"
            S = S & "<x v='" & SIGN & " '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & PARAM2 & "'/>"
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Same layout as the optional overload, but FractionPower goes into the fraction's v
        ''' attribute and every argument is required.
        ''' </summary>
        Public Sub Add_OneParameterMergeTwoParameterFraction(ByRef PARAM As String, ByRef Subscr As String, ByRef VAL1 As String, ByRef VAL1sub As String, ByRef SIGN As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef MyVAL As String, ByRef ENDnote As String, ByRef FractionPower As Integer)
            Dim S As String = "<row>" &
                                    "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= " & VAL1 & " '/>"
            If VAL1sub <> "" Then S = S & "<s v='" & VAL1sub & "'/>"
            S = S & "<x v='" & SIGN & " '/>"
            S = S & "</c>"


            S = S & "<f v='" & FractionPower & "'>" &
                      "<n><x v='" & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & PARAM2 & "'/>"
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Same as Add_OneParameterMergeTwoParameterFraction, plus an optional exponent
        ''' EXP_DENOMINATOR after the denominator's subscript inside the d element.
        ''' </summary>
        Public Sub Add_OneParameterMergeTwoParameterFractionExpDenum(ByRef PARAM As String, ByRef Subscr As String, ByRef VAL1 As String, ByRef VAL1sub As String, ByRef SIGN As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef MyVAL As String, ByRef ENDnote As String, ByRef EXP_DENOMINATOR As String)
            Dim S As String = "<row>" &
                                    "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= " & VAL1 & " '/>"
            If VAL1sub <> "" Then S = S & "<s v='" & VAL1sub & "'/>"
            S = S & "<x v='" & SIGN & " '/>"
            S = S & "</c>"


            S = S & "<f v='0'>" &
                      "<n><x v='" & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & PARAM2 & "'/>"
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            If EXP_DENOMINATOR <> "" Then S = S & "<e v='" & EXP_DENOMINATOR & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Appends PARAM_Subscr = VAL1_VAL1sub SIGN [VAL2_VAL2sub SIGN2 (, then the fraction PARAM1
        ''' over PARAM2. A cell follows that closes the round bracket with the optional EXPout, then
        ''' a result cell whose text starts with "]" to close the square bracket. With SIGN "+",
        ''' VAL2 "b" and SIGN2 "x", the lead cell contains "+ [b" and then "x (".
        ''' </summary>
        Public Sub Add_OneParameterMergeOneParamMergeTwoParameterFraction(ByRef PARAM As String, ByRef Subscr As String, ByRef VAL1 As String, ByRef VAL1sub As String, ByRef VAL2 As String, ByRef VAL2sub As String, ByRef SIGN2 As String, ByRef SIGN As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef EXPout As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                               "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= " & VAL1 & " '/>"
            If VAL1sub <> "" Then S = S & "<s v='" & VAL1sub & "'/>"
            S = S & "<x v='" & SIGN & " [" & VAL2 & "'/>"
            If VAL2sub <> "" Then S = S & "<s v='" & VAL2sub & "'/>"
            S = S & "<x v='" & SIGN2 & " ('/>"
            S = S & "</c>"

            S = S & "<f v='0'>" &
                      "<n><x v='" & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & PARAM2 & "'/>"
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v=')'/>"
            If EXPout <> "" Then S = S & "<e v='" & EXPout & "'/>"
            S = S & "</c>"

            ' The square bracket opened in the lead cell is closed here, at the start of the
            ' result text.
            S = S & "<c><x v=']= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Appends PARAM_Subscr = VAL1_VAL1sub SIGN VAL2_VAL2sub (, then the fraction NUM1 over
        ''' DENUM1 DENUM2. A cell with ")" and the optional EXPout follows, then the result cell
        ''' whose text begins "]= ". Subscripts are written only when non-empty.
        ''' </summary>
        Public Sub Add_OneParameterMergeOneParamTimesOneParameterByTwoFraction(ByRef PARAM As String, ByRef Subscr As String, ByRef VAL1 As String, ByRef VAL1sub As String, ByRef VAL2 As String, ByRef VAL2sub As String, ByRef SIGN As String, ByRef NUM1 As String, ByRef SubscrNUM1 As String, ByRef DENUM1 As String, ByRef SubscrDENUM1 As String, ByRef DENUM2 As String, ByRef SubscrDENUM2 As String, ByRef EXPout As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                               "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= " & VAL1 & " '/>"
            If VAL1sub <> "" Then S = S & "<s v='" & VAL1sub & "'/>"
            S = S & "<x v='" & SIGN & " " & VAL2 & "'/>"
            If VAL2sub <> "" Then S = S & "<s v='" & VAL2sub & "'/>"
            S = S & "<x v=' ('/>"
            S = S & "</c>"

            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubscrNUM1 <> "" Then S = S & "<s v='" & SubscrNUM1 & "'/>"
            S = S & "</n>"

            S = S & "<d><x v='" & DENUM1 & "'/>"
            If SubscrDENUM1 <> "" Then S = S & "<s v='" & SubscrDENUM1 & "'/>"
            S = S & "<x v='" & DENUM2 & "'/>"
            If SubscrDENUM2 <> "" Then S = S & "<s v='" & SubscrDENUM2 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v=')'/>"
            If EXPout <> "" Then S = S & "<e v='" & EXPout & "'/>"
            S = S & "</c>"

            S = S & "<c><x v=']= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Appends PARAM_Subscr = VAL1 VAL2, each with an optional subscript and a trailing space,
        ''' then the fraction NUM1^exp1 over DENUM2, then the result. The two factors and the
        ''' fraction sit side by side with no operator.
        ''' </summary>
        Public Sub Add_TwoParametersTimesTwoParameterFraction(ByRef PARAM As String, ByRef Subscr As String, ByRef VAL1 As String, ByRef SubVal1 As String, ByRef VAL2 As String, ByRef SubVal2 As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef DENUM2 As String, ByRef SubDENUM2 As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                                    "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= " & VAL1 & " '/>"
            If SubVal1 <> "" Then S = S & "<s v='" & SubVal1 & "'/>"
            S = S & "<x v='" & VAL2 & " '/>"
            If SubVal2 <> "" Then S = S & "<s v='" & SubVal2 & "'/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENUM2 & "'/>"
            If SubDENUM2 <> "" Then S = S & "<s v='" & SubDENUM2 & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Writes the symbolic product VAL1 VAL2 times the fraction NUM1 over DENUM2, then the same
        ''' with numbers, then the result. As in the other extended fractions, EXP1val and EXP2val
        ''' appear only when exp1 and exp2 are non-empty.
        ''' </summary>
        Public Sub Add_TwoParametersTimesTwoParameterFractionExtended(ByRef PARAM As String, ByRef Subscr As String, ByRef VAL1 As String, ByRef SubVal1 As String, ByRef VAL2 As String, ByRef SubVal2 As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef DENUM2 As String, ByRef SubDENUM2 As String, ByRef exp2 As String, ByRef MyVAL As String, ByRef ENDnote As String, ByRef VAL1num As Double, ByRef VAL2num As Double, ByRef NUM1val As Double, ByRef EXP1val As Double, ByRef EXP2val As Double, ByRef DENval As Double)
            Dim S As String = "<row>" &
                        "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= " & VAL1 & " '/>"
            If SubVal1 <> "" Then S = S & "<s v='" & SubVal1 & "'/>"
            If VAL2 <> "" Then
                S = S & "<x v='" & VAL2 & " '/>"
                If SubVal2 <> "" Then S = S & "<s v='" & SubVal2 & "'/>"
            End If
            S = S & "</c>"


            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENUM2 & "'/>"
            If SubDENUM2 <> "" Then S = S & "<s v='" & SubDENUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "</d></f>"


            ' An empty VAL2 drops both its symbolic term and the " x VAL2num" part. VAL1num 2 with
            ' VAL2 "b" and VAL2num 3 gives "= 2  x 3", while VAL2 "" gives "= 2 ".
            S = S & "<c><x v='= " & VAL1num & " "
            If VAL2 <> "" Then
                S = S & " x " & VAL2num
            End If
            S = S & "'/></c>"

            S = S & "<f v='0'>" &
  "<n><x v='" & NUM1val & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & EXP1val & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENval & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & EXP2val & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Same as the twenty-argument overload, but FractionPower goes into the v attribute of
        ''' both fractions; that extra argument is what selects this overload.
        ''' </summary>
        Public Sub Add_TwoParametersTimesTwoParameterFractionExtended(ByRef PARAM As String, ByRef Subscr As String, ByRef VAL1 As String, ByRef SubVal1 As String, ByRef VAL2 As String, ByRef SubVal2 As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef DENUM2 As String, ByRef SubDENUM2 As String, ByRef exp2 As String, ByRef MyVAL As String, ByRef ENDnote As String, ByRef VAL1num As Double, ByRef VAL2num As Double, ByRef NUM1val As Double, ByRef EXP1val As Double, ByRef EXP2val As Double, ByRef DENval As Double, FractionPower As Integer)
            Dim S As String = "<row>" &
                        "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= " & VAL1 & " '/>"
            If SubVal1 <> "" Then S = S & "<s v='" & SubVal1 & "'/>"
            If VAL2 <> "" Then
                S = S & "<x v='" & VAL2 & " '/>"
                If SubVal2 <> "" Then S = S & "<s v='" & SubVal2 & "'/>"
            End If
            S = S & "</c>"


            S = S & "<f v='" & FractionPower & "'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENUM2 & "'/>"
            If SubDENUM2 <> "" Then S = S & "<s v='" & SubDENUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "</d></f>"

            S = S & "<c><x v='= " & VAL1num & " "
            If VAL2 <> "" Then

                S = S & " x " & VAL2num
            End If
            S = S & "'/></c>"

            S = S & "<f v='" & FractionPower & "'>" &
  "<n><x v='" & NUM1val & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & EXP1val & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & DENval & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & EXP2val & "'/>"
            S = S & "</d></f>"
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Appends PARAM_Subscr =, then cells holding a fraction a over b with v FractionPower1, an
        ''' opening bracket with c, a literal "+", a fraction d over e f with v FractionPower2, and
        ''' g, then ")= MyVAL ENDnote". Each of a to f has an optional subscript and exponent; g has
        ''' only a subscript. FractionPower1 is an Integer and FractionPower2 is text, both written
        ''' into v as given.
        ''' </summary>
        Public Sub Add_TwoParametersFractionTimesParameterMinusFractionMinusParameter(ByRef PARAM As String, ByRef Subscr As String, ByRef FractionPower1 As Integer, ByRef a As String, ByRef aSUB As String, ByRef aEXP As String, ByRef b As String, ByRef bSUB As String, ByRef bEXP As String, ByRef FractionPower2 As String, ByRef c As String, ByRef cSUB As String, ByRef cEXP As String, ByRef d As String, ByRef dSUB As String, ByRef dEXP As String, ByRef e As String, ByRef eSUB As String, ByRef eEXP As String, ByRef f As String, ByRef fSUB As String, ByRef fEXP As String, ByRef g As String, ByRef gSUB As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String
            S = "<row>"
            S = S & "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= '/>"
            S = S & "</c><c>"
            S = S & "<f v='" & FractionPower1 & "'>" &
                      "<n><x v='" & a & "'/>"
            If aSUB <> "" Then S = S & "<s v='" & aSUB & "'/>"
            If aEXP <> "" Then S = S & "<e v='" & aEXP & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & b & "'/>"
            If bSUB <> "" Then S = S & "<s v='" & bSUB & "'/>"
            If bEXP <> "" Then S = S & "<e v='" & bEXP & "'/>"
            S = S & "</d></f>"
            S = S & "</c>"


            S = S & "<c><x v='(" & c & "'/>"
            If cSUB <> "" Then S = S & "<s v='" & cSUB & "'/>"
            If cEXP <> "" Then S = S & "<e v='" & cEXP & "'/>"
            ' The operator between c and the second fraction is fixed here and does not come from
            ' a parameter.
            S = S & "<x v='+'/>"
            S = S & "</c><c>"
            S = S & "<f v='" & FractionPower2 & "'>" &
                      "<n><x v='" & d & "'/>"
            If dSUB <> "" Then S = S & "<s v='" & dSUB & "'/>"
            If dEXP <> "" Then S = S & "<e v='" & dEXP & "'/>"
            S = S & "</n>"

            S = S & "<d><x v='" & e & "'/>"
            If eSUB <> "" Then S = S & "<s v='" & eSUB & "'/>"
            If eEXP <> "" Then S = S & "<e v='" & eEXP & "'/>"
            S = S & "<x v='" & f & "'/>"
            If fSUB <> "" Then S = S & "<s v='" & fSUB & "'/>"
            If fEXP <> "" Then S = S & "<e v='" & fEXP & "'/>"
            S = S & "</d></f>"
            S = S & "</c>"
            S = S & "<c><x v='" & g & "'/>"
            If gSUB <> "" Then S = S & "<s v='" & gSUB & "'/>"
            S = S & "</c>"
            S = S & "<c><x v=')= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Appends PARAM_Subscr =, then three fractions a/b, c/d and e/f, each with its own v value
        ''' and optional subscripts and exponents, then the result. The fractions are separated by
        ''' cells holding sign2 and sign3.
        ''' </summary>
        Public Sub Add_ThreeFractionsAddSubtract(ByRef PARAM As String, ByRef Subscr As String, ByRef sign1 As String, ByRef FractionPower1 As Integer, ByRef a As String, ByRef aSUB As String, ByRef aEXP As String, ByRef b As String, ByRef bSUB As String, ByRef bEXP As String, ByRef sign2 As String, ByRef FractionPower2 As String, ByRef c As String, ByRef cSUB As String, ByRef cEXP As String, ByRef d As String, ByRef dSUB As String, ByRef dEXP As String, ByRef sign3 As String, ByRef FractionPower3 As String, ByRef e As String, ByRef eSUB As String, ByRef eEXP As String, ByRef f As String, ByRef fSUB As String, ByRef fEXP As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String
            S = "<row>"
            S = S & "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            Dim sign1v As String
            ' Only a minus is shown before the first fraction; any other sign1, including "+",
            ' becomes empty. So sign1 "+" writes "= " and sign1 "-" writes "= -".
            If sign1 = "-" Then sign1v = "-" Else sign1v = ""
            S = S & "<x v='= " & sign1v & "'/>"
            S = S & "</c>"

            S = S & "<f v='" & FractionPower1 & "'>" &
                      "<n><x v='" & a & "'/>"
            If aSUB <> "" Then S = S & "<s v='" & aSUB & "'/>"
            If aEXP <> "" Then S = S & "<e v='" & aEXP & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & b & "'/>"
            If bSUB <> "" Then S = S & "<s v='" & bSUB & "'/>"
            If bEXP <> "" Then S = S & "<e v='" & bEXP & "'/>"
            S = S & "</d></f>"

            S = S & "<c><x v='" & sign2 & "'/>"
            S = S & "</c>"
            S = S & "<f v='" & FractionPower2 & "'>" &
                      "<n><x v='" & c & "'/>"
            If cSUB <> "" Then S = S & "<s v='" & cSUB & "'/>"
            If cEXP <> "" Then S = S & "<e v='" & cEXP & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & d & "'/>"
            If dSUB <> "" Then S = S & "<s v='" & dSUB & "'/>"
            If dEXP <> "" Then S = S & "<e v='" & dEXP & "'/>"
            S = S & "</d></f>"

            S = S & "<c><x v='" & sign3 & "'/>"
            S = S & "</c>"

            S = S & "<f v='" & FractionPower3 & "'>" &
                      "<n><x v='" & e & "'/>"
            If eSUB <> "" Then S = S & "<s v='" & eSUB & "'/>"
            If eEXP <> "" Then S = S & "<e v='" & eEXP & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & f & "'/>"
            If fSUB <> "" Then S = S & "<s v='" & fSUB & "'/>"
            If fEXP <> "" Then S = S & "<e v='" & fEXP & "'/>"
            S = S & "</d></f>"

            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub
        ''' <summary>
        ''' Two-fraction version of Add_ThreeFractionsAddSubtract with the same sign1 rule: a
        ''' leading minus is kept and any other sign1 is dropped. sign2 sits in its own cell between
        ''' a/b and c/d.
        ''' </summary>
        Public Sub Add_TwoFractionsAddSubtract(ByRef PARAM As String, ByRef Subscr As String, ByRef sign1 As String, ByRef FractionPower1 As Integer, ByRef a As String, ByRef aSUB As String, ByRef aEXP As String, ByRef b As String, ByRef bSUB As String, ByRef bEXP As String, ByRef sign2 As String, ByRef FractionPower2 As String, ByRef c As String, ByRef cSUB As String, ByRef cEXP As String, ByRef d As String, ByRef dSUB As String, ByRef dEXP As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String
            S = "<row>"
            S = S & "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            Dim sign1v As String
            If sign1 = "-" Then sign1v = "-" Else sign1v = ""
            S = S & "<x v='= " & sign1v & "'/>"
            S = S & "</c>"

            S = S & "<f v='" & FractionPower1 & "'>" &
                      "<n><x v='" & a & "'/>"
            If aSUB <> "" Then S = S & "<s v='" & aSUB & "'/>"
            If aEXP <> "" Then S = S & "<e v='" & aEXP & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & b & "'/>"
            If bSUB <> "" Then S = S & "<s v='" & bSUB & "'/>"
            If bEXP <> "" Then S = S & "<e v='" & bEXP & "'/>"
            S = S & "</d></f>"

            S = S & "<c><x v='" & sign2 & "'/>"
            S = S & "</c>"
            S = S & "<f v='" & FractionPower2 & "'>" &
                      "<n><x v='" & c & "'/>"
            If cSUB <> "" Then S = S & "<s v='" & cSUB & "'/>"
            If cEXP <> "" Then S = S & "<e v='" & cEXP & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & d & "'/>"
            If dSUB <> "" Then S = S & "<s v='" & dSUB & "'/>"
            If dEXP <> "" Then S = S & "<e v='" & dEXP & "'/>"
            S = S & "</d></f>"

            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub


        ''' <summary>
        ''' Appends every row string of this result, in order, to MyO, which must already exist.
        ''' MyRow itself is unchanged, so calling twice adds the rows twice.
        ''' </summary>
        Public Sub AddToListOfString(ByRef MyO As List(Of String))
            For i As Integer = 0 To MyRow.Count - 1
                MyO.Add(MyRow(i))
            Next
        End Sub

        ''' <summary>
        ''' Turns a two-dimensional table into plain-text rows: the optional title first, then one
        ''' Add_SimpleText row per index of the second dimension, built from the cells along the
        ''' first dimension joined by four spaces. A Nothing table adds nothing, not even the title.
        ''' With bounds (2,1) and cells S(0,0) "L", S(1,0) "5" and S(2,0) "m", the first line is "L
        ''' 5    m".
        ''' </summary>
        Public Sub Add_Table(ByRef S(,) As String, ByRef MyTitle As String)
            If S Is Nothing Then Exit Sub
            If MyTitle <> "" Then Add_SimpleText(MyTitle)
            Dim myLine As String
            Dim coun As Integer
            For i As Integer = 0 To S.GetUpperBound(1)
                coun = 0
                myLine = ""
                ' Starting from first-dimension index 0 avoids a leading separator; the inner loop
                ' adds the separator only before cells 1 onward.
                myLine = S(coun, i)
                For j As Integer = 1 To S.GetUpperBound(0)
                    myLine = myLine & "    " & S(j, i)
                Next
                ' A line is skipped only when it is empty. That happens only for a one-column
                ' table whose cell is empty or Nothing; with two or more columns the separators
                ' keep every line non-empty.
                If myLine <> "" Then
                    ' Apostrophes become backticks because Add_SimpleText puts the line inside a
                    ' single-quoted v attribute, where an apostrophe would end the value early.
                    myLine = myLine.Replace("'", "`")
                    Add_SimpleText(myLine)
                End If

            Next
        End Sub
        ''' <summary>
        ''' Appends PARAM_Subscr =, then the terms from the parallel arrays, each written as sign
        ''' plus term with an optional subscript and exponent, then the result. The terms are placed
        ''' directly in the row rather than in a cell. As with Add_FractionGeneric, the loop follows
        ''' NUM's upper bound, so the other arrays need at least as many elements.
        ''' </summary>
        Public Sub Add_MergeGeneric(ByRef PARAM As String, ByRef Subscr As String, ByRef signsNUM() As String, ByRef NUM() As String, ByRef SubNum() As String, ByRef expNum() As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                              "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= '/>"
            S = S & "</c>"
            For i As Integer = 0 To NUM.GetUpperBound(0)
                S = S & "<x v='" & signsNUM(i) & NUM(i) & "'/>"
                If SubNum(i) <> "" Then S = S & "<s v='" & SubNum(i) & "'/>"
                If expNum(i) <> "" Then S = S & "<e v='" & expNum(i) & "'/>"
            Next i
            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Appends PARAM_Subscr = VAL1_VAL1sub Sign1, then a fraction NUM1 SignNum1 NUM2 over
        ''' DENUM3 SignDenum1 DENUM4. A bracketed cell (VAL2 Sign2 VAL3) with optional subscripts
        ''' follows, then the result.
        ''' </summary>
        Public Sub Add_OneParameterMergeFractionFourParamTimesTwoParamMerge(ByRef PARAM As String, ByRef Subscr As String, ByRef VAL1 As String, ByRef VAL1sub As String, ByRef Sign1 As String, ByRef NUM1 As String, ByRef SubNum1 As String, ByRef exp1 As String, ByRef SignNum1 As String, ByRef NUM2 As String, ByRef SubNUM2 As String, ByRef exp2 As String, ByRef DENUM3 As String, ByRef SubDENUM3 As String, ByRef exp3 As String, ByRef SignDenum1 As String, ByRef DENUM4 As String, ByRef SubDENUM4 As String, ByRef exp4 As String, ByRef VAL2 As String, ByRef VAL2sub As String, ByRef Sign2 As String, ByRef VAL3 As String, ByRef VAL3sub As String, ByRef MyVAL As String, ByRef ENDnote As String)
            Dim S As String = "<row>" &
                                    "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= " & VAL1 & " '/>"
            If VAL1sub <> "" Then S = S & "<s v='" & VAL1sub & "'/>"
            S = S & "<x v='" & Sign1 & " '/>"
            S = S & "</c>"
            S = S & "<f v='0'>" &
                      "<n><x v='" & NUM1 & "'/>"
            If SubNum1 <> "" Then S = S & "<s v='" & SubNum1 & "'/>"
            If exp1 <> "" Then S = S & "<e v='" & exp1 & "'/>"
            ' SignNum1 gets its own x element, written only when non-empty, unlike
            ' Add_FractionTwoByTwo where the sign shares the second term's element.
            If SignNum1 <> "" Then S = S & "<x v='" & SignNum1 & "'/>"
            S = S & "<x v='" & NUM2 & "'/>"
            If SubNUM2 <> "" Then S = S & "<s v='" & SubNUM2 & "'/>"
            If exp2 <> "" Then S = S & "<e v='" & exp2 & "'/>"
            S = S & "</n>"
            S = S & "<d>"
            S = S & "<x v='" & DENUM3 & "'/>"
            If SubDENUM3 <> "" Then S = S & "<s v='" & SubDENUM3 & "'/>"
            If exp3 <> "" Then S = S & "<e v='" & exp3 & "'/>"
            If SignDenum1 <> "" Then S = S & "<x v='" & SignDenum1 & "'/>"
            S = S & "<x v='" & DENUM4 & "'/>"
            If SubDENUM4 <> "" Then S = S & "<s v='" & SubDENUM4 & "'/>"
            If exp4 <> "" Then S = S & "<e v='" & exp4 & "'/>"
            S = S & "</d></f>"

            S = S & "<c><x v='(" & VAL2 & "'/>"
            If VAL2sub <> "" Then S = S & "<s v='" & VAL2sub & "'/>"
            S = S & "<x v='" & Sign2 & " " & VAL3 & " '/>"
            If VAL3sub <> "" Then S = S & "<s v='" & VAL3sub & "'/>"
            S = S & "<x v=')'/>"
            S = S & "</c>"

            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub

        ''' <summary>
        ''' Appends PARAM_Subscr = VAL1_VAL1sub SIGN, then the fraction PARAM1 over PARAM2, then the
        ''' result. A non-empty EXP_FRACTION brackets the fraction: the opening bracket joins the
        ''' lead cell, and a following cell carries the closing bracket with EXP_FRACTION as
        ''' exponent. With EXP_FRACTION empty, neither bracket is written.
        ''' </summary>
        Public Sub Add_OneParameterMergeTwoParameterFractionWithExponent(ByRef PARAM As String, ByRef Subscr As String, ByRef VAL1 As String, ByRef VAL1sub As String, ByRef SIGN As String, ByRef PARAM1 As String, ByRef Subscr1 As String, ByRef PARAM2 As String, ByRef Subscr2 As String, ByRef MyVAL As String, ByRef ENDnote As String, ByRef EXP_FRACTION As String)
            Dim S As String = "<row>" &
                                    "<c><x v='" & PARAM & "'/>"
            If Subscr <> "" Then S = S & "<s v='" & Subscr & "'/>"
            S = S & "<x v='= " & VAL1 & " '/>"
            If VAL1sub <> "" Then S = S & "<s v='" & VAL1sub & "'/>"
            S = S & "<x v='" & SIGN & " '/>"
            If EXP_FRACTION <> "" Then S = S & "<x v='('/>"
            S = S & "</c>"


            S = S & "<f v='0'>" &
                      "<n><x v='" & PARAM1 & "'/>"
            If Subscr1 <> "" Then S = S & "<s v='" & Subscr1 & "'/>"
            S = S & "</n>"
            S = S & "<d><x v='" & PARAM2 & "'/>"
            If Subscr2 <> "" Then S = S & "<s v='" & Subscr2 & "'/>"
            S = S & "</d></f>"
            If EXP_FRACTION <> "" Then

                ' The closing bracket and its exponent share one cell, so the exponent follows the
                ' bracketed fraction rather than the denominator.
                S = S & "<c><x v=')'/> "
                S = S & "<e v='" & EXP_FRACTION & "'/></c>"
            End If

            S = S & "<c><x v='= " & MyVAL & " " & ENDnote & "'/></c>" & "</row>"
            MyRow.Add(S)
        End Sub


    End Class


End Module
