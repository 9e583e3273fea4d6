' Builds a results grid for a list of wale beams, rescales their stored lengths and forces, and
' writes wale beams and wale supports to XML and reads them back.
' CreateResultsTableAllWalesCurrentDS fills a two-dimensional string array with language-dependent
' headers in column 0 and one column per wale, drawing section names, wall names and stage names
' from the lists and the design section passed in. Each list writer wraps its items in an element
' named by the caller, with ID "list", and gives each item a sequential ID. The matching list
' readers clear the target list and rebuild it from child elements with the expected item name.
' WaleBeam.ReadXML sizes its per-stage arrays from the nStages element, so that element has to
' come before the StageParam elements, which is the order WriteToXML writes them in.
Partial Module MOD_WaleBeams

    Partial Public Class WaleBeam


        ''' <summary>
        ''' S gets 19 rows (0 to 18), with headers in column 0 and wale i in column i + 1; for
        ''' example, 3 wales give n = 2, ReDim S(18, 3), and data in columns 1 to 3. The stage upper
        ''' bound k is read from the first wale only and is used to index IsActive for every wale.
        ''' </summary>
        Public Sub CreateResultsTableAllWalesCurrentDS(ByRef W1 As List(Of WaleBeam), ByRef S As String(,), ByRef WLS As List(Of WaleSection), ByRef DS As DesignSection)
            Dim j, i, n, iStage, k As Integer
            Dim bIsActive As Boolean = False
            n = W1.Count - 1
            ' An empty list leaves n = -1 and k = 0, so S becomes S(18, 0) with headers only and
            ' the fill loop is skipped.
            If W1.Count = 0 Then n = -1 Else k = W1(0).IsActive.GetUpperBound(0)
            Dim unitF As String = " (" & DS.ProjectInfo.UnitF & ")"
            Dim unitM As String = " (" & DS.ProjectInfo.UnitM & ")"
            Dim UnitL As String = " (" & DS.ProjectInfo.UnitL & ")"
            ' ReDim without Preserve throws away whatever the caller's array held before.
            ReDim S(18, n + 1)
            ' LangNumber 1 selects the Italian headers; any other value gives English. The unit
            ' strings already hold a leading space and parentheses.
            If LangNumber = 1 Then
                S(0, 0) = "Wale beam"
                S(1, 0) = "X " & UnitL
                S(2, 0) = "Z " & UnitL
                S(3, 0) = "Angolo (°)"
                S(4, 0) = "Sezione"
                S(5, 0) = "Support index"
                S(6, 0) = "Paratia"
                S(7, 0) = "Tipo di carico"
                S(8, 0) = "Lunbraced strong" & UnitL
                S(9, 0) = "Lunbraced weak" & UnitL
                S(10, 0) = "Fase critica"
                S(11, 0) = "TSF STR critico"
                S(12, 0) = "TSF momento"
                S(13, 0) = "TSF taglio"
                S(14, 0) = "Momento max XX" & unitM
                S(15, 0) = "Momento max YY" & unitM
                S(16, 0) = "N max " & unitF
                S(17, 0) = "Taglio massimo XX" & unitF
                S(18, 0) = "Taglio massimo YY" & unitF
            Else
                S(0, 0) = "Wale beam"
                S(1, 0) = "X " & UnitL
                S(2, 0) = "Z " & UnitL
                S(3, 0) = "Angle (deg)"
                S(4, 0) = "Wale section"
                S(5, 0) = "Support index"
                S(6, 0) = "Wall supported"
                S(7, 0) = "Loading type"
                S(8, 0) = "Lunbraced strong" & UnitL
                S(9, 0) = "Lunbraced weak" & UnitL
                S(10, 0) = "Critical stage"
                S(11, 0) = "Critical STR Ratio"
                S(12, 0) = "RAT Moment"
                S(13, 0) = "RAT Shear"
                S(14, 0) = "Max. Moment XX" & unitM
                S(15, 0) = "Max. Moment YY" & unitM
                S(16, 0) = "Max. Axial" & unitF
                S(17, 0) = "Max. Shear XX" & unitF
                S(18, 0) = "Max. Shear YY" & unitF
            End If
            If n >= 0 Then
                For i = 0 To n
                    j = i + 1
                    'for each wale we check if at least one stage is active:
                    bIsActive = False
                    ' The search stops at the first active stage, because one active stage is
                    ' enough to report the wale.
                    For iStage = 0 To k
                        If W1(i).IsActive(iStage) Then
                            bIsActive = True
                            Exit For
                        End If
                    Next
                    S(0, j) = W1(i).Name
                    ' The rounded numbers are stored in a String array, so they are converted to
                    ' text on assignment.
                    S(1, j) = Math.Round(W1(i).x, 3)
                    S(2, j) = Math.Round(W1(i).z, 3)
                    S(3, j) = Math.Round(W1(i).Angle, 2)
                    ' Index selects the section in WLS and Wallindex selects the wall in
                    ' DS.MyWall, so both must be valid indexes into those lists.
                    S(4, j) = WLS(W1(i).Index).Name
                    S(5, j) = W1(i).Supportindex
                    S(6, j) = DS.MyWall(W1(i).Wallindex).Name
                    ' "Not used" stays as the loading type only when no stage is active.
                    S(7, j) = "Not used"
                    If bIsActive Then

                        If Not W1(i).IsPointLoad Then
                            S(7, j) = "Uniform " & W1(i).BaseType
                        Else
                            S(7, j) = "Point " & W1(i).BaseType
                        End If

                        S(8, j) = Math.Round(W1(i).Lx, 3)
                        S(9, j) = Math.Round(W1(i).LunbracedY, 3)
                        ' The critical stage is shown as its index followed by the stage name, for
                        ' example "2: " plus the name of DS.Stages(2).
                        S(10, j) = W1(i).iSTmaxCHK & ": " & DS.Stages(W1(i).iSTmaxCHK).Name
                        S(11, j) = Math.Round(W1(i).StressCheckmax, 3)
                        S(12, j) = Math.Round(W1(i).StressCheckMmax, 3)
                        S(13, j) = Math.Round(W1(i).StressCheckVmax, 3)
                        ' Moments, axial force and shears are all rounded to the same RoundM digit
                        ' count.
                        S(14, j) = Math.Round(W1(i).MxxMax, DS.ProjectInfo.RoundM)
                        S(15, j) = Math.Round(W1(i).MyyMax, DS.ProjectInfo.RoundM)
                        S(16, j) = Math.Round(W1(i).Pmax, DS.ProjectInfo.RoundM)
                        S(17, j) = Math.Round(W1(i).VxxMax, DS.ProjectInfo.RoundM)
                        S(18, j) = Math.Round(W1(i).VyyMax, DS.ProjectInfo.RoundM)
                    Else
                        ' For an inactive wale, rows 8 to the last row all get "N/A". iStage is
                        ' reused here as a row counter.
                        For iStage = 8 To S.GetUpperBound(0)
                            S(iStage, j) = "N/A"
                        Next
                    End If
                Next
            End If
        End Sub

    End Class

    Partial Public Class WaleBeam

        ''' <summary>
        ''' Only x, z, LuserY and tempXface are multiplied by the length factor, and only Nuser by
        ''' the force factor. Lx, LunbracedY, Ltotal and P are left as they are, and calling this
        ''' twice applies the factors twice.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, DoRound As Boolean)
            x *= U.L
            z *= U.L
            LuserY *= U.L
            Nuser *= U.F
            tempXface *= U.L
            If DoRound Then
                x = Math.Round(x, U.rL)
                z = Math.Round(z, U.rL)
                LuserY = Math.Round(LuserY, U.rL)
                Nuser = Math.Round(Nuser, U.rF)
                tempXface = Math.Round(tempXface, U.rL)
            End If
        End Sub
        ''' <summary>
        ''' Wales get IDs "0", "1", … in list order inside a GENNAME element that ReadXMLList reads
        ''' from its child nodes.
        ''' </summary>
        Public Shared Sub WriteToList(ByRef w As Xml.XmlWriter, ByRef L As List(Of WaleBeam), ByRef GENNAME As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            Dim i As Integer = -1
            For Each W1 As WaleBeam In L
                i += 1
                W1.WriteToXML(w, CStr(i))
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' nStages is the upper bound of IsActive, not its count: 4 stages give nStages = 3, and
        ''' the loop writes 4 StageParam elements. P is read with the same indexes, so it must be at
        ''' least as long as IsActive.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ID As String)


            Dim i, nStages As Integer
            w.WriteStartElement("WaleBeam")
            w.WriteAttributeString("ID", ID)
            nStages = Me.IsActive.GetUpperBound(0)
            w.WriteElementString("x", x)
            w.WriteElementString("Name", Name)
            w.WriteElementString("z", z)
            w.WriteElementString("BaseType", BaseType)
            w.WriteElementString("IsPointLoad", IsPointLoad)
            w.WriteElementString("Index", Index)
            w.WriteElementString("Angle", Angle)
            w.WriteElementString("Wallindex", Wallindex)
            w.WriteElementString("Supportindex", Supportindex)
            w.WriteElementString("Ntype", Ntype)
            w.WriteElementString("Nuser", Nuser)
            w.WriteElementString("Npercent", Npercent)
            w.WriteElementString("LunbracedY", LunbracedY)
            w.WriteElementString("Ltotal", Ltotal)
            w.WriteElementString("Lx", Lx)
            w.WriteElementString("LuserY", LuserY)
            w.WriteElementString("tempXface", tempXface)
            w.WriteElementString("WalerSectionType", WalerSectionType)
            w.WriteElementString("TypeUnbracedY", TypeUnbracedY)
            w.WriteElementString("SupportOffset", SupportOffset)
            w.WriteStartElement("StageParameters")
            ' The bound is written both as an attribute and as an element, but ReadXML reads only
            ' the nStages element.
            w.WriteAttributeString("Stages", nStages)
            w.WriteElementString("nStages", nStages)
            For i = 0 To nStages
                w.WriteStartElement("StageParam")
                w.WriteAttributeString("ID", i)
                w.WriteElementString("IsActive", IsActive(i))
                w.WriteElementString("P", P(i))
                w.WriteEndElement() 'stageparam

            Next
            w.WriteEndElement() 'Stageparameters

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Children other than WaleBeam are ignored, and each WaleBeam element's child nodes are
        ''' handed to ReadXML.
        ''' </summary>
        Public Shared Sub ReadXMLList(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of WaleBeam))
            L.Clear()
            For Each xn0 As Xml.XmlNode In wn
                Select Case xn0.LocalName
                    Case "WaleBeam"

                        Dim W1 As New WaleBeam
                        W1.ReadXML(xn0.ChildNodes)
                        L.Add(W1)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Elements are matched by local name in any order. A missing element leaves the field at
        ''' its current value, and InnerText is converted implicitly to the field's type.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)

            Dim i As Integer

            For Each xn0 As Xml.XmlNode In wn

                Select Case xn0.LocalName
                    Case "x"
                        x = xn0.InnerText
                    Case "Name"
                        Name = xn0.InnerText
                    Case "z"
                        z = xn0.InnerText
                    Case "BaseType"
                        BaseType = xn0.InnerText
                    Case "IsPointLoad"
                        IsPointLoad = xn0.InnerText
                    Case "Index"
                        Index = xn0.InnerText
                    Case "Angle"
                        Angle = xn0.InnerText
                    Case "Wallindex"
                        Wallindex = xn0.InnerText
                    Case "Supportindex"
                        Supportindex = xn0.InnerText
                    Case "Ntype"
                        Ntype = xn0.InnerText
                    Case "Nuser"
                        Nuser = xn0.InnerText

                    Case "Npercent"
                        Npercent = xn0.InnerText
                    Case "LunbracedY"
                        LunbracedY = xn0.InnerText
                    Case "Ltotal"
                        Ltotal = xn0.InnerText
                    Case "Lx"
                        Lx = xn0.InnerText
                    Case "LuserY"
                        LuserY = xn0.InnerText
                    Case "tempXface"
                        tempXface = xn0.InnerText
                    Case "WalerSectionType"
                        WalerSectionType = xn0.InnerText
                    Case "TypeUnbracedY"
                        TypeUnbracedY = xn0.InnerText
                    Case "SupportOffset"
                        SupportOffset = xn0.InnerText
                    Case "StageParameters"
                        ' i counts StageParam elements in document order and starts at -1, so the
                        ' first one fills index 0; the ID attribute is not read.
                        i = -1
                        For Each s As Xml.XmlNode In xn0.ChildNodes


                            Select Case s.LocalName

                                Case "nStages"
                                    Dim nStages As Integer = s.InnerText
                                    ' ReDim without Preserve resets both arrays to the written
                                    ' upper bound, which gives back the length WriteToXML had. A
                                    ' StageParam that came before nStages would index into arrays
                                    ' not yet sized to match.
                                    ReDim IsActive(nStages)
                                    ReDim P(nStages)
                                Case "StageParam"

                                    ' i is advanced before the children are read, even when a
                                    ' StageParam has no IsActive or P child, so positions stay
                                    ' aligned with the written order.
                                    i += 1 : For Each xs As Xml.XmlNode In s.ChildNodes
                                        Select Case xs.LocalName


                                            Case "IsActive"
                                                IsActive(i) = CBool(xs.InnerText)
                                            Case "P"
                                                P(i) = CDbl(xs.InnerText)

                                        End Select
                                    Next
                            End Select
                        Next


                End Select

            Next


        End Sub


    End Class
    Partial Public Class WaleSupport

        ''' <summary>
        ''' The constants are grouped by prefix to match the Type, BendingType and RadiusType
        ''' fields.
        ''' </summary>
        Public Const TYPE_Box As Integer = 0
        Public Const TYPE_Circular As Integer = 1
        Public Const TYPE_CircularFULL As Integer = 2
        Public Const BendingType_SimpleSpan As Integer = 0
        Public Const BendingType_FixedEnds As Integer = 1
        Public Const RadiusType_Auto As Integer = 0
        Public Const RadiusType_User As Integer = 1

        Public Name As String


        Public Type As Integer

        Public L, B As Double

        Public Lv As Double

        Public BendingType As Integer

        Public RadiusType As Integer

        Public R As Double

        Public StiffModifySteel, StiffModifyConc As Double

        Public eccPercent, eccMin As Double

        Public SectionIndex As Integer

        Public UseHydraulicWalers As Boolean

        Public Sub New()


        End Sub
        ''' <summary>
        ''' The parameter order here (name before list) differs from WaleBeam.WriteToList. Each item
        ''' is written as a "WaleSupport" element, the name ReadXMLlist looks for, and the integer
        ''' counter i is converted to a string for the ID.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of WaleSupport))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "list")
            Dim i As Integer = -1
            For Each x As WaleSupport In L
                i += 1
                x.WriteToXML(wn, "WaleSupport", i)
            Next
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The list is cleared first, so an empty node list leaves it empty. Only WaleSupport
        ''' children are turned into objects, in document order.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of WaleSupport))
            L.Clear()
            For Each xn0 As Xml.XmlNode In wn
                Select Case xn0.LocalName
                    Case "WaleSupport"

                        Dim W1 As New WaleSupport
                        W1.ReadXML(xn0.ChildNodes)
                        L.Add(W1)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' The element name comes from GENNAME and the fields are written in a fixed order, each
        ''' value converted implicitly to text.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)


            wn.WriteElementString("Name", Name)
            wn.WriteElementString("Type", Type)
            wn.WriteElementString("L", L)
            wn.WriteElementString("B", B)
            wn.WriteElementString("Lv", Lv)
            wn.WriteElementString("BendingType", BendingType)
            wn.WriteElementString("RadiusType", RadiusType)
            wn.WriteElementString("R", R)
            wn.WriteElementString("StiffModifySteel", StiffModifySteel)
            wn.WriteElementString("StiffModifyConc", StiffModifyConc)
            wn.WriteElementString("eccPercent", eccPercent)
            wn.WriteElementString("eccMin", eccMin)
            wn.WriteElementString("SectionIndex", SectionIndex)
            wn.WriteElementString("UseHydraulicWalers", UseHydraulicWalers)
            wn.WriteEndElement()
        End Sub

    End Class

End Module
