' Saves segment joint results and TBM machine profiles to XML, reads them back, and fills a
' profile with preset machine data. SegmentalJointResults writes scalar fields, number lists, an
' RT line and optional equation rows as child elements, and ReadXML matches those element names
' back to fields. TBMprofile holds thrust-pad, ram-shoe and machine dimensions. Its presets set
' values in unit system 2 (m, kN) and then run ModifyUnits when the project uses another system. A
' shared counter issues profile tags. WriteXMLlist saves the counter before the profiles and
' ReadXMLlist restores it, so tags issued after loading carry on from the saved value.
Imports System.Xml
Imports HelixPile.MOD_RT_WALL
Imports MathNet.Numerics

Partial Module MOD_SegmentalLining

    ''' <summary>
    ''' Stores force and moment results for a joint
    ''' </summary>
    Partial Public Class SegmentalJointResults





        ''' <summary>
        ''' Element names written here must match the Case labels in ReadXML. Numbers become text
        ''' through Visual Basic's implicit conversion, and ReadXML turns them back with the reverse
        ''' implicit conversion.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional GENNAME As String = "SegmentalJointResults")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("THETA", THETA)
            w.WriteElementString("SegmentStartIndex", SegmentStartIndex)
            w.WriteElementString("SegmentEndIndex", SegmentEndIndex)
            w.WriteElementString("zFactor", zFactor)
            w.WriteElementString("iNODE", iNODE)
            w.WriteElementString("tEffective", tEffective)
            ' Each list goes into its own wrapper element whose items are named "list"; ReadXML
            ' passes the same wrapper node back to ReadDoubleListFromXML.
            Call WriteDoubleListToXML(w, "P", P, "list")
            Call WriteDoubleListToXML(w, "M", M, "list")
            Call WriteDoubleListToXML(w, "THETArot", THETArot, "list")
            Call WriteDoubleListToXML(w, "StressBlockDC", StressBlockDC, "list")

            Call WriteDoubleListToXML(w, "edgeShearStress", edgeShearStress, "list")
            Call WriteDoubleListToXML(w, "edgeShearStrength", edgeShearStrength, "list")

            ' The RT line is written under "RT" by the RT_Wall helper and read back by
            ' RT_Wall.ReadXMLrtLine from that element's child nodes.
            Call RT_Wall.WriteRTlineToXML(w, RT, "RT", "RT")

            ' The equation rows are written only when MyRow exists. If the "MyXML" element is
            ' absent, ReadXML leaves MyRow as it was.
            If MyXML.MyRow Is Nothing = False Then
                Call WriteStringListToXML(w, "MyXML", MyXML.MyRow, "Equations")
            End If

            w.WriteEndElement()

        End Sub


        ''' <summary>
        ''' Walks the child elements in any order and ignores unknown names. A field whose element
        ''' is missing keeps its current value. Text that cannot be converted to the field's numeric
        ''' type raises a cast exception.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xn As XmlNode In wn
                Select Case xn.LocalName
                    Case "THETA" : THETA = xn.InnerText
                    Case "SegmentStartIndex" : SegmentStartIndex = xn.InnerText
                    Case "SegmentEndIndex" : SegmentEndIndex = xn.InnerText
                    Case "zFactor" : zFactor = xn.InnerText
                    Case "iNODE" : iNODE = xn.InnerText
                    Case "tEffective" : tEffective = xn.InnerText
                    Case "P" : Call ReadDoubleListFromXML(xn, P)
                    Case "M" : Call ReadDoubleListFromXML(xn, M)
                    Case "THETArot" : Call ReadDoubleListFromXML(xn, THETArot)
                    Case "StressBlockDC" : Call ReadDoubleListFromXML(xn, StressBlockDC)
                    Case "edgeShearStress" : Call ReadDoubleListFromXML(xn, edgeShearStress)
                    Case "edgeShearStrength" : Call ReadDoubleListFromXML(xn, edgeShearStrength)
                    Case "RT" : Call RT_Wall.ReadXMLrtLine(xn.ChildNodes, RT)
                    Case "MyXML"
                        ' A fresh list is assigned before filling, so the helper never receives
                        ' Nothing and rows from any earlier list are dropped.
                        MyXML.MyRow = New List(Of String)
                        Call ReadStringListFromXML(xn, MyXML.MyRow)
                End Select
            Next

        End Sub

    End Class

    ''' <summary>
    ''' Classe profilo TBM.
    ''' </summary>
    Partial Public Class TBMprofile

        Public Name As String
        Public TAG As String
        Public Manufacturer As String
        ''' <summary>
        ''' Defaults to 16, the same count both presets assign.
        ''' </summary>
        Public NumberOfPads As Integer = 16
        Public ForcePerPadShoe As Double
        Public MaxPadThrust As Double
        Public EffectiveRamShoeWidth As Double
        Public EffectiveRamShoeHeight As Double
        Public RamShoeOutsideWidth As Double
        Public RamShoeInnerWidth As Double
        Public RamShoeThickness As Double
        Public PadArea As Double
        Public AppliedPressureUnderPadArea As Double
        Public EccentricitySegmentToRamShoe As Double
        Public EccentricitySegmentToBearingArea As Double
        Public EccentricityMaxSegmentAndRamShoeContactArea As Double

        ''' <summary>
        ''' Records which unit system the numeric fields are currently in. The presets set 2, and
        ''' ModifyUnits replaces it with the target system.
        ''' </summary>
        Public MyUnitSystem As Integer

        Public TBMdiameter As Double
        Public ExcavationDiameter As Double
        Public HasEPB As Boolean
        Public EPBpressure As Double
        Public NominalTorque As Double
        Public BreaktrhoughTorque As Double
        Public TotalLength As Double
        Public ShieldLength As Double

        ''' <summary>
        ''' Defaults to 0.1. Neither preset nor ModifyUnits changes it, but WriteToXML writes it.
        ''' </summary>
        Public mFriction As Double = 0.1

        ''' <summary>
        ''' Shared by every instance. Starting at -1 makes the first tag TBMPROF_0.
        ''' </summary>
        Public Shared CounterNextItem As Integer = -1

        ''' <summary>
        ''' Without SetTag, TAG stays Nothing and the shared counter is not advanced. ReadXMLlist
        ''' relies on this when it builds profiles from file.
        ''' </summary>
        Public Sub New(Optional SetTag As Boolean = False)
            If SetTag = True Then
                Me.TAG = GetNextTag()
            End If
        End Sub

        ''' <summary>
        ''' The counter is incremented before use, so successive calls from the start value give
        ''' "TBMPROF_0", then "TBMPROF_1".
        ''' </summary>
        Public Shared Function GetNextTag() As String
            CounterNextItem += 1
            Return "TBMPROF_" & CounterNextItem
        End Function

        ''' <summary>
        '''  Sets typical EPB TBM parameters
        ''' </summary>
        ''' <param name="MyI">Project information (unit system)</param>
        Public Sub SetTypicalEPB(ByRef MyI As ProjectInformation)
            ' Every value below is in unit system 2 and is converted once at the end if the
            ' project uses a different system.
            MyUnitSystem = 2 'units are in m,kN
            HasEPB = True

            Name = "EPB-TBM Mixed/Rock"
            NumberOfPads = 16
            ForcePerPadShoe = 2500.0 '2500 kN
            MaxPadThrust = 40000.0  'kN
            EffectiveRamShoeWidth = 108.6
            EffectiveRamShoeHeight = 16.7
            PadArea = 0.181 'm^2
            ' Derived from the two lines above rather than typed in: 2500 / 0.181 ≈ 13812 kN/m².
            ' It is computed before conversion, so ModifyUnits then scales it as a stress.
            AppliedPressureUnderPadArea = ForcePerPadShoe / PadArea
            EccentricitySegmentToRamShoe = 1.0 'corrected v5.0
            EccentricitySegmentToBearingArea = 1.5 'corrected v5.0
            EccentricityMaxSegmentAndRamShoeContactArea = 2.5 'corrected v5.0

            TBMdiameter = 6.61 'm
            ExcavationDiameter = 6.67 'm
            TotalLength = 82 '82 m
            NominalTorque = 5424 'knm
            ' 7051 / 5424 ≈ 1.30, which matches the 130% stated in the trailing comment.
            BreaktrhoughTorque = 7051 '130% of nominal max torque is the one for simulating structural rupture of the TBM body
            EPBpressure = 303
            ' Like the effective ram-shoe sizes and the eccentricities, these are scaled by U.Dx
            ' in ModifyUnits, not by U.L.
            RamShoeOutsideWidth = 114 'mm
            RamShoeInnerWidth = 103.3 'mm
            RamShoeThickness = 31.6 'mm
            ShieldLength = 10 'm


            ' DetermineUnitConvertor(2, target) supplies factors from system 2 to the project
            ' system. DoRound is True, so the converted values are also rounded.
            If MyI.UnitSystem <> 2 Then
                Dim U = New UnitConversion
                U = DetermineUnitConvertor(2, MyI.UnitSystem)
                Call ModifyUnits(U, True, MyI.UnitSystem)
            End If

        End Sub


        ''' <summary>
        ''' Multiplies each dimensional field by the factor for its kind of quantity: U.F for
        ''' forces, U.Dx for ram-shoe sizes and eccentricities, U.L for lengths, U.L squared for the
        ''' pad area, U.S for pressures and U.M for torques. NumberOfPads, HasEPB and mFriction are
        ''' left unchanged. The method doesn't check MyUnitSystem first, so calling it twice with
        ''' the same U scales the fields twice.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, DoRound As Boolean, ByRef MyUNEW As Integer)
            MyUnitSystem = MyUNEW

            ForcePerPadShoe *= U.F
            MaxPadThrust *= U.F
            EffectiveRamShoeWidth *= U.Dx
            EffectiveRamShoeHeight *= U.Dx
            ' The area takes the length factor squared. For example, if U.L were 1000, 0.181 would
            ' become 181000.
            PadArea *= U.L ^ 2
            AppliedPressureUnderPadArea *= U.S

            EccentricityMaxSegmentAndRamShoeContactArea *= U.Dx
            EccentricitySegmentToBearingArea *= U.Dx
            EccentricitySegmentToRamShoe *= U.Dx

            TBMdiameter *= U.L
            ExcavationDiameter *= U.L
            TotalLength *= U.L
            ShieldLength *= U.L

            NominalTorque *= U.M
            BreaktrhoughTorque *= U.M
            EPBpressure *= U.S

            RamShoeOutsideWidth *= U.Dx
            RamShoeInnerWidth *= U.Dx
            RamShoeThickness *= U.Dx

            ' The number of decimal places comes from the converter's r-fields that match each
            ' quantity kind.
            If DoRound = True Then
                ForcePerPadShoe = Math.Round(ForcePerPadShoe, U.rF)
                MaxPadThrust = Math.Round(MaxPadThrust, U.rF)
                EffectiveRamShoeWidth = Math.Round(EffectiveRamShoeWidth, U.rDx)
                EffectiveRamShoeHeight = Math.Round(EffectiveRamShoeHeight, U.rDx)
                PadArea = Math.Round(PadArea, U.rL)
                AppliedPressureUnderPadArea = Math.Round(AppliedPressureUnderPadArea, U.rS)
                EccentricityMaxSegmentAndRamShoeContactArea = Math.Round(EccentricityMaxSegmentAndRamShoeContactArea, U.rDx)
                EccentricitySegmentToBearingArea = Math.Round(EccentricitySegmentToBearingArea, U.rDx)
                EccentricitySegmentToRamShoe = Math.Round(EccentricitySegmentToRamShoe, U.rDx)
                TBMdiameter = Math.Round(TBMdiameter, U.rL)
                TotalLength = Math.Round(TotalLength, U.rL)
                ShieldLength = Math.Round(ShieldLength, U.rL)
                ExcavationDiameter = Math.Round(ExcavationDiameter, U.rL)
                BreaktrhoughTorque = Math.Round(BreaktrhoughTorque, U.rM)
                EPBpressure = Math.Round(EPBpressure, U.rS)
                RamShoeInnerWidth = Math.Round(RamShoeInnerWidth, U.rDx)
                RamShoeOutsideWidth = Math.Round(RamShoeOutsideWidth, U.rDx)
                RamShoeThickness = Math.Round(RamShoeThickness, U.rDx)
            End If

        End Sub


        ''' <summary>
        ''' Uses the same pad and ram-shoe data as the EPB preset but higher torques. EPBpressure is
        ''' not assigned here, so it keeps its prior value (0 on a new instance), and ModifyUnits
        ''' still scales that value.
        ''' </summary>
        Public Sub SetTypicalHardRock(ByRef MyI As ProjectInformation)
            MyUnitSystem = 2 'units are in m,kN
            HasEPB = False

            Name = "Dual mode hard rock TBM"
            NumberOfPads = 16
            ForcePerPadShoe = 2500.0 '2500 kN
            MaxPadThrust = 40000.0  'kN
            EffectiveRamShoeWidth = 108.6
            EffectiveRamShoeHeight = 16.7
            PadArea = 0.181 'm^2
            AppliedPressureUnderPadArea = ForcePerPadShoe / PadArea
            EccentricitySegmentToRamShoe = 1.0 'corrected v5.0
            EccentricitySegmentToBearingArea = 1.5 'corrected v5.0
            EccentricityMaxSegmentAndRamShoeContactArea = 2.5 'corrected v5.0

            TBMdiameter = 6.61   'm
            ExcavationDiameter = 6.67 'm
            TotalLength = 82.0 '82 m
            ShieldLength = 10.0 'm
            NominalTorque = 7114 'knm
            ' 8536 / 7114 ≈ 1.20, which matches the 120% stated in the trailing comment.
            BreaktrhoughTorque = 8536 '120% of nominal max torque is the one for simulating structural rupture of the TBM body
            RamShoeOutsideWidth = 114 'mm
            RamShoeInnerWidth = 103.3 'mm
            RamShoeThickness = 31.6 'mm

            If MyI.UnitSystem <> 2 Then
                Dim U = New UnitConversion
                U = DetermineUnitConvertor(2, MyI.UnitSystem)
                Call ModifyUnits(U, True, MyI.UnitSystem)
            End If

        End Sub

        ''' <summary>
        ''' MemberwiseClone gives a shallow copy. Every field is a value type or an immutable
        ''' string, so the copy can be changed without affecting the source. The shared counter is
        ''' not advanced. With CloneTag True, the copy keeps the same TAG as the source; with False,
        ''' its TAG is set to an empty string.
        ''' </summary>
        Public Function Clone(Optional CloneTag As Boolean = True) As TBMprofile
            Dim newMprof = New TBMprofile()
            newMprof = DirectCast(Me.MemberwiseClone(), TBMprofile)
            If CloneTag = False Then newMprof.TAG = ""
            Return newMprof

        End Function


        ''' <summary>
        ''' The counter is written before the profiles. Each profile gets a sequential ID starting
        ''' at 0, because iID starts at -1 and is incremented before use.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of TBMprofile), ByRef ID As String, Optional ByRef GENNAME As String = "TBMprofileList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("CounterNextItem", CounterNextItem)
            Dim iID = -1
            For Each Mtbmp In L
                iID += 1
                Call Mtbmp.WriteToXML(w, iID)
            Next
            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Appends to L without clearing it and overwrites the shared counter with the saved value.
        ''' Only elements named "TBMprofile" become profiles, so a profile written under a different
        ''' GENNAME is skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of TBMprofile))

            For Each xn As XmlNode In wn
                Select Case xn.LocalName
                    Case "CounterNextItem"
                        CounterNextItem = xn.InnerText
                    Case "TBMprofile"
                        Dim N = New TBMprofile
                        N.ReadXML(xn.ChildNodes)
                        L.Add(N)
                End Select
            Next

        End Sub


        ''' <summary>
        ''' MyUnitSystem is written alongside the values, so a reader can tell which units the
        ''' numbers are in. Booleans are written through implicit conversion as "True" or "False".
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional GENNAME As String = "TBMprofile")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("Manufacturer", Manufacturer)
            w.WriteElementString("NumberOfPads", NumberOfPads)
            w.WriteElementString("ForcePerPadShoe", ForcePerPadShoe)
            w.WriteElementString("MaxPadThrust", MaxPadThrust)
            w.WriteElementString("EffectiveRamShoeWidth", EffectiveRamShoeWidth)
            w.WriteElementString("EffectiveRamShoeHeight", EffectiveRamShoeHeight)
            w.WriteElementString("PadArea", PadArea)
            w.WriteElementString("AppliedPressureUnderPadArea", AppliedPressureUnderPadArea)
            w.WriteElementString("EccentricitySegmentToRamShoe", EccentricitySegmentToRamShoe)
            w.WriteElementString("EccentricitySegmentToBearingArea", EccentricitySegmentToBearingArea)
            w.WriteElementString("EccentricityMaxSegmentAndRamShoeContactArea", EccentricityMaxSegmentAndRamShoeContactArea)

            w.WriteElementString("MyUnitSystem", MyUnitSystem)
            w.WriteElementString("TBMdiameter", TBMdiameter)
            w.WriteElementString("ExcavationDiameter", ExcavationDiameter)
            w.WriteElementString("HasEPB", HasEPB)
            w.WriteElementString("EPBpressure", EPBpressure)
            w.WriteElementString("NominalTorque", NominalTorque)
            w.WriteElementString("BreaktrhoughTorque", BreaktrhoughTorque)
            w.WriteElementString("TotalLength", TotalLength)
            w.WriteElementString("ShieldLength", ShieldLength)
            w.WriteElementString("RamShoeOutsideWidth", RamShoeOutsideWidth)
            w.WriteElementString("RamShoeInnerWidth", RamShoeInnerWidth)
            w.WriteElementString("RamShoeThickness", RamShoeThickness)

            w.WriteElementString("mFriction", mFriction)
            w.WriteEndElement()
        End Sub

    End Class

End Module
