' Saves a helical anchor's section, plate, pipe, configuration, concrete and fin data as one XML
' element and rebuilds it from that element, plus two helpers that summarize the helices.
' WriteToXML writes child elements in a fixed order under a HelicalSection element. ReadFromXML
' picks each child by its name, so order mostly does not matter. The exception is that Nplates
' must come before Plates. After the loop, missing values for Fc, Ec and PerimeterUser are filled
' in from Fy, E and Dp. The two Return_ helpers read MyPlates, Nhelix and UseDifferentPlates as
' set by the reader or the caller.
Imports ZedGraph
Imports MathNet.Numerics.LinearAlgebra
Imports OpenTK.Platform.Windows

Partial Module MOD_Helical


    Partial Public Class Helical_Anchor

        ''' <summary>
        ''' Numbers and booleans become element text through VB's implicit conversion to String.
        ''' ReadFromXML parses them back with CDbl, CInt and CBool under the same element names.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As Xml.XmlWriter, ByRef ID As String)

            x.WriteStartElement("HelicalSection")
            x.WriteAttributeString("ID", ID)

            ' The unit system comes from the project, not from the anchor. ReadFromXML hands it
            ' back through its ByRef UnitSystem argument so the configuration reader can use it.
            x.WriteElementString("UnitSystem", Project3D.GeneralInfo.UnitSystem)
            x.WriteElementString("Name", Name)
            x.WriteElementString("MAN", MAN)
            x.WriteElementString("TEL", TEL)
            x.WriteElementString("WEB", WEB)
            x.WriteElementString("Dp", Dp)
            x.WriteElementString("Tp", Tp)
            x.WriteElementString("A", A)
            x.WriteElementString("I", I)
            x.WriteElementString("Sxx", Sxx)
            x.WriteElementString("Sxy", Sxy)
            x.WriteElementString("Zxx", Zxx)
            x.WriteElementString("r", r)
            x.WriteElementString("J", J)
            x.WriteElementString("Ty", Ty)
            x.WriteElementString("Tplastic", Tplastic)
            x.WriteElementString("UseDifferentPlates", UseDifferentPlates)

            ' Np is the upper bound, not the count, so three plates store Nplates as 2. The
            ' reader's ReDim MyPlates(2) then recreates slots 0 to 2. Each plate is written with
            ' its index as its ID.
            Dim Np As Integer = MyPlates.GetUpperBound(0)
            x.WriteElementString("Nplates", Np)
            x.WriteStartElement("Plates")
            For k As Integer = 0 To Np
                MyPlates(k).WriteToXML(x, k)
            Next
            x.WriteEndElement()

            x.WriteElementString("Nhelix", Nhelix)
            x.WriteElementString("InitialOffset", InitialOffset)
            x.WriteElementString("Fy", Fy)
            x.WriteElementString("Fu", Fu)
            x.WriteElementString("E", E)
            x.WriteElementString("QuT", QuT)
            x.WriteElementString("Qshaft", Qshaft)
            x.WriteElementString("kT", kT)
            x.WriteElementString("TorqueRating", TorqueRating)
            x.WriteElementString("SectionType", SectionType)

            x.WriteElementString("PlateShape", PlateShape)
            x.WriteElementString("Fc", Fc)
            x.WriteElementString("Ec", Ec)

            x.WriteElementString("HasMechanicalConnection", HasMechanicalConnection)
            x.WriteElementString("QyMechanical", QyMechanical)
            x.WriteElementString("PerimeterUser", PerimeterUser)

            x.WriteElementString("HasExternalPipe", HasExternalPipe)
            ' The external pipe values are always written, even when HasExternalPipe is False. The
            ' ExternalPile_ prefix must match the names in ReadFromXML's cases.
            x.WriteElementString("ExternalPile_Dp", ExternalPipe.Dp)
            x.WriteElementString("ExternalPile_Tp", ExternalPipe.Tp)
            x.WriteElementString("ExternalPile_A", ExternalPipe.A)
            x.WriteElementString("ExternalPile_I", ExternalPipe.I)
            x.WriteElementString("ExternalPile_Sxx", ExternalPipe.Sxx)
            x.WriteElementString("ExternalPile_Zxx", ExternalPipe.Zxx)
            x.WriteElementString("ExternalPile_r", ExternalPipe.r)
            x.WriteElementString("ExternalPile_J", ExternalPipe.J)

            x.WriteStartElement("HelicalPileConfigurations")
            ' The ID attribute holds the number of configurations. The reader shown counts the
            ' child elements instead and does not read this attribute.
            x.WriteAttributeString("ID", HelicalPlateConfigs.Count)
            If HelicalPlateConfigs.Count > 0 Then
                For k As Integer = 0 To HelicalPlateConfigs.Count - 1
                    HelicalPlateConfigs(k).WriteToXML(x, k.ToString)
                Next
            End If
            x.WriteEndElement()

            x.WriteElementString("HasExternalRC", HasExternalRC)
            ' The RC element is written only when RC exists. ReadFromXML sets RC.Type before its
            ' loop, so it needs RC to already be created.
            If RC IsNot Nothing Then
                RC.WriteConcreteSectionToXML(x, "RC", "RC")
            End If

            x.WriteElementString("HasFins", HasFins)
            ' The fin data is always written. ReadFromXML passes the children of the element named
            ' MyFins to MyFin.ReadXML.
            MyFin.WriteToXML(x, "FinArrange", "MyFins")

            x.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Flags and lists are reset before the loop, so elements missing from older files leave
        ''' known defaults in place. UnitSystem is ByRef, which lets the caller see the file's unit
        ''' system after the read.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xL As Xml.XmlNode, ByRef UnitSystem As Integer)
            SectionType = 0
            Dim PerimeterUserDefined As Boolean = False
            HasMechanicalConnection = False
            HasExternalPipe = False
            HelicalPlateConfigs.Clear()
            PlateShape = 0

            ' Marking the concrete as none means a file without an RC element reads as having no
            ' concrete section. Otherwise a value left over from earlier would stay.
            RC.Type = ConcreteSection.ConcreteSectionType.None_Concrete
            For Each x As Xml.XmlNode In xL.ChildNodes
                Select Case x.LocalName
                    Case "Name"
                        Name = x.InnerText
                    Case "MAN"
                        MAN = x.InnerText
                    Case "TEL"
                        TEL = x.InnerText
                    Case "WEB"
                        WEB = x.InnerText
                    Case "UnitSystem"
                        UnitSystem = CInt(x.InnerText)
                    Case "Dp"
                        Dp = CDbl(x.InnerText)
                    Case "Tp"
                        Tp = CDbl(x.InnerText)
                    Case "A"
                        A = CDbl(x.InnerText)
                    Case "I"
                        I = CDbl(x.InnerText)
                    Case "Sxx"
                        Sxx = CDbl(x.InnerText)
                    Case "Sxy"
                        Sxy = CDbl(x.InnerText)
                    Case "Zxx"
                        Zxx = CDbl(x.InnerText)
                    Case "r"
                        r = CDbl(x.InnerText)
                    Case "J"
                        J = CDbl(x.InnerText)
                    Case "Ty"
                        Ty = CDbl(x.InnerText)
                    Case "Tplastic"
                        Tplastic = CDbl(x.InnerText)
                    Case "UseDifferentPlates"
                        UseDifferentPlates = CBool(x.InnerText)
                    Case "Nplates"
                        ' The array is sized here, before the Plates case fills it. If Plates came
                        ' before Nplates, MyPlates would keep its earlier size.
                        Dim Np As Integer = CInt(x.InnerText)
                        ReDim MyPlates(Np)
                    Case "Plates"
                        Dim idx As Integer
                        For Each xC As Xml.XmlNode In x.ChildNodes
                            Select Case xC.LocalName
                                Case "HelicalPlate"
                                    ' The ID attribute picks the slot. An ID larger than the
                                    ' Nplates bound raises an out-of-range error.
                                    idx = CInt(xC.Attributes("ID").InnerText)
                                    MyPlates(idx) = New Helical_Plate()
                                    MyPlates(idx).ReadFromXML(xC)
                            End Select
                        Next

                    Case "Nhelix"
                        Nhelix = CInt(x.InnerText)
                    Case "InitialOffset"
                        InitialOffset = CDbl(x.InnerText)
                    Case "Fy"
                        Fy = CDbl(x.InnerText)
                    Case "Fu"
                        Fu = CDbl(x.InnerText)
                    Case "E"
                        E = CDbl(x.InnerText)
                    Case "QuT"
                        QuT = CDbl(x.InnerText)
                    Case "Qshaft"
                        Qshaft = CDbl(x.InnerText)
                    Case "kT"
                        kT = CDbl(x.InnerText)
                    Case "TorqueRating"
                        TorqueRating = CDbl(x.InnerText)
                    ' An older element that maps True to SectionType 1. A SectionType element that
                    ' comes later in the file overrides it.
                    Case "IsSquareShaft"
                        If CBool(x.InnerText) = True Then SectionType = 1
                    Case "SectionType"
                        SectionType = CInt(x.InnerText)
                    Case "PlateShape"
                        PlateShape = CInt(x.InnerText)
                    Case "Fc"
                        Fc = CDbl(x.InnerText)
                    Case "Ec"
                        Ec = CDbl(x.InnerText)
                    Case "HasMechanicalConnection"
                        HasMechanicalConnection = CBool(x.InnerText)
                    Case "QyMechanical"
                        QyMechanical = CDbl(x.InnerText)

                    ' This records that a perimeter was stored, so the default calculation after
                    ' the loop is skipped.
                    Case "PerimeterUser"
                        PerimeterUserDefined = True
                        PerimeterUser = CDbl(x.InnerText)
                    Case "HasExternalPipe"
                        HasExternalPipe = CBool(x.InnerText)
                    Case "ExternalPile_Dp"
                        ExternalPipe.Dp = CDbl(x.InnerText)
                    Case "ExternalPile_Tp"
                        ExternalPipe.Tp = CDbl(x.InnerText)
                    Case "ExternalPile_A"
                        ExternalPipe.A = CDbl(x.InnerText)
                    Case "ExternalPile_I"
                        ExternalPipe.I = CDbl(x.InnerText)
                    Case "ExternalPile_Sxx"
                        ExternalPipe.Sxx = CDbl(x.InnerText)
                    Case "ExternalPile_Zxx"
                        ExternalPipe.Zxx = CDbl(x.InnerText)
                    Case "ExternalPile_r"
                        ExternalPipe.r = CDbl(x.InnerText)
                    Case "ExternalPile_J"
                        ExternalPipe.J = CDbl(x.InnerText)
                    Case "HelicalPileConfigurations"
                        ' UnitSystem is normally already set here, because WriteToXML writes it as
                        ' the first child.
                        ReadHelicalPileConfigurationsXML(x, UnitSystem)
                    Case "HasExternalRC"
                        HasExternalRC = CBool(x.InnerText)
                    Case "RC"
                        Call RC.ReadConcreteSectionXML(x, 20)
                    Case "HasFins"
                        HasFins = CBool(x.InnerText)
                    Case "MyFins"
                        Call MyFin.ReadXML(x.ChildNodes)
                End Select
            Next
            ' An Fc of zero, missing or stored, becomes Fy/20 rounded to RoundF decimals. For
            ' example, Fy 50 gives Fc 2.5.
            If Fc = 0 Then
                Fc = System.Math.Round(Fy / 20, Project3D.GeneralInfo.RoundF)
            End If

            ' An Ec of zero becomes E/8. For example, E 29000 gives Ec 3625.
            If Ec = 0 Then ' fix old foundation files
                Ec = System.Math.Round(E / 8, Project3D.GeneralInfo.RoundF)
            End If

            ' Any non-zero SectionType is treated as a four-sided shaft with perimeter 4·Dp, so Dp
            ' 3 gives 12. Type 0 uses the circle perimeter π·Dp, so Dp 3 gives about 9.42.
            If PerimeterUserDefined = False Then
                If SectionType <> 0 Then
                    PerimeterUser = 4 * Dp
                Else
                    PerimeterUser = System.Math.PI * Dp
                End If

            End If

        End Sub

        ''' <summary>
        ''' Each HelicalPileConfiguration child becomes a new configuration, built and read with the
        ''' same unit system. Other child names are ignored, and the list is cleared first so
        ''' repeated reads do not add duplicates.
        ''' </summary>
        Private Sub ReadHelicalPileConfigurationsXML(ByRef x As Xml.XmlNode, ByRef tempU As Integer)

            HelicalPlateConfigs.Clear()
            For Each xn As Xml.XmlNode In x.ChildNodes
                Select Case xn.LocalName
                    Case "HelicalPileConfiguration"
                        Dim tempHPC As New HelicalPlateConfiguration(tempU)
                        tempHPC.ReadFromXML(xn, tempU)
                        HelicalPlateConfigs.Add(tempHPC)
                End Select
            Next


        End Sub

        ''' <summary>
        ''' The result is InitialOffset plus the spacing S between helices. Under On Error Resume
        ''' Next, a failing statement is skipped, so with no plates Ltrans stays 0 and the result is
        ''' just InitialOffset.
        ''' </summary>
        Public Function Return_MinFixedLength() As Double
            On Error Resume Next
            Dim Lmin As Double = InitialOffset
            Dim Ltrans As Double

            If UseDifferentPlates = True Then
                If Nhelix > 1 Then
                    ' The loop starts at index 1, so the first plate's S is not added; that plate
                    ' sits at the offset. With offset 1 and plate spacings 0, 3, 3, the result is
                    ' 1 + 3 + 3 = 7.
                    For k As Integer = 1 To MyPlates.GetUpperBound(0)
                        Ltrans += MyPlates(k).S
                    Next
                End If
            Else
                ' For identical plates, Nhelix − 1 gaps of MyPlates(0).S are used. Nhelix 3 with S
                ' 3 gives 6, so with offset 1 the result is 7, the same as the mixed example.
                Ltrans = (Nhelix - 1) * MyPlates(0).S
            End If

            Lmin = Lmin + Ltrans
            Return Lmin
        End Function

        ''' <summary>
        ''' Identical plates give a count-by-diameter label such as "3x10" followed by the diameter
        ''' unit. Mixed plates join each rounded diameter with an "S" after it, such as "8S10S12S".
        ''' </summary>
        Public Function Return_HelixStringSummary() As String
            On Error GoTo L0
            If UseDifferentPlates = False Then
                Return_HelixStringSummary = Nhelix.ToString & "x" & System.Math.Round(MyPlates(0).Dh, Project3D.GeneralInfo.RoundDX) & GeneralInfo.UnitD
            Else
                For k As Integer = 0 To MyPlates.GetUpperBound(0)
                    Return_HelixStringSummary = Return_HelixStringSummary & System.Math.Round(MyPlates(k).Dh, Project3D.GeneralInfo.RoundDX).ToString & "S"
                Next
            End If
' Any error jumps here. The function's value is still Nothing if nothing was assigned, and Nothing
' compares equal to "" in VB, so both that case and an empty string become "N/A".
L0:
            If Return_HelixStringSummary = "" Then Return_HelixStringSummary = "N/A"
        End Function

    End Class


End Module
