' Converts a hydraulic strut's settings to and from XML. ReadXML walks the child elements of a
' strut node and picks a branch by each element's local name. A branch either assigns a scalar
' property or passes the element's children to a shared helper that fills a nested object: a
' plate/stiffener connection, a connector, a transition list, or, through the imported modules, a
' section, a number list or capacity profiles. Each shared Write helper emits one wrapper element
' with an attribute and then one child element per field, using the element names the matching
' reader looks for. Element order does not matter, and unknown names are skipped.
Imports System.Math
Imports System.Xml
Imports HelixPile.MOD_Struts
Imports HelixPile.MOD_XML

Partial Module MOD_HydraulicStruts

    Partial Class HydraulicStrut

        ''' <summary>
        ''' Expects the child nodes of one strut element. A recognized element overwrites its
        ''' property, a missing element leaves the current value, and a repeated element ends with
        ''' its last value. Nested objects are filled by helpers that take them ByRef; when a
        ''' property is passed ByRef, VB copies the value back into the property after the call.
        ''' </summary>
        Public Sub ReadXML(ByRef wn1 As XmlNodeList)


            For Each xn1 As XmlNode In wn1
                Dim nodeName As String = xn1.LocalName


                Select Case nodeName
                    Case "Name"
                        Me.Name = xn1.InnerText
                    Case "TAG"
                        Me.TAG = xn1.InnerText
                    Case "Manufacturer"
                        Me.Manufacturer = xn1.InnerText
                    Case "MainStrutSection"
                        ' Section reading is done by the imported ReadStrutXML, which receives the
                        ' section element's children.
                        ReadStrutXML(xn1.ChildNodes, Me.MainStrutSection)
                    Case "StartPlate"
                        ReadStrutPlateStiffenerConnection(xn1.ChildNodes, Me.StartPlate)
                    Case "EndPlate"
                        ReadStrutPlateStiffenerConnection(xn1.ChildNodes, Me.EndPlate)
                    Case "StartStrutPlate"
                        ReadStrutPlateStiffenerConnection(xn1.ChildNodes, Me.StartStrutPlate)
                    Case "EndStrutPlate"
                        ReadStrutPlateStiffenerConnection(xn1.ChildNodes, Me.EndStrutPlate)
                    Case "StartConnector"
                        ReadStrutConnector(xn1.ChildNodes, Me.StartConnector)
                    Case "EndConnector"
                        ReadStrutConnector(xn1.ChildNodes, Me.EndConnector)

                    ' These branches assign the raw InnerText. If a property is not a String, VB
                    ' converts the text when it is assigned, and text that cannot be converted
                    ' throws and ends the read.
                    Case "UseJack" : Me.UseJack = (xn1.InnerText)
                    Case "JackType" : Me.JackType = (xn1.InnerText)
                    Case "Lhydraulics" : Me.Lhydraulics = (xn1.InnerText)
                    Case "Ahydraulics" : Me.Ahydraulics = (xn1.InnerText)
                    Case "Efluid" : Me.Efluid = (xn1.InnerText)
                    Case "Dhydraulic" : Me.Dhydraulic = (xn1.InnerText)
                    Case "DhydInner" : Me.DhydInner = (xn1.InnerText)
                    Case "LHydraulicUnit" : Me.LHydraulicUnit = (xn1.InnerText)
                    Case "HYD_Lmax" : Me.HYD_Lmax = (xn1.InnerText)
                    Case "HYD_Lmin" : Me.HYD_Lmin = (xn1.InnerText)
                    Case "HYD_Lout" : Me.HYD_Lout = (xn1.InnerText)
                    Case "NumberOfHydraulicUnits" : Me.NumberOfHydraulicUnits = xn1.InnerText


                    Case "Lconnect" : Me.Lconnect = xn1.InnerText
                    ' Unlike the other helpers, this one receives the STDL node itself rather than
                    ' its ChildNodes.
                    Case "STDL" : ReadDoubleListFromXML(xn1, Me.STDL)
                    Case "TransitionsAreSymmetrical" : Me.TransitionsAreSymmetrical = (xn1.InnerText)
                    ' The transition lists are cleared before they are refilled, so reading
                    ' replaces any transitions already held.
                    Case "LeftTransitions" : ReadStrutTransitionListXML(xn1.ChildNodes, Me.LeftTransitions)
                    Case "RightTransitions" : ReadStrutTransitionListXML(xn1.ChildNodes, Me.RightTransitions)


                    ' CBool accepts the "True"/"False" text that CStr writes. CDbl and CStr both
                    ' follow the current culture, so a file written with a comma decimal separator
                    ' can misread under a culture that uses a dot.
                    Case "HasRatedStrength" : Me.HasRatedStrength = CBool(xn1.InnerText)
                    Case "Pall" : Me.Pall = CDbl(xn1.InnerText)
                    Case "Pyield" : Me.Pyield = CDbl(xn1.InnerText)
                    Case "FySteel" : Me.FySteel = CDbl(xn1.InnerText)
                    Case "CapProfiles" : ReadStrutCapacityEnvelopeProfilesXML(xn1.ChildNodes, Me.CapProfiles)


                End Select

            Next

        End Sub


        ''' <summary>
        ''' Writes a wrapper element named GENNAME with an ID attribute, followed by eleven field
        ''' elements. Their names match the cases in ReadStrutPlateStiffenerConnection, but the ID
        ''' attribute is never read back.
        ''' </summary>
        Public Shared Sub WriteStrutPlateStiffenerConnection(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef p As StrutPlateStiffenerConnection, Optional ByRef ID As String = "info")
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("UsePlate", CStr(p.UsePlate))
            wn.WriteElementString("ShapeType", CStr(p.ShapeType))
            wn.WriteElementString("LstBot", CStr(p.LstBot))
            wn.WriteElementString("LstTop", CStr(p.LstTop))
            wn.WriteElementString("Dstiff1", CStr(p.Dstiff1))
            wn.WriteElementString("tStiff", CStr(p.tStiff))
            wn.WriteElementString("Bpl", CStr(p.Bpl))
            wn.WriteElementString("Dpl", CStr(p.Dpl))
            wn.WriteElementString("Tplate", CStr(p.Tplate))
            wn.WriteElementString("Nstiff", CStr(p.Nstiff))
            wn.WriteElementString("HasStiffeners", CStr(p.HasStiffeners))

            ' Closes the GENNAME element. Without this call, later writes would nest inside this
            ' block.
            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Takes the wrapper's children. Fields whose element is absent keep their current values.
        ''' </summary>
        Public Shared Sub ReadStrutPlateStiffenerConnection(ByRef wn As XmlNodeList, ByRef p As StrutPlateStiffenerConnection)
            For Each xn1 As XmlNode In wn
                Dim nodeName As String = xn1.LocalName

                Select Case nodeName
                    Case "UsePlate" : p.UsePlate = CBool(xn1.InnerText)
                    Case "ShapeType" : p.ShapeType = xn1.InnerText
                    Case "LstBot" : p.LstBot = CDbl(xn1.InnerText)
                    Case "LstTop" : p.LstTop = CDbl(xn1.InnerText)
                    Case "Dstiff1" : p.Dstiff1 = CDbl(xn1.InnerText)
                    Case "tStiff" : p.tStiff = CDbl(xn1.InnerText)
                    Case "Bpl" : p.Bpl = CDbl(xn1.InnerText)
                    Case "Dpl" : p.Dpl = CDbl(xn1.InnerText)
                    Case "Tplate" : p.Tplate = CDbl(xn1.InnerText)
                    ' CInt rounds fractional text to the nearest even integer, so "2.5" stores 2
                    ' and "3.5" stores 4.
                    Case "Nstiff" : p.Nstiff = CInt(xn1.InnerText)
                    Case "HasStiffeners" : p.HasStiffeners = CBool(xn1.InnerText)

                End Select

            Next

        End Sub

        ''' <summary>
        ''' The attribute is named ID1 because a child element named ID already carries p.ID.
        ''' ReadStrutConnector ignores the attribute.
        ''' </summary>
        Public Shared Sub WriteStrutConnector(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef p As StrutConnection, Optional ByRef ID1 As String = "info")


            wn.WriteStartElement(GENNAME)

            wn.WriteAttributeString("ID1", ID1)

            wn.WriteElementString("Type", CStr(p.Type))
            ' p.ID is written without CStr, so it is treated as text directly.
            wn.WriteElementString("ID", p.ID)
            wn.WriteElementString("tP", CStr(p.tP))
            wn.WriteElementString("D", CStr(p.D))
            wn.WriteElementString("B", CStr(p.B))
            wn.WriteElementString("Npl_Start", CStr(p.Npl_Start))
            wn.WriteElementString("Npl_Strut", CStr(p.Npl_Strut))

            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Mirrors WriteStrutConnector field by field. Npl_Start and Npl_Strut go through CInt,
        ''' which rounds any fractional text.
        ''' </summary>
        Public Shared Sub ReadStrutConnector(ByRef wn As XmlNodeList, ByRef p As StrutConnection)
            For Each xn1 As XmlNode In wn
                Dim nodeName As String = xn1.LocalName

                Select Case nodeName
                    Case "Type" : p.Type = xn1.InnerText
                    Case "ID" : p.ID = xn1.InnerText
                    Case "tP" : p.tP = CDbl(xn1.InnerText)
                    Case "D" : p.D = CDbl(xn1.InnerText)
                    Case "B" : p.B = CDbl(xn1.InnerText)
                    Case "Npl_Start" : p.Npl_Start = CInt(xn1.InnerText)
                    Case "Npl_Strut" : p.Npl_Strut = CInt(xn1.InnerText)


                End Select

            Next

        End Sub

        ''' <summary>
        ''' Writes a wrapper element and then one StrutTransition element per list item, in list
        ''' order. The items are always tagged "info", whatever ID1 the caller passed. An empty list
        ''' produces an empty wrapper, which reads back as an empty list.
        ''' </summary>
        Public Shared Sub WriteStrutTransitionListToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef p As List(Of StrutTransition), Optional ByRef ID1 As String = "info")
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID1", ID1)
            Dim i As Integer = -1
            For Each pr As StrutTransition In p
                i += 1
                ' The element name must stay "StrutTransition" because ReadStrutTransitionListXML
                ' only picks up children with that name.
                WriteStrutTransitionToXML(wn, "StrutTransition", pr, "info")
            Next

            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Writes twenty-two field elements inside a GENNAME wrapper. These names are what
        ''' ReadStrutTransitionXML receives for each item.
        ''' </summary>
        Public Shared Sub WriteStrutTransitionToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef p As StrutTransition, Optional ByRef ID1 As String = "info")


            wn.WriteStartElement(GENNAME)

            wn.WriteAttributeString("ID1", ID1)

            wn.WriteElementString("ID", p.ID)

            wn.WriteElementString("ShapeType", CStr(p.ShapeType))
            wn.WriteElementString("L", CStr(p.L))
            wn.WriteElementString("Dstart", CStr(p.Dstart))
            wn.WriteElementString("Dend", CStr(p.Dend))
            wn.WriteElementString("Bstart", CStr(p.Bstart))
            wn.WriteElementString("Bend", CStr(p.Bend))
            wn.WriteElementString("ConnectionFlangeStart", CStr(p.ConnectionFlangeStart))
            wn.WriteElementString("ConnectionFlangeEnd", CStr(p.ConnectionFlangeEnd))
            wn.WriteElementString("tFlanges", CStr(p.tFlanges))
            wn.WriteElementString("t", CStr(p.t))
            wn.WriteElementString("HasStiffenersStart", CStr(p.HasStiffenersStart))
            wn.WriteElementString("HasStiffenersEnd", CStr(p.HasStiffenersEnd))
            ' The element name is spelled "StiffennersConnect", and any reader must use the same
            ' spelling.
            wn.WriteElementString("StiffennersConnect", CStr(p.StiffennersConnect))
            wn.WriteElementString("Lstiff1", CStr(p.Lstiff1))
            wn.WriteElementString("Lstiff2", CStr(p.Lstiff2))
            wn.WriteElementString("Dstiff1", CStr(p.Dstiff1))
            wn.WriteElementString("Dstiff2", CStr(p.Dstiff2))
            wn.WriteElementString("Tstiff", CStr(p.Tstiff))
            wn.WriteElementString("Nstiffeners", CStr(p.Nstiffeners))
            wn.WriteElementString("Nitems", CStr(p.Nitems))
            wn.WriteElementString("Offset", CStr(p.Offset))

            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Rebuilds the list from the wrapper's children. Only elements named StrutTransition
        ''' become items, so a wrapper with three of them plus one other element gives a list of
        ''' three.
        ''' </summary>
        Public Shared Sub ReadStrutTransitionListXML(ByRef wn As XmlNodeList, ByRef p As List(Of StrutTransition))
            p.Clear()
            For Each xn1 As XmlNode In wn
                Dim nodeName As String = xn1.LocalName

                Select Case nodeName
                    Case "StrutTransition"
                        ' A new object is created for each element so that list entries never
                        ' share one instance.
                        Dim P0 As New StrutTransition
                        ReadStrutTransitionXML(xn1.ChildNodes, P0)
                        p.Add(P0)
                End Select

            Next

        End Sub


    End Class


End Module
