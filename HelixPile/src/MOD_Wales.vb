''' <summary>
''' Defines the wale section model for walls and pile caps: a cross-section that is either a steel
''' beam or a reinforced-concrete section, with material indices into the project's steel, rebar and
''' concrete lists. Sections are saved in two forms, XML and a divider-separated text string. Each
''' writer has a reader that expects exactly the same field order. Helper routines clone, compare
''' and find sections, collect the section indices used by design sections, and push material
''' strengths from the project into each section. Geometry routines give the plan width and the
''' stiffness values (E, I, EI, EA) in converted units.
''' </summary>
Module MOD_Wales
    Public Structure BoundaryCondition
        Public UseLocalR As Boolean
        Public RX As Boolean
        Public RY As Boolean
    End Structure
    Public Class WaleSection
        Public Name As String
        ''' <summary>
        ''' Type selects which member describes the geometry: BM is read when Type is 0 and SL when
        ''' Type is 1, and every Select Case below treats other values as matching nothing.
        ''' </summary>
        Public Type As Integer  '0: wide flange ... ,1:concrete section ...
        Public BM As SteelBeam
        Public IsChannel As Boolean
        Public InclineWithTiebacks As Boolean
        Public SL As ConcreteSection
        Public UseMultipleBeams As Boolean
        ''' <summary>
        ''' nBeams and Cclear only affect width and stiffness when UseMultipleBeams is set; the plan
        ''' width then counts nBeams beams plus (nBeams - 1) clear gaps of Cclear.
        ''' </summary>
        Public nBeams As Integer
        Public Cclear As Double
        ''' <summary>
        ''' Beta is an angle in degrees; WaleSection_PlanWidth converts it with PI/180 before taking
        ''' its cosine and sine.
        ''' </summary>
        Public Beta As Double
        Public Auto_Angle As Boolean
        Public Auto_Internal As Boolean
        Public IsCapBeam As Boolean      'Used To Define Deep (Pile-Cap) Beams in Pile Cap Design.  Not used to define continuous (wale) beams.
        Public Fc As Double
        Public FyRebar As Double
        Public FySteel As Double
        ''' <summary>
        ''' These indices point into P3.Steel, P3.RebarSteel and P3.Concrete. Fc, FyRebar and
        ''' FySteel hold the strengths read from those entries by WaleSectionsPassFyFc.
        ''' </summary>
        Public ConcMatIndex As Integer
        Public RebarMatIndex As Integer
        Public SteelMatIndex As Integer
        Public Sub New()
            Me.BM = New SteelBeam
            Me.SL = New ConcreteSection
        End Sub
        ''' <summary>
        ''' Builds a new list holding Clone of each item in order, so later edits to a section in
        ''' one list do not reach the SL of the other list's section.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of WaleSection)) As List(Of WaleSection)
            CloneList = New List(Of WaleSection)
            For Each M In L
                CloneList.Add(M.Clone)
            Next
        End Function
        ''' <summary>
        ''' Writes one element named GENNAME with the given ID attribute and one child per field;
        ''' ReadWaleSectionXML reads the children by name, so their order here is free but the
        ''' element names must stay in step with it.
        ''' </summary>
        Public Sub WriteWaleSectionToXML(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("Type", Type)
            SteelBeamToXML(w, "BM", BM, "BM")
            w.WriteElementString("IsChannel", IsChannel)
            w.WriteElementString("InclineWithTiebacks", InclineWithTiebacks)
            SL.WriteConcreteSectionToXML(w, "SL", "SL")
            w.WriteElementString("UseMultipleBeams", Me.UseMultipleBeams)
            w.WriteElementString("nBeams", Me.nBeams)
            w.WriteElementString("Cclear", Me.Cclear)
            w.WriteElementString("Beta", Beta)
            w.WriteElementString("Auto_Angle", Me.Auto_Angle)
            w.WriteElementString("Auto_Internal", Me.Auto_Internal)
            w.WriteElementString("IsCapBeam", Me.IsCapBeam)
            w.WriteElementString("Fc", Me.Fc)
            w.WriteElementString("FyRebar", Me.FyRebar)
            w.WriteElementString("FySteel", Me.FySteel)
            w.WriteElementString("ConcMatIndex", Me.ConcMatIndex)
            w.WriteElementString("RebarMatIndex", Me.RebarMatIndex)
            w.WriteElementString("SteelMatIndex", Me.SteelMatIndex)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Creates a fresh instance and copies each field. SL is filled through
        ''' ConcreteSection.Copy into the new instance's own SL, while BM is assigned directly.
        ''' </summary>
        Public Function Clone() As WaleSection
            Clone = New WaleSection
            Clone.Name = Name
            Clone.Type = Type
            Clone.BM = BM
            Clone.IsChannel = IsChannel
            Clone.InclineWithTiebacks = InclineWithTiebacks
            Me.SL.Copy(Clone.SL)
            Clone.UseMultipleBeams = UseMultipleBeams
            Clone.nBeams = nBeams
            Clone.Cclear = Cclear
            Clone.Beta = Beta
            Clone.Auto_Angle = Auto_Angle
            Clone.Auto_Internal = Auto_Internal
            Clone.IsCapBeam = IsCapBeam
            Clone.Fc = Fc
            Clone.FyRebar = FyRebar
            Clone.FySteel = FySteel
            Clone.ConcMatIndex = ConcMatIndex
            Clone.RebarMatIndex = RebarMatIndex
            Clone.SteelMatIndex = SteelMatIndex
        End Function
        ''' <summary>
        ''' Because W2 is ByRef and is first set to a new instance, the caller's variable is
        ''' replaced rather than filled in. A Nothing SL on the source is replaced with an empty
        ''' section first, so the SL copy has something to read.
        ''' </summary>
        Public Sub Copy(ByRef W2 As WaleSection)
            W2 = New WaleSection()
            W2.Name = Me.Name
            W2.Type = Me.Type
            W2.BM = Me.BM
            W2.IsChannel = Me.IsChannel
            W2.InclineWithTiebacks = Me.InclineWithTiebacks
            If Me.SL Is Nothing Then Me.SL = New ConcreteSection()
            Me.SL.Copy(W2.SL)
            W2.UseMultipleBeams = Me.UseMultipleBeams
            W2.nBeams = Me.nBeams
            W2.Cclear = Me.Cclear
            W2.Beta = Me.Beta
            W2.Auto_Angle = Me.Auto_Angle
            W2.Auto_Internal = Me.Auto_Internal
            W2.IsCapBeam = Me.IsCapBeam
            W2.Fc = Me.Fc
            W2.FyRebar = Me.FyRebar
            W2.FySteel = Me.FySteel
            W2.ConcMatIndex = Me.ConcMatIndex
            W2.RebarMatIndex = Me.RebarMatIndex
            W2.SteelMatIndex = Me.SteelMatIndex
        End Sub
        ''' <summary>
        ''' Returns the indices of sections of the given type whose depth and width equal DEPTH and
        ''' HEIGHT after both sides are rounded to iROUND decimals. For example, with iROUND = 2 a
        ''' beam with D = 24.004 matches DEPTH = 24.0 because both round to 24.0. Type 0 compares
        ''' BM.D and BM.bf, type 1 compares SL.H and SL.Bf, and any other type never appears in the
        ''' result.
        ''' </summary>
        Public Shared Function ReturnMatchingList(ByRef L As List(Of WaleSection), ByRef TYPE_TO_MATCH As Integer, ByRef DEPTH As Double, ByRef HEIGHT As Double, ByRef iROUND As Integer) As List(Of Integer)
            ReturnMatchingList = New List(Of Integer)
            For ii = 0 To L.Count - 1
                If L(ii).Type = TYPE_TO_MATCH Then
                    Select Case L(ii).Type
                        Case 0
                            If Math.Round(L(ii).BM.D, iROUND) <> Math.Round(DEPTH, iROUND) Then Continue For
                            If Math.Round(L(ii).BM.bf, iROUND) <> Math.Round(HEIGHT, iROUND) Then Continue For
                            ReturnMatchingList.Add(ii)
                        Case 1
                            If Math.Round(L(ii).SL.H, iROUND) <> Math.Round(DEPTH, iROUND) Then Continue For
                            If Math.Round(L(ii).SL.Bf, iROUND) <> Math.Round(HEIGHT, iROUND) Then Continue For
                            ReturnMatchingList.Add(ii)

                    End Select
                End If
            Next ii
        End Function
    End Class

    ''' <summary>
    ''' Number holds the highest index, not the count: -1 for a Nothing or empty list, 2 for three
    ''' sections. Each section's ID attribute is its list position.
    ''' </summary>
    Public Sub WriteWaleSectionsToXML(ByRef w As Xml.XmlWriter, ByRef cl As List(Of WaleSection), ByRef GENNAME As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "array")
        Dim N As Integer = -1
        If cl IsNot Nothing Then N = cl.Count - 1
        w.WriteElementString("Number", N)
        If N >= 0 Then
            For i = 0 To N
                cl(i).WriteWaleSectionToXML(w, "WaleSection", i)
            Next
        End If
        w.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Rebuilds the list from scratch, appending one new section per WaleSection element in
    ''' document order; the Number element does not control how many are read.
    ''' </summary>
    Public Sub ReadWaleSectionsToXML(ByRef wn As Xml.XmlNodeList, ByRef cl As List(Of WaleSection))
        cl = New List(Of WaleSection)
        Dim ii As Integer = -1
        For Each nItem As Xml.XmlNode In wn
            Select Case nItem.LocalName
                Case "Number"
                    Dim N As Integer
                    N = nItem.InnerText
                Case "WaleSection"
                    cl.Add(New WaleSection)
                    ii = cl.Count - 1
                    ReadWaleSectionXML(nItem.ChildNodes, cl(ii))
            End Select
        Next

    End Sub
    ''' <summary>
    ''' Fields are assigned by element name, so a missing element keeps the constructor's default
    ''' and an unknown element is passed over. Text is converted by VB's implicit or explicit casts,
    ''' which throw on text that cannot convert.
    ''' </summary>
    Public Sub ReadWaleSectionXML(ByRef wn As Xml.XmlNodeList, ByRef c As WaleSection)
        For Each nItem As Xml.XmlNode In wn
            Select Case nItem.LocalName
                Case "Name" : c.Name = nItem.InnerText
                Case "Type" : c.Type = nItem.InnerText
                Case "BM" : ReadSteelBeamFromXML(c.BM, nItem)
                Case "IsChannel" : c.IsChannel = nItem.InnerText
                Case "InclineWithTiebacks" : c.InclineWithTiebacks = nItem.InnerText
                Case "SL"
                    ' SL is replaced with a new section before reading, so nothing from a previous
                    ' SL survives into the loaded one.
                    c.SL = New ConcreteSection()
                    c.SL.ReadConcreteSectionXML(nItem, 20)
                Case "UseMultipleBeams" : c.UseMultipleBeams = CBool(nItem.InnerText)
                Case "nBeams" : c.nBeams = CInt(nItem.InnerText)
                Case "Cclear" : c.Cclear = CDbl(nItem.InnerText)
                Case "Beta" : c.Beta = CDbl(nItem.InnerText)
                Case "Auto_Angle" : c.Auto_Angle = CBool(nItem.InnerText)
                Case "Auto_Internal" : c.Auto_Internal = CBool(nItem.InnerText)
                Case "IsCapBeam" : c.IsCapBeam = CBool(nItem.InnerText)
                Case "Fc" : c.Fc = CDbl(nItem.InnerText)
                Case "FyRebar" : c.FyRebar = CDbl(nItem.InnerText)
                Case "FySteel" : c.FySteel = CDbl(nItem.InnerText)
                Case "ConcMatIndex" : c.ConcMatIndex = CInt(nItem.InnerText)
                Case "RebarMatIndex" : c.RebarMatIndex = CInt(nItem.InnerText)
                Case "SteelMatIndex" : c.SteelMatIndex = CInt(nItem.InnerText)

            End Select

        Next
    End Sub
    ''' <summary>
    ''' Empties the list and leaves a single default section. Its dimensions are English-unit
    ''' values, converted to the project's unit system only when the project is not English. The
    ''' default points at material index 0 for concrete, rebar and steel and copies the first
    ''' entry's strengths.
    ''' </summary>
    Public Sub SetDefaultWales(ByRef W As List(Of WaleSection), ByRef P3 As Project3D_Deep)

        W.Clear()
        W.Add(New WaleSection)
        W(0).InclineWithTiebacks = False
        W(0).IsChannel = False
        W(0).nBeams = 1
        W(0).Type = 0
        W(0).Name = "Wale 0"
        W(0).SL = New ConcreteSection()
        MOD_Slabs.SlabResetReinforcementLayers(W(0).SL, 0, 0)
        W(0).SL.RStop(0).R.Name = "#6"
        W(0).SL.RSbot(0).R.Name = "#6"
        W(0).SL.RSbot(0).R.Name = " "
        W(0).SL.RStop(0).R.Name = " "

        W(0).BM.DES = " "

        W(0).BM.D = 30
        W(0).BM.bf = 30
        W(0).BM.tf = 3.0#
        W(0).BM.tw = 3.0#
        W(0).BM.Sxx = 50
        W(0).BM.Syy = 25
        W(0).BM.Zxx = 50
        W(0).BM.Zyy = 25
        W(0).BM.Ixx = 50
        W(0).BM.Iyy = 25
        W(0).IsChannel = False
        W(0).BM.Type = 0
        ' A 40 by 40 concrete section gives SL.A = 40 * 40 = 1600, set before the unit conversion
        ' so the area is scaled together with the dimensions.
        W(0).SL.H = 40
        W(0).SL.Bf = 40
        W(0).SL.Tw = 40
        W(0).SL.RSbot(0).C = 5
        W(0).SL.RStop(0).C = 5
        W(0).SL.A = W(0).SL.H * W(0).SL.Bf
        ' The text reader turns a stored Beta of 90 into 0, meaning no rotation.
        W(0).Beta = 90
        W(0).Auto_Internal = True
        If P3.GeneralInfo.UnitSystem <> UnitSystemType.English Then
            'convert values withing W(0)
            Dim C As UnitConversion
            C = DetermineUnitConvertor(UnitConvert(UnitSystemType.English - 1), UnitConvert(P3.GeneralInfo.UnitSystem - 1))
            ' Conversion runs before the material strengths are assigned below, so those strengths
            ' are taken as stored in the project's material lists.
            ModifyUnits_WaleSection(W(0), C, True)
        End If
        W(0).ConcMatIndex = 0
        W(0).RebarMatIndex = 0
        W(0).SteelMatIndex = 0
        W(0).Fc = P3.Concrete(0).Fc
        W(0).FyRebar = P3.RebarSteel(0).Ft(0)
        W(0).FySteel = P3.Steel(0).Ft(0)


    End Sub
    ''' <summary>
    ''' Produces two text lines (name and type, then the flag and strength fields), then the steel
    ''' beam text, then the slab text, then a material-index line when MyVER is 10.012 or later.
    ''' StringToWaleSection reads the fields back in exactly this order, so any change here must be
    ''' made there too. The routine also changes W: an empty name becomes a space, BM.Name and
    ''' BM.Section take BM.DES, and SL may be created or have its layers reset.
    ''' </summary>
    Public Function WaleSectionToString(ByRef W As WaleSection, ByVal DIVS As String, ByRef MyVER As Double) As String
        If W.Name = "" Then W.Name = " "

        WaleSectionToString = W.Name & DIVS & W.Type & vbNewLine
        WaleSectionToString = WaleSectionToString & W.Auto_Angle & DIVS & W.Auto_Internal & DIVS & W.Beta & DIVS & W.Cclear & DIVS
        WaleSectionToString = WaleSectionToString & W.Fc & DIVS & W.FyRebar & DIVS & W.FySteel & DIVS
        WaleSectionToString = WaleSectionToString & W.InclineWithTiebacks & DIVS & W.IsCapBeam & DIVS & W.IsChannel & DIVS
        WaleSectionToString = WaleSectionToString & W.nBeams & DIVS & W.UseMultipleBeams & vbNewLine


        If W.BM.DES = "" Then W.BM.DES = " "
        W.BM.Name = W.BM.DES
        W.BM.Section = W.BM.DES
        Dim sBM As String
        SteelBeamToString(sBM, W.BM, DIVS, MyVER)
        WaleSectionToString = WaleSectionToString & sBM
        Dim sSL As String
        If W.SL Is Nothing Then W.SL = New ConcreteSection()
        sSL = ""
        Try
            If W.SL.Name = "" Then W.SL.Name = " "
            ' If slab serialisation throws, the reinforcement layers are reset to a single top and
            ' bottom bar set and the slab is written again, so the output still holds a complete
            ' slab block.
            MOD_Slabs.SlabToString(sSL, W.SL, DIVS, MyVER)
        Catch ex As Exception
            sSL = ""
            MOD_Slabs.SlabResetReinforcementLayers(W.SL, 0, 0)
            W.SL.RStop(0).R.Name = "#6"
            W.SL.RSbot(0).R.Name = "#6"
            MOD_Slabs.SlabToString(sSL, W.SL, DIVS, MyVER)
        End Try
        WaleSectionToString = WaleSectionToString & sSL
        If MyVER >= 10.012 Then
            WaleSectionToString = WaleSectionToString & W.ConcMatIndex & DIVS & W.RebarMatIndex & DIVS & W.SteelMatIndex & vbNewLine
        End If
        ' This runs after the slab text is built, so it changes the section held in memory but not
        ' the string just returned.
        W.SL.Tw = W.SL.Bf

    End Function
    ''' <summary>
    ''' Walks E from position n, reading each field up to the next divider or line break, and leaves
    ''' n just past the last field read so the caller can go on parsing. The step n + D.Length + 1
    ''' assumes DIVS is one character, and + 2 covers the two-character vbNewLine. For example, with
    ''' E = "Wale 0|0" &amp; vbNewLine and n = 0, the name is "Wale 0", n becomes 7, the type is
    ''' "0", and n becomes 10.
    ''' </summary>
    Public Sub StringToWaleSection(ByRef E As String, ByRef n As Integer, ByRef P As WaleSection, ByRef DIVS As String, ByRef MyVER As Double, ByRef MyI As ProjectInformation)
        Dim f As Integer
        Dim D As String
        f = E.IndexOf(DIVS, n)
        D = E.Substring(n, f - n)
        P.Name = D
        n = n + D.Length + 1

        f = E.IndexOf(vbNewLine, n)
        D = E.Substring(n, f - n)
        P.Type = D
        n = n + D.Length + 2

        f = E.IndexOf(DIVS, n)
        D = E.Substring(n, f - n)
        P.Auto_Angle = D
        n = n + D.Length + 1

        f = E.IndexOf(DIVS, n)
        D = E.Substring(n, f - n)
        P.Auto_Internal = D
        n = n + D.Length + 1

        f = E.IndexOf(DIVS, n)
        D = E.Substring(n, f - n)
        P.Beta = D
        n = n + D.Length + 1
        ' A stored 90 degrees is read as 0, so a section saved with Beta 90 comes back with Beta
        ' 0.
        If P.Beta = 90.0 Then P.Beta = 0.0#  'Convert 90 to 0 i.e. no rotation

        f = E.IndexOf(DIVS, n)
        D = E.Substring(n, f - n)
        P.Cclear = D
        n = n + D.Length + 1

        f = E.IndexOf(DIVS, n)
        D = E.Substring(n, f - n)
        P.Fc = D
        n = n + D.Length + 1

        f = E.IndexOf(DIVS, n)
        D = E.Substring(n, f - n)
        P.FyRebar = D
        n = n + D.Length + 1

        f = E.IndexOf(DIVS, n)
        D = E.Substring(n, f - n)
        P.FySteel = D
        n = n + D.Length + 1

        f = E.IndexOf(DIVS, n)
        D = E.Substring(n, f - n)
        P.InclineWithTiebacks = D
        n = n + D.Length + 1

        f = E.IndexOf(DIVS, n)
        D = E.Substring(n, f - n)
        P.IsCapBeam = D
        n = n + D.Length + 1

        f = E.IndexOf(DIVS, n)
        D = E.Substring(n, f - n)
        P.IsChannel = D
        n = n + D.Length + 1

        f = E.IndexOf(DIVS, n)
        D = E.Substring(n, f - n)
        P.nBeams = D
        n = n + D.Length + 1

        f = E.IndexOf(vbNewLine, n)
        D = E.Substring(n, f - n)
        P.UseMultipleBeams = D
        n = n + D.Length + 2

        ' The steel beam and slab readers each return the position after their own block, which
        ' becomes the start of the next block.
        n = StringToSteelBeam(E, n, P.BM, DIVS, MyVER)

        n = StringToSlab(E, n, P.SL, DIVS, MyVER, MyI)
        ' Material indices are only present in text written by version 10.012 or later; older text
        ' leaves them at their existing values.
        If MyVER >= 10.012 Then
            P.ConcMatIndex = GetTextToCharNew(E, n, DIVS)
            P.RebarMatIndex = GetTextToCharNew(E, n, DIVS)
            P.SteelMatIndex = GetTextToCharNew(E, n, ControlChars.Cr)
        End If
    End Sub

    ''' <summary>
    ''' For a steel section the width across the wall is the rotated bounding width
    ''' AEFF*|cos(angle)| + depth*|sin(angle)|, using BETA instead of the section's Beta when
    ''' UserBeta is True. For example, at angle 0 it equals AEFF, and at 90 degrees it equals depth.
    ''' A concrete section returns SL.H at once, whatever the angle. Any other type leaves both
    ''' terms at 0 and returns 0.
    ''' </summary>
    Public Function WaleSection_PlanWidth(ByRef W As WaleSection, BETA As Double, UserBeta As Boolean) As Double
        Dim AEFF As Double, D1 As Double, D2 As Double
        Select Case W.Type
            Case 0  'Wide Flange
                ' Both branches take bf as the width term and D as the depth term; only the
                ' comment tells the round HSS case apart.
                If W.BM.Type = 3 Then
                    'Hss Round Section
                    AEFF = W.BM.bf  'We're rounding up to the largest hss diameter
                    D1 = W.BM.bf
                    D2 = W.BM.D
                Else
                    AEFF = W.BM.bf
                    D1 = W.BM.bf
                    D2 = W.BM.D
                End If
            Case 1  'RC slab/beam
                AEFF = W.SL.Bf
                D1 = W.SL.Bf
                D2 = W.SL.H
                WaleSection_PlanWidth = D2
                Exit Function
        End Select
        ' Multiple beams side by side widen the width term. For example, bf = 10, nBeams = 2 and
        ' Cclear = 4 give 10 * 2 + 4 * 1 = 24.
        If W.UseMultipleBeams Then AEFF = AEFF * W.nBeams + W.Cclear * (W.nBeams - 1)
        Dim BT As Double
        BT = W.Beta
        WaleSection_PlanWidth = D2
        If UserBeta = True Then BT = BETA
        BT = BT * Math.PI / 180
        WaleSection_PlanWidth = AEFF * Math.Abs(Math.Cos(BT)) + D2 * Math.Abs(Math.Sin(BT))
    End Function
    ''' <summary>
    ''' With On Error Resume Next, any statement that fails is skipped and the loop goes on. Each
    ''' index is first capped at the last entry of its material list, so an index left too high by a
    ''' shortened list reads the last material; only the upper end is capped. The strengths are then
    ''' copied into the section and into its BM and SL members.
    ''' </summary>
    Public Sub WaleSectionsPassFyFc(ByRef W As List(Of WaleSection), ByRef P3 As Project3D_Deep)
        On Error Resume Next
        Dim Nsteel As Integer = P3.Steel.GetUpperBound(0)
        Dim Nsteelrebar As Integer = P3.RebarSteel.GetUpperBound(0)
        Dim Nconc As Integer = P3.Concrete.GetUpperBound(0)
        Dim ii As Integer
        For ii = 0 To W.Count - 1
            W(ii).SteelMatIndex = Math.Min(W(ii).SteelMatIndex, Nsteel)
            W(ii).ConcMatIndex = Math.Min(W(ii).ConcMatIndex, Nconc)
            W(ii).RebarMatIndex = Math.Min(W(ii).RebarMatIndex, Nsteelrebar)

            W(ii).BM.Fy = P3.Steel(W(ii).SteelMatIndex).Ft(0)
            W(ii).SL.Fy = P3.RebarSteel(W(ii).RebarMatIndex).Ft(0)
            W(ii).SL.Fc = P3.Concrete(W(ii).ConcMatIndex).Fc
            W(ii).Fc = P3.Concrete(W(ii).ConcMatIndex).Fc
            W(ii).FyRebar = P3.RebarSteel(W(ii).RebarMatIndex).Ft(0)
            W(ii).FySteel = P3.Steel(W(ii).SteelMatIndex).Ft(0)
        Next ii
    End Sub

    ''' <summary>
    ''' Converts the steel beam and concrete section through their own routines, then scales the
    ''' beam gap Cclear by the length factor Dx, rounding it to rDx decimals when DoRound is set.
    ''' </summary>
    Public Sub ModifyUnits_WaleSection(ByRef W As WaleSection, ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
        ModifyUnits_SteelBeam(W.BM, U, DoRound)
        W.SL.ModifyUnits(U, DoRound)
        W.Cclear *= U.Dx
        If DoRound Then W.Cclear = Math.Round(W.Cclear, U.rDx)


    End Sub

    ''' <summary>
    ''' Returns True when any design section lists wale beams, and fills Iused with their section
    ''' indices. Those indices are then de-duplicated and any of -1 or below are removed. The
    ''' removal loop runs backwards so that deleting an item does not shift entries still waiting to
    ''' be checked. With OptLook3D, the wale segments are also asked to record the indices.
    ''' </summary>
    Public Function UsedWaleSectionsInAllDesignSections(ByRef DS() As DesignSection, ByRef Iused() As Integer, ByVal OptLook3D As Boolean, ByRef P3 As Project3D_Deep) As Boolean
        Dim N As Integer = DS.GetUpperBound(0)
        Dim ii As Integer

        For ii = 0 To DS.GetUpperBound(0)
            If UsedWaleSections(DS(ii), Iused) = True Then UsedWaleSectionsInAllDesignSections = True
        Next
        If UsedWaleSectionsInAllDesignSections = True Then
            Array_removeDuplicates(Iused)
            'Remove -1 s
            For ii = Iused.GetUpperBound(0) To 0 Step -1
                If Iused(ii) <= -1 Then Array_RemoveItem(Iused, ii)
            Next ii
        End If
        If OptLook3D Then
            'Find out Waleindex in WaleSegments and fill related wale index in all sections(used by beam3d)
            Dim WS As New WaleSegment(False, Nothing)
            WS.GenerateListOfWaleSections(P3.WaleSegments, Iused)
        End If
    End Function
    ''' <summary>
    ''' Appends to Iused instead of replacing it, starting after its current upper bound, or at 0
    ''' when it is Nothing. The array grows by one slot per wale beam. Returns True only when the
    ''' design section has at least one wale beam.
    ''' </summary>
    Public Function UsedWaleSections(ByRef DS As DesignSection, ByRef Iused() As Integer) As Boolean
        Dim ii, n As Integer
        If Iused Is Nothing Then
            n = -1
        Else
            n = Iused.GetUpperBound(0)
        End If

        If DS.WaleBeams.Count Then
            For ii = 0 To DS.WaleBeams.Count - 1
                n = n + 1
                ReDim Preserve Iused(n)
                Iused(n) = DS.WaleBeams(ii).Index
                UsedWaleSections = True
            Next
        End If
    End Function


    ''' <summary>
    ''' Returns the position of the first section in W that WaleSectionMatches reports equal to W1,
    ''' or -1 when W is Nothing, empty, or has no match.
    ''' </summary>
    Public Function WaleSectionMatchingIndex(ByRef W1 As WaleSection, ByRef W As List(Of WaleSection)) As Integer
        WaleSectionMatchingIndex = -1
        If W Is Nothing Then Exit Function
        If W.Count = 0 Then Exit Function
        For ii = 0 To W.Count - 1
            If WaleSectionMatches(W1, W(ii)) Then
                WaleSectionMatchingIndex = ii
                Exit Function
            End If
        Next

    End Function
    ''' <summary>
    ''' Compares every stored field with exact equality, including the Double fields. It stops at
    ''' the first difference, so two sections differing only by rounding noise do not match. The
    ''' concrete section comparison is done last.
    ''' </summary>
    Public Function WaleSectionMatches(ByRef W1 As WaleSection, ByRef W2 As WaleSection) As Boolean
        WaleSectionMatches = False
        With W2
            'this wale section is called W1 (source)
            If W2.Name <> W1.Name Then Exit Function
            If W2.Type <> W1.Type Then Exit Function
            If SteelBeamMatches(W2.BM, W1.BM) = False Then Exit Function
            If W2.IsChannel <> W1.IsChannel Then Exit Function
            If W2.InclineWithTiebacks <> W1.InclineWithTiebacks Then Exit Function
            If W2.UseMultipleBeams <> W1.UseMultipleBeams Then Exit Function
            If W2.nBeams <> W1.nBeams Then Exit Function
            If W2.Cclear <> W1.Cclear Then Exit Function
            If W2.Beta <> W1.Beta Then Exit Function

            If W2.Auto_Angle <> W1.Auto_Angle Then Exit Function
            If W2.Auto_Internal <> W1.Auto_Internal Then Exit Function
            If W2.IsCapBeam <> W1.IsCapBeam Then Exit Function
            If W2.Fc <> W1.Fc Then Exit Function
            If W2.FyRebar <> W1.FyRebar Then Exit Function
            If W2.FySteel <> W1.FySteel Then Exit Function

            If W2.ConcMatIndex <> W1.ConcMatIndex Then Exit Function
            If W2.RebarMatIndex <> W1.RebarMatIndex Then Exit Function
            If W2.SteelMatIndex <> W1.SteelMatIndex Then Exit Function

            If W2.SL.Matches(W1.SL) = False Then Exit Function
        End With
        WaleSectionMatches = True
    End Function
    Public Function WaleSection_EI(ByRef WS As WaleSection, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double
        Dim EJ, IX, Alocal As Double
        Select Case WS.Type
            Case 0
                EJ = P3.Steel(WS.SteelMatIndex).E
                IX = WS.BM.Ixx
                If WS.UseMultipleBeams Then
                    IX = IX * WS.nBeams
                    Alocal = Alocal * WS.nBeams
                End If
            Case 1
                EJ = P3.Concrete(WS.ConcMatIndex).E
                IX = WS.SL.Ixx
                Alocal = WS.SL.A
        End Select

        EJ = EJ * MyI.ConvFY / (MyI.ConvDX ^ 2)
        IX = IX * (MyI.ConvDX ^ 4)
        WaleSection_EI = EJ * IX

    End Function
    ''' <summary>
    ''' Only the modulus is scaled, by ConvFY, and the area enters as stored; for multiple steel
    ''' beams BM.A is multiplied by nBeams. A type other than 0 or 1 returns 0.
    ''' </summary>
    Public Function WaleSection_EA(ByRef WS As WaleSection, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double
        Dim EJ, A As Double
        Select Case WS.Type
            Case 0
                EJ = P3.Steel(WS.SteelMatIndex).E
                A = WS.BM.A
                If WS.UseMultipleBeams Then
                    A = A * WS.nBeams
                End If
            Case 1
                EJ = P3.Concrete(WS.ConcMatIndex).E
                A = WS.SL.A

        End Select

        EJ = EJ * MyI.ConvFY
        WaleSection_EA = EJ * A

    End Function
    ''' <summary>
    ''' Uses the same modulus conversion as WaleSection_EI, so for the same section WaleSection_E
    ''' times WaleSection_I equals WaleSection_EI.
    ''' </summary>
    Public Function WaleSection_E(ByRef WS As WaleSection, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double
        Dim EJ, A As Double
        Select Case WS.Type
            Case 0
                EJ = P3.Steel(WS.SteelMatIndex).E
                If WS.UseMultipleBeams Then
                    A = A * WS.nBeams
                End If
            Case 1
                EJ = P3.Concrete(WS.ConcMatIndex).E
                A = WS.SL.A

        End Select

        EJ = EJ * MyI.ConvFY / (MyI.ConvDX ^ 2)
        WaleSection_E = EJ

    End Function
    ''' <summary>
    ''' Returns Ixx (times nBeams for multiple steel beams) or the concrete section's Ixx, scaled by
    ''' ConvDX^4 as in WaleSection_EI.
    ''' </summary>
    Public Function WaleSection_I(ByRef WS As WaleSection, ByRef MyI As ProjectInformation) As Double
        Dim IX, A As Double
        Select Case WS.Type
            Case 0
                IX = WS.BM.Ixx
                If WS.UseMultipleBeams Then
                    IX = IX * WS.nBeams
                    A = A * WS.nBeams
                End If
            Case 1
                IX = WS.SL.Ixx
                A = WS.SL.A
        End Select

        IX = IX * (MyI.ConvDX ^ 4)
        WaleSection_I = IX

    End Function

End Module
