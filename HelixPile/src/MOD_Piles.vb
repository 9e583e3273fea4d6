' Holds pile and wall axial-capacity settings in PileSetting, saves and restores them as delimited
' text or XML, and computes geotechnical axial capacity for walls and single piles. For a wall
' stage, WallAxialGeotechCapacityCalcs places unit skin friction on every soil spring, computes
' end bearing, integrates the friction node by node into cumulative compression and tension
' capacities, adds bearing at and below the base, and then forms demand-to-capacity ratios.
' Module-level routines cover lateral pile groups by fitted coefficients, structural stress checks
' of pile supports, segment-wise capacity of an inclined pile, and factored vertical loads along
' wall nodes. The module array PileSettings is shared, and PileStressCheck_STR reads FSallow from
' its first entry.
Imports System.Xml

Module MOD_Piles

    ''' <summary>
    ''' Holds one set of axial-capacity options. Methods that take a PileSetting argument read that
    ''' argument's fields, but the IgnoreResistanceAboveEXC_TYPE switch in
    ''' WallAxialGeotechCapacityCalcs_Integral and the starting bond choice in
    ''' WallAxialGeotechCapacityCalcs_PlaceSkinFrictionFromBonds read the fields of the instance the
    ''' method is called on. Callers therefore get consistent results only when they call through
    ''' the same object they pass in.
    ''' </summary>
    Public Class PileSetting
        ''' <summary>
        ''' Values of IgnoreResistanceAboveEXC_TYPE, matched by number in
        ''' WallAxialGeotechCapacityCalcs_Integral. 0 integrates friction over the whole wall. 1
        ''' drops segments whose upper node is at or above excavation. 2 and 3 drop driving-face
        ''' friction above a base level, found by Find_VirtualBaseBelowExcavation or set
        ''' DepthIgnoreRES below excavation. 4 skips friction integration and only adds bearing.
        ''' </summary>
        Public Const IgnoreResistance_FALSE As Integer = 0
        Public Const IgnoreResistance_AboveEXC As Integer = 1
        Public Const IgnoreResistance_CIRIA As Integer = 2
        Public Const IgnoreResistance_ToDepthBelowEXC As Integer = 3
        Public Const IgnoreResistance_ALL As Integer = 4

        ''' <summary>
        ''' Percentages, divided by 100 where used, that scale the soil friction angle on steel and
        ''' on concrete faces. The skin-friction routines pick one of them as DFRmain according to
        ''' wall type, and PILE_FindAxialCapacity uses the steel one.
        ''' </summary>
        Public DFRPsteel As Double
        Public DFRPconc As Double
        Public LimitSkinFriction As Boolean
        Public mSkin As Double
        ''' <summary>
        ''' Ratio of tension to compression skin friction when no soil code applies. It also divides
        ''' FSallow to give the tension safety factor, so 3 and 0.5 give 6. A value of zero makes
        ''' that factor infinite, and the tension design friction then becomes 0.
        ''' </summary>
        Public TensionRP As Double
        ''' <summary>
        ''' Copied into the tieback object in PILE_FindAxialCapacity. When UseDFR_mult is on,
        ''' DFRmult multiplies the friction term; when UseC_mult is on, Cmult multiplies the
        ''' cohesion term.
        ''' </summary>
        Public UseDFR_mult As Boolean
        Public DFRmult As Double
        Public UseC_mult As Boolean
        Public Cmult As Double
        '
        Public UseAdhesionFactors As Boolean
        ''' <summary>
        ''' AdhesionFactor reads these to build a piecewise-linear curve: aC1 up to cohesion Clim1,
        ''' aC2 from Clim2 on, and linear between them. Clim1 and Clim2 are in project stress units
        ''' and are the only fields ModifyUnits rescales.
        ''' </summary>
        Public Clim1 As Double
        Public aC1 As Double
        Public Clim2 As Double
        Public aC2 As Double

        ''' <summary>
        ''' IncludeEndBearing gates the wall bearing step. PlugInPipes chooses between the
        ''' full-circle and the ring tip area for pipe supports in PILE_FindAxialCapacity.
        ''' UseFullTip is only stored and persisted here.
        ''' </summary>
        Public IncludeEndBearing As Boolean
        Public PlugInPipes As Boolean
        Public UseFullTip As Boolean

        ''' <summary>
        ''' FSallow is the default skin-friction divisor. Through the soil-code fallbacks it is also
        ''' the default bearing divisor for walls without a base footing. FSbear divides bearing
        ''' only for walls with a base footing. FSeq is only stored and persisted here.
        ''' </summary>
        Public FSallow As Double
        Public FSeq As Double
        Public FSbear As Double
        ''' <summary>
        ''' Starting choice, in the bond-based skin-friction routine, to take unit friction from the
        ''' springs' Bond values instead of stress and friction angle. Wall type can override it.
        ''' </summary>
        Public UseBonds As Boolean

        ''' <summary>
        ''' Holds one of the IgnoreResistance_ constants. DepthIgnoreRES is the distance below
        ''' excavation that type IgnoreResistance_ToDepthBelowEXC uses. AddLoadAboveEXC is only
        ''' stored and persisted here.
        ''' </summary>
        Public IgnoreResistanceAboveEXC_TYPE As Integer
        Public AddLoadAboveEXC As Boolean
        Public DepthIgnoreRES As Double

        ''' <summary>
        ''' MyU selects the cohesion limits: 1 gives 1000 and 2000, and any value of 2 or more gives
        ''' 80 and 160. Any other MyU leaves Clim1, Clim2, aC1 and aC2 at 0, and AdhesionFactor then
        ''' returns aC2, which is 0, for every positive cohesion.
        ''' </summary>
        Public Sub New(ByVal MyU As Integer)
            DFRPsteel = 66
            DFRPconc = 80
            LimitSkinFriction = True
            mSkin = 20
            TensionRP = 0.5
            UseC_mult = False
            UseDFR_mult = False
            Cmult = 1
            DFRmult = 1
            FSallow = 3
            FSeq = 2
            FSbear = 3

            UseAdhesionFactors = True
            Select Case MyU
                Case 1
                    aC1 = 0.8
                    aC2 = 0.5
                    Clim1 = 1000
                    Clim2 = 2000
                Case Is >= 2
                    aC1 = 0.8
                    aC2 = 0.5
                    Clim1 = 80
                    Clim2 = 160
            End Select

            UseAdhesionFactors = True

            IncludeEndBearing = True
            LimitSkinFriction = True
            PlugInPipes = True
            UseFullTip = False

            ' New settings ignore resistance above excavation by default. DepthIgnoreRES and
            ' UseBonds keep the language defaults of 0 and False.
            IgnoreResistanceAboveEXC_TYPE = MOD_Piles.PileSetting.IgnoreResistance_AboveEXC
            AddLoadAboveEXC = False
            '
        End Sub
        ''' <summary>
        ''' Writes the fields as lines separated by DIVS, each ending in vbNewLine, in exactly the
        ''' order StringToPileSetting reads them. Lines after the fourth are added only once MyVER
        ''' reaches the version that introduced them, so text written at an older MyVER parses with
        ''' a reader at that version. Values use implicit string conversion, so Booleans come out as
        ''' True or False.
        ''' </summary>
        Public Function PileSettingToString(ByRef DIVS As String, ByVal MyVER As Double) As String
            Dim ss As String = Nothing
            ss &= UseAdhesionFactors & DIVS & aC1 & DIVS & aC2 & DIVS & Clim1 & DIVS & Clim2 & DIVS & UseC_mult & DIVS & Cmult & vbNewLine
            ss &= UseDFR_mult & DIVS & DFRmult & DIVS & DFRPconc & DIVS & DFRPsteel & vbNewLine
            ss &= FSallow & DIVS & FSeq & vbNewLine
            ss &= IncludeEndBearing & DIVS & LimitSkinFriction & DIVS & mSkin & DIVS & TensionRP & DIVS & UseFullTip & DIVS & PlugInPipes & vbNewLine
            If MyVER >= 9.056 Then ss &= FSbear & vbNewLine
            If MyVER >= 10.008 Then ss &= UseBonds & vbNewLine
            If MyVER >= 12.63 Then
                Dim MyB As Boolean
                ' Versions from 12.63 up to 17.05 store only a yes/no flag. Every type of 1 or
                ' more is written as True, so types 2 to 4 come back as AboveEXC when read at such
                ' a version.
                If IgnoreResistanceAboveEXC_TYPE >= 1 Then MyB = True
                ss &= MyB & DIVS & AddLoadAboveEXC & vbNewLine
            End If
            '
            If MyVER >= 17.05 Then
                ' From 17.05 the integer type and depth follow. The reader takes the flag line
                ' first, and this line then overrides the type set from it.
                ss &= IgnoreResistanceAboveEXC_TYPE & DIVS & DepthIgnoreRES & vbNewLine
            End If
            Return ss
        End Function
        ''' <summary>
        ''' Parses from index n and leaves n just past the settings, so the caller can keep reading.
        ''' A field inside a line ends at the next DIVS, and the step past it is one character, so
        ''' DIVS must be one character long. The last field of a line ends at vbNewLine, and the
        ''' step is two characters, a carriage return and a line feed. Fields convert implicitly, so
        ''' a malformed one throws. Values go into P, not into the instance.
        ''' </summary>
        Public Sub StringToPileSetting(ByRef e As String, ByRef n As Integer, ByRef P As PileSetting, ByRef DIVS As String, ByRef MyVER As Double)
            '
            Dim nEnd As Integer
            Dim ss As String
            ' IndexOf returns -1 when the delimiter is missing. Substring then gets a negative
            ' length and throws, so truncated text ends the parse with an exception.
            nEnd = e.IndexOf(DIVS, n)
            ss = e.Substring(n, nEnd - n)
            P.UseAdhesionFactors = ss
            n += ss.Length + 1
            '
            nEnd = e.IndexOf(DIVS, n)
            ss = e.Substring(n, nEnd - n)
            P.aC1 = ss
            n += ss.Length + 1
            '
            nEnd = e.IndexOf(DIVS, n)
            ss = e.Substring(n, nEnd - n)
            P.aC2 = ss
            n += ss.Length + 1
            '
            nEnd = e.IndexOf(DIVS, n)
            ss = e.Substring(n, nEnd - n)
            P.Clim1 = ss
            n += ss.Length + 1
            '
            nEnd = e.IndexOf(DIVS, n)
            ss = e.Substring(n, nEnd - n)
            P.Clim2 = ss
            n += ss.Length + 1
            '
            nEnd = e.IndexOf(DIVS, n)
            ss = e.Substring(n, nEnd - n)
            P.UseC_mult = ss
            n += ss.Length + 1
            '
            nEnd = e.IndexOf(vbNewLine, n)
            ss = e.Substring(n, nEnd - n)
            P.Cmult = ss
            n += ss.Length + 2
            '
            nEnd = e.IndexOf(DIVS, n)
            ss = e.Substring(n, nEnd - n)
            P.UseDFR_mult = ss
            n += ss.Length + 1
            '
            nEnd = e.IndexOf(DIVS, n)
            ss = e.Substring(n, nEnd - n)
            P.DFRmult = ss
            n += ss.Length + 1
            '
            nEnd = e.IndexOf(DIVS, n)
            ss = e.Substring(n, nEnd - n)
            P.DFRPconc = ss
            n += ss.Length + 1
            ' Text written at or before 9.051 has its concrete factor replaced by the constructor
            ' default of 80 after the read. n has already advanced past the stored field.
            If MyVER <= 9.051 Then P.DFRPconc = 80
            '
            nEnd = e.IndexOf(vbNewLine, n)
            ss = e.Substring(n, nEnd - n)
            P.DFRPsteel = ss
            n += ss.Length + 2
            '
            nEnd = e.IndexOf(DIVS, n)
            ss = e.Substring(n, nEnd - n)
            P.FSallow = ss
            n += ss.Length + 1
            '
            nEnd = e.IndexOf(vbNewLine, n)
            ss = e.Substring(n, nEnd - n)
            P.FSeq = ss
            n += ss.Length + 2
            '
            nEnd = e.IndexOf(DIVS, n)
            ss = e.Substring(n, nEnd - n)
            P.IncludeEndBearing = ss
            n += ss.Length + 1
            '
            nEnd = e.IndexOf(DIVS, n)
            ss = e.Substring(n, nEnd - n)
            P.LimitSkinFriction = ss
            n += ss.Length + 1
            '
            nEnd = e.IndexOf(DIVS, n)
            ss = e.Substring(n, nEnd - n)
            P.mSkin = ss
            n += ss.Length + 1
            '
            nEnd = e.IndexOf(DIVS, n)
            ss = e.Substring(n, nEnd - n)
            P.TensionRP = ss
            n += ss.Length + 1
            '
            nEnd = e.IndexOf(DIVS, n)
            ss = e.Substring(n, nEnd - n)
            P.UseFullTip = ss
            n += ss.Length + 1
            '
            nEnd = e.IndexOf(vbNewLine, n)
            ss = e.Substring(n, nEnd - n)
            P.PlugInPipes = ss
            n += ss.Length + 2
            '
            If MyVER >= 9.056 Then
                nEnd = e.IndexOf(vbNewLine, n)
                ss = e.Substring(n, nEnd - n)
                P.FSbear = ss
                n += ss.Length + 2
            Else
                ' Text older than 9.056 has no bearing factor, so the bearing divisor falls back
                ' to FSallow and n does not move.
                P.FSbear = P.FSallow
            End If
            '
            If MyVER >= 10.008 Then
                ' Each GetTextToCharNew call takes n by reference, and the next call reads from
                ' that n. Reading fields in sequence therefore depends on each call moving n past
                ' the field it returns.
                P.UseBonds = ModMain.GetTextToCharNew(e, n, vbNewLine)
                '
            Else
                ' Text older than 10.008 turns bond-based friction on.
                P.UseBonds = True
            End If
            '
            Dim MyB As Boolean
            Dim ss1 As String
            ' The flag is mapped to AboveEXC or FALSE after this block. Text older than 12.63 has
            ' no flag, so it gets AboveEXC with AddLoadAboveEXC off. A 17.05 value read afterwards
            ' replaces the mapped type.
            If MyVER >= 12.63 Then
                ss1 = ModMain.GetTextToCharNew(e, n, DIVS)
                MyB = ss1
                P.AddLoadAboveEXC = ModMain.GetTextToCharNew(e, n, vbNewLine)
            Else
                MyB = True
                P.AddLoadAboveEXC = False
            End If
            '
            If MyB = True Then P.IgnoreResistanceAboveEXC_TYPE = MOD_Piles.PileSetting.IgnoreResistance_AboveEXC Else P.IgnoreResistanceAboveEXC_TYPE = MOD_Piles.PileSetting.IgnoreResistance_FALSE
            '
            If MyVER >= 17.05 Then
                ss = ModMain.GetTextToCharNew(e, n, DIVS)
                P.IgnoreResistanceAboveEXC_TYPE = ss
                P.DepthIgnoreRES = ModMain.GetTextToCharNew(e, n, vbNewLine)
            End If
        End Sub
        '
        Public Shared Sub WriteXMLarray(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef L As PileSetting())
            ' Writes a GENNAME element marked ID="array". Its Number child holds the upper bound,
            ' which is -1 when L is Nothing, so an empty list is still written. One PileSetting
            ' child follows per entry, with the entry's index as its ID. ReadXMLarray expects
            ' these same element names and uses Number to size the array.
            Dim i As Integer
            Dim S As String = "PileSetting"
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "array")

            Dim UB As Integer = -1
            If Not L Is Nothing Then UB = L.GetUpperBound(0)
            w.WriteElementString("Number", UB)
            If UB >= 0 Then
                For i = 0 To UB
                    L(i).WriteTomXL(w, S, i)
                Next i
            End If
            w.WriteEndElement()
            '
        End Sub
        ''' <summary>
        ''' Rebuilds the array from the nodes WriteXMLarray writes. Number gives the upper bound and
        ''' sizes L. Each PileSetting child fills the next slot in document order, and the ID
        ''' attribute is not read. Every entry starts from the unit-system-1 constructor, so
        ''' elements missing from the XML keep those defaults, including Clim1 1000 and Clim2 2000.
        ''' L stays Nothing when Number is negative.
        ''' </summary>
        Public Shared Sub ReadXMLarray(ByRef wn As XmlNodeList, ByRef L() As PileSetting)
            Dim U As Integer = -1
            Dim UB As Integer = -1
            L = Nothing
            '
            For Each xWN As XmlNode In wn
                With xWN
                    Select Case .LocalName
                        Case Is = "Number"
                            UB = .InnerText
                            If UB >= 0 Then ReDim L(UB)
                        Case Is = "PileSetting"
                            U += 1
                            L(U) = New PileSetting(1)
                            L(U).ReadXML(xWN.ChildNodes)
                    End Select
                    If Not L Is Nothing Then UB = L.GetUpperBound(0)
                End With
            Next
            '
        End Sub
        ''' <summary>
        ''' Writes every field as a child element regardless of version. ReadXML matches on these
        ''' names, so renaming an element here needs the same change there. Numbers and Booleans
        ''' become text by implicit conversion.
        ''' </summary>
        Public Sub WriteTomXL(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef ID As String)

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("DFRPsteel", DFRPsteel)
            w.WriteElementString("DFRPconc", DFRPconc)
            w.WriteElementString("LimitSkinFriction", LimitSkinFriction)
            w.WriteElementString("mSkin", mSkin)
            w.WriteElementString("TensionRP", TensionRP)
            w.WriteElementString("UseDFR_mult", UseDFR_mult)
            w.WriteElementString("DFRmult", DFRmult)
            w.WriteElementString("UseC_mult", UseC_mult)
            w.WriteElementString("Cmult", Cmult)

            w.WriteElementString("UseAdhesionFactors", UseAdhesionFactors)
            w.WriteElementString("Clim1", Clim1)
            w.WriteElementString("aC1", aC1)
            w.WriteElementString("Clim2", Clim2)
            w.WriteElementString("aC2", aC2)

            w.WriteElementString("IncludeEndBearing", IncludeEndBearing)
            w.WriteElementString("PlugInPipes", PlugInPipes)
            w.WriteElementString("UseFullTip", UseFullTip)

            w.WriteElementString("FSallow", FSallow)
            w.WriteElementString("FSeq", FSeq)
            w.WriteElementString("FSbear", FSbear)

            w.WriteElementString("UseBonds", UseBonds)
            w.WriteElementString("IgnoreResistanceAboveEXC_TYPE", IgnoreResistanceAboveEXC_TYPE)
            w.WriteElementString("AddLoadAboveEXC", AddLoadAboveEXC)
            w.WriteElementString("DepthIgnoreRES", DepthIgnoreRES)

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Each recognised element sets the field of the same name, and unknown names are ignored.
        ''' XML that lacks newer elements therefore leaves those fields at their current values.
        ''' Text converts implicitly, so an element whose text does not parse as its field's type
        ''' throws.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xWN As XmlNode In wn
                With xWN
                    Select Case .LocalName
                        Case Is = "DFRPsteel"
                            DFRPsteel = .InnerText
                        Case Is = "DFRPconc"
                            DFRPconc = .InnerText

                        Case Is = "LimitSkinFriction"
                            LimitSkinFriction = .InnerText
                        Case Is = "mSkin"
                            mSkin = .InnerText
                        Case Is = "TensionRP"
                            TensionRP = .InnerText
                        Case Is = "UseDFR_mult"
                            UseDFR_mult = .InnerText
                        Case Is = "DFRmult"
                            DFRmult = .InnerText
                        Case Is = "UseC_mult"
                            UseC_mult = .InnerText
                        Case Is = "Cmult"
                            Cmult = .InnerText

                        Case Is = "UseAdhesionFactors"
                            UseAdhesionFactors = .InnerText
                        Case Is = "Clim1"
                            Clim1 = .InnerText
                        Case Is = "aC1"
                            aC1 = .InnerText
                        Case Is = "Clim2"
                            Clim2 = .InnerText
                        Case Is = "aC2"
                            aC2 = .InnerText

                        Case Is = "IncludeEndBearing"
                            IncludeEndBearing = .InnerText
                        Case Is = "PlugInPipes"
                            PlugInPipes = .InnerText
                        Case Is = "UseFullTip"
                            UseFullTip = .InnerText

                        Case Is = "FSallow"
                            FSallow = .InnerText
                        Case Is = "FSeq"
                            FSeq = .InnerText
                        Case Is = "FSbear"
                            FSbear = .InnerText

                        Case Is = "UseBonds"
                            UseBonds = .InnerText

                        Case Is = "IgnoreResistanceAboveEXC_TYPE"
                            IgnoreResistanceAboveEXC_TYPE = .InnerText
                        Case Is = "AddLoadAboveEXC"
                            AddLoadAboveEXC = .InnerText
                        Case Is = "DepthIgnoreRES"
                            DepthIgnoreRES = .InnerText
                    End Select
                End With
            Next
        End Sub
        ''' <summary>
        ''' Only the cohesion limits carry units; factors, percentages and safety factors are
        ''' dimensionless and stay unchanged. S is changed, not the instance. For example, 1000
        ''' scaled by 0.0123456 gives 12.3456, which becomes 12.35 when DoRound is set and U.rS is
        ''' 2.
        ''' </summary>
        Public Sub ModifyUnits(ByRef S As PileSetting, ByVal U As UnitConversion, ByVal DoRound As Boolean)
            S.Clim1 *= U.S
            S.Clim2 *= U.S
            If DoRound Then
                S.Clim1 = Math.Round(S.Clim1, U.rS)
                S.Clim2 = Math.Round(S.Clim2, U.rS)
            End If

        End Sub
        ''' <summary>
        ''' Reads TB's fields, not the instance's. With UseAdhesionFactors off, cohesion counts in
        ''' full with factor 1. Example: aC1 0.8, aC2 0.5, Clim1 1000 and Clim2 2000 give, for c =
        ''' 1500, 0.8 + 500 × (−0.3) / 1000 = 0.65. When Clim1 equals Clim2, the middle branch never
        ''' applies and the result steps from aC1 straight to aC2.
        ''' </summary>
        Public Function AdhesionFactor(ByRef TB As PileSetting, ByVal c As Double) As Double
            If TB.UseAdhesionFactors Then
                If c <= TB.Clim1 Then AdhesionFactor = TB.aC1
                If c > TB.Clim1 And c < TB.Clim2 Then AdhesionFactor = TB.aC1 + (c - TB.Clim1) * (TB.aC2 - TB.aC1) / (TB.Clim2 - TB.Clim1)
                If c >= TB.Clim2 Then AdhesionFactor = TB.aC2
            Else
                AdhesionFactor = 1
            End If
        End Function
        ''' <summary>
        ''' Runs the per-wall overload for each wall index from 0 to GetNumberOfWalls inclusive.
        ''' Every wall receives the boring tempB that CopyTo filled from MyB1, not MyB1 itself.
        ''' </summary>
        Public Sub WallAxial_CalcGeoAxial(ByRef DS As DesignSection, ByRef MyPS As PileSetting, ByRef MySoils As List(Of Soil), ByRef MyB1 As Boring, ByRef UseBondsB As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            Dim tempB As New Boring(False, False)
            MyB1.CopyTo(tempB, False, False)
            Dim w As Integer
            For w = 0 To DS.GetNumberOfWalls
                WallAxial_CalcGeoAxial(DS, MyPS, w, MySoils, tempB, UseBondsB, MyScratch, P3)
            Next
            '
        End Sub
        ''' <summary>
        ''' The first loop clears each stage's done flag and copies the calculation request from
        ''' wall 0's stage, so wall 0 decides for every wall. Wall type 7 then returns with all
        ''' stages marked not calculated. A stage runs only when it is requested and its wall
        ''' analysis already ran (IsCalculated), and IncludeWallPulloutResistance forces the
        ''' request. An exception ends this wall's remaining stages without being reported.
        ''' </summary>
        Public Sub WallAxial_CalcGeoAxial(ByRef DS As DesignSection, ByRef MyPS As PileSetting, ByRef Windex As Integer, ByRef MySoils As List(Of Soil), ByRef MyB As Boring, ByRef UseBondsB As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            Dim n, DRside As Integer
            Try
                For n = 0 To DS.GetNumberOfStages
                    DS.Staging(Windex).S(n).AxialGeoIsCalculated = False
                    DS.Staging(Windex).S(n).Calculate_AxialGEO = DS.Staging(0).S(n).Calculate_AxialGEO
                Next
                If DS.Staging(Windex).MyWall.WallType = 7 Then Exit Sub
                '
                For n = 0 To DS.GetNumberOfStages
                    If DS.SlopeSR(0).IncludeWallPulloutResistance = True Then DS.Staging(Windex).S(n).Calculate_AxialGEO = True
                    If DS.Staging(Windex).S(n).Calculate_AxialGEO = True AndAlso DS.Staging(Windex).S(n).IsCalculated = True Then
                        DRside = DS.Staging(Windex).S(n).DR_Side
                        WallAxialGeotechCapacityCalcs(n, DS, Windex, DRside, MyPS, MyB, MySoils, UseBondsB, MyScratch, P3)
                    End If
                Next
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' The order of the steps matters. Unit friction is placed on the springs first. End
        ''' bearing comes next, because the integration adds it at the base. The ratios come last,
        ''' because they read the integrated design capacities. The temporary soil code built first
        ''' supplies the safety factors for both friction and bearing. AxialGeoIsCalculated becomes
        ''' True only after the integration succeeds; an earlier exception leaves it False and is
        ''' swallowed here.
        ''' </summary>
        Public Sub WallAxialGeotechCapacityCalcs(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef DRside As Integer, ByRef MyPS As PileSetting, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef UseBondsB As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            Dim UseKsoST As Boolean = False
            Dim tempSCode As General_SoilCode
            Dim CURuserSoilCode As Integer = DS.Return_CurrentUserSoilCode
            Reset_SoilCode(tempSCode)
            DS.Return_TempUserCode(MyN, CURuserSoilCode, tempSCode)
            Try
                '
                If UseBondsB = False Then
                    ' UseBondsB picks the routine. In the bond routine, the wall type and the
                    ' UseBonds setting then decide whether Bond values replace the friction
                    ' formula.
                    DS.Staging(Windex).S(MyN).AxialGeoIsCalculated = False
                    Call WallAxialGeotechCapacityCalcs_PlaceSkinFriction(DS.Staging(Windex).Wres, DS.Staging(Windex).S(MyN), MyN, MyPS, UseKsoST, DS, Windex, tempSCode, DS.GetWallSection(Windex, P3))
                    '
                Else  'use Bonds
                    DS.Staging(Windex).S(MyN).AxialGeoIsCalculated = False
                    Call WallAxialGeotechCapacityCalcs_PlaceSkinFrictionFromBonds(DS.Staging(Windex).Wres, DS.Staging(0).S(MyN), MyN, MyPS, UseKsoST, DS, Windex, tempSCode, MySoils, DS.GetWallSection(Windex, P3))
                End If
                '
                Call WallAxial_CalculateBearing(MyN, DS.Staging(Windex).Wres, MyB, DS, Windex, MySoils, tempSCode, MyPS, DS.GetWallSection(Windex, P3), MyScratch, P3)

                ' The integration takes its driving side from the stage's own DR_Side.
                Dim tempDRM As Integer = DS.Staging(Windex).S(MyN).DR_Side
                Call WallAxialGeotechCapacityCalcs_Integral(MyN, DS, Windex, tempDRM, P3)

                DS.Staging(Windex).S(MyN).AxialGeoIsCalculated = True
                Call WallAxial_CalculatePileSafetyFactors(MyN, DS.Staging(Windex).Wres)
            Catch ex As Exception

            End Try
        End Sub
        Public Sub WallAxialGeotechCapacityCalcs_Integral(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef DRside As Integer, ByRef P3 As Project3D_Deep)
            Dim i, j As Integer
            Dim MyPPax, Mydx, Na() As Double
            Dim MyW As New WallResults
            MyW = DS.Staging(Windex).Wres
            '
            Dim HasKda As Boolean
            Dim Xarray(), Yarray() As Double
            Dim HasBaseBelowEXC As Boolean
            Dim i_PileBottom As Integer
            Dim PerDrive, PerResist, Lperim As Double
            '
            If DS.Staging(Windex).S(MyN).AnyWallIsActive Then
                ' Excavation level is the lower of the last left surface point and the first right
                ' surface point.
                Dim MyEXC As Double = Math.Min(DS.Staging(Windex).S(MyN).SurfaceL(DS.Staging(Windex).S(MyN).SurfaceL.GetUpperBound(0)).Y, DS.Staging(Windex).S(MyN).SurfaceR(0).Y)
                '
                Dim uX As Integer = MyW.RES.EL.GetUpperBound(0)
                Dim SecI(uX) As Double
                Dim SecJ(uX) As Double
                Dim PerLI(uX) As Double
                Dim PerRI(uX) As Double
                Dim PerLJ(uX) As Double
                Dim PerRJ(uX) As Double

                Dim MyElev As Double
                For i = 0 To uX
                    MyElev = MyW.RES.EL(i)
                    ' SecI is the active section reaching upward from the node, and SecJ the one
                    ' reaching downward. A value of -1 leaves that perimeter at 0, so that side
                    ' adds nothing.
                    Call WallAxial_FindActiveWallSectionAtNode(i, MyN, Windex, DS, SecI(i), SecJ(i))
                    If SecI(i) >= 0 Then
                        Call WallEffective_Perimeter(P3.WallSections(SecI(i)), PerDrive, PerResist, Lperim, DS.ProjectInfo)
                        If MyElev >= MyEXC Then
                            PerLI(i) = Lperim
                            PerRI(i) = Lperim
                        Else
                            Select Case DRside
                                Case Is <= 0
                                    PerLI(i) = PerDrive
                                    PerRI(i) = PerResist
                                Case Is = 1
                                    PerLI(i) = PerResist
                                    PerRI(i) = PerDrive
                            End Select
                        End If
                    End If
                    '
                    If SecJ(i) >= 0 Then
                        Call WallEffective_Perimeter(P3.WallSections(SecJ(i)), PerDrive, PerResist, Lperim, DS.ProjectInfo)
                        If MyElev > MyEXC Then
                            PerLJ(i) = Lperim
                            PerRJ(i) = Lperim
                        Else
                            Select Case DRside
                                Case Is <= 0
                                    PerLJ(i) = PerDrive
                                    PerRJ(i) = PerResist
                                Case Is = 1
                                    PerLJ(i) = PerResist
                                    PerRJ(i) = PerDrive
                            End Select
                        End If
                    End If
                Next
                '
                MyW.PaxialCapCompressionGEO(0, MyN) = 0
                ' The top node starts both running sums at zero, and each later node adds one
                ' segment to the value above it.
                MyW.PaxialCapCompressionGEO_DES(0, MyN) = 0
                ReDim Na(uX)
                Dim myEl As Double = MyEXC
                Select Case IgnoreResistanceAboveEXC_TYPE
                    Case 0

                        For i = 1 To uX
                            j = i - 1
                            Mydx = MyW.RES.EL(j) - MyW.RES.EL(i)
                            MyPPax = 0.5 * (MyW.SpLJ(j).tf(MyN) * PerLJ(j) + MyW.SpLI(i).tf(MyN) * PerLI(i)) * Mydx
                            MyPPax = MyPPax + 0.5 * (MyW.SpRJ(j).tf(MyN) * PerRJ(j) + MyW.SpRI(i).tf(MyN) * PerRI(i)) * Mydx
                            MyW.PaxialCapCompressionGEO(i, MyN) = MyW.PaxialCapCompressionGEO(j, MyN) + MyPPax

                            MyPPax = 0.5 * (MyW.SpLJ(j).tfDES(MyN) * PerLJ(j) + MyW.SpLI(i).tfDES(MyN) * PerLI(i)) * Mydx
                            MyPPax = MyPPax + 0.5 * (MyW.SpRJ(j).tfDES(MyN) * PerRJ(j) + MyW.SpRI(i).tfDES(MyN) * PerRI(i)) * Mydx
                            MyW.PaxialCapCompressionGEO_DES(i, MyN) = MyW.PaxialCapCompressionGEO_DES(j, MyN) + MyPPax
                        Next
                    Case 1

                        For i = 1 To uX
                            j = i - 1
                            Mydx = MyW.RES.EL(j) - MyW.RES.EL(i)
                            MyPPax = 0.5 * (MyW.SpLJ(j).tf(MyN) * PerLJ(j) + MyW.SpLI(i).tf(MyN) * PerLI(i)) * Mydx
                            MyPPax = MyPPax + 0.5 * (MyW.SpRJ(j).tf(MyN) * PerRJ(j) + MyW.SpRI(i).tf(MyN) * PerRI(i)) * Mydx
                            ' A segment adds nothing when its upper node is at or above
                            ' excavation, and a segment straddling excavation is dropped whole.
                            ' The sum therefore stays 0 down to the first node below excavation.
                            If MyW.RES.EL(j) >= MyEXC Then
                                MyPPax = 0
                            End If
                            MyW.PaxialCapCompressionGEO(i, MyN) = MyW.PaxialCapCompressionGEO(j, MyN) + MyPPax

                            MyPPax = 0.5 * (MyW.SpLJ(j).tfDES(MyN) * PerLJ(j) + MyW.SpLI(i).tfDES(MyN) * PerLI(i)) * Mydx
                            MyPPax = MyPPax + 0.5 * (MyW.SpRJ(j).tfDES(MyN) * PerRJ(j) + MyW.SpRI(i).tfDES(MyN) * PerRI(i)) * Mydx
                            If MyW.RES.EL(j) >= MyEXC Then
                                MyPPax = 0
                            End If
                            MyW.PaxialCapCompressionGEO_DES(i, MyN) = MyW.PaxialCapCompressionGEO_DES(j, MyN) + MyPPax
                        Next
                    Case 2
                        'calculate base elevation for pile
                        HasBaseBelowEXC = True
                        ' Types 2 and 3 only set the base level myEl here; their integration runs
                        ' after the Select. The node index returned by
                        ' Find_VirtualBaseBelowExcavation is used directly. When it reports
                        ' HasKda, the active bottom of wall 0 or 1 is used instead, and any other
                        ' Windex keeps myEl at excavation level.
                        Call Mod_Math.Array_TransferDoubleRowToSingle(MyW.WI, Xarray, MyN)
                        Call Mod_Math.Array_TransferDoubleRowToSingle(MyW.WJ, Yarray, MyN)
                        Dim MyXML As New MyXML_Result
                        i_PileBottom = MOD_DeepCalculator.Find_VirtualBaseBelowExcavation(MyW, MyN, DRside, uX, Xarray, Yarray, MyXML, False, HasKda, DS.ProjectInfo)
                        If HasKda = False Then
                            myEl = MyW.RES.EL(i_PileBottom)
                        Else
                            Select Case Windex
                                Case 0
                                    myEl = DS.Staging(0).S(MyN).WallBottomActive
                                Case 1
                                    myEl = DS.Staging(1).S(MyN).WallBottomActive
                            End Select
                        End If
                    Case 3
                        HasBaseBelowEXC = True
                        ' Puts the base DepthIgnoreRES below excavation: excavation at 20 and a
                        ' depth of 5 give myEl 15.
                        myEl = MyEXC - DepthIgnoreRES
                    Case 4
                        ' Type 4 jumps past both the compression and the tension integration to
                        ' PlaceBearing. Apart from the zeroed top compression entry, the friction
                        ' columns keep their earlier contents.
                        GoTo SkipCalculatePileGeo

                End Select
                ' The driving face counts only segments whose upper node is at or below myEl,
                ' while the resisting face counts every segment. DRside 0 or less makes the left
                ' face the driving one; otherwise it is the right face.
                If HasBaseBelowEXC Then
                    If DRside <= 0 Then
                        For i = 1 To uX
                            j = i - 1
                            Mydx = MyW.RES.EL(j) - MyW.RES.EL(i)
                            MyPPax = 0
                            If MyW.RES.EL(j) <= myEl Then
                                MyPPax = MyPPax + 0.5 * (MyW.SpLJ(j).tf(MyN) * PerLJ(j) + MyW.SpLI(i).tf(MyN) * PerLI(i)) * Mydx
                            End If
                            MyPPax = MyPPax + 0.5 * (MyW.SpRJ(j).tf(MyN) * PerRJ(j) + MyW.SpRI(i).tf(MyN) * PerRI(i)) * Mydx
                            MyW.PaxialCapCompressionGEO(i, MyN) = MyW.PaxialCapCompressionGEO(j, MyN) + MyPPax

                            MyPPax = 0
                            If MyW.RES.EL(j) <= myEl Then
                                MyPPax = 0.5 * (MyW.SpLJ(j).tfDES(MyN) * PerLJ(j) + MyW.SpLI(i).tfDES(MyN) * PerLI(i)) * Mydx
                            End If
                            MyPPax = MyPPax + 0.5 * (MyW.SpRJ(j).tfDES(MyN) * PerRJ(j) + MyW.SpRI(i).tfDES(MyN) * PerRI(i)) * Mydx
                            MyW.PaxialCapCompressionGEO_DES(i, MyN) = MyW.PaxialCapCompressionGEO_DES(j, MyN) + MyPPax
                        Next
                    Else
                        For i = 1 To uX
                            j = i - 1
                            Mydx = MyW.RES.EL(j) - MyW.RES.EL(i)
                            MyPPax = 0.5 * (MyW.SpLJ(j).tf(MyN) * PerLJ(j) + MyW.SpLI(i).tf(MyN) * PerLI(i)) * Mydx
                            If MyW.RES.EL(j) <= myEl Then
                                MyPPax = MyPPax + 0.5 * (MyW.SpRJ(j).tf(MyN) * PerRJ(j) + MyW.SpRI(i).tf(MyN) * PerRI(i)) * Mydx
                            End If
                            MyW.PaxialCapCompressionGEO(i, MyN) = MyW.PaxialCapCompressionGEO(j, MyN) + MyPPax

                            MyPPax = 0.5 * (MyW.SpLJ(j).tfDES(MyN) * PerLJ(j) + MyW.SpLI(i).tfDES(MyN) * PerLI(i)) * Mydx
                            If MyW.RES.EL(j) <= myEl Then
                                MyPPax = MyPPax + 0.5 * (MyW.SpRJ(j).tfDES(MyN) * PerRJ(j) + MyW.SpRI(i).tfDES(MyN) * PerRI(i)) * Mydx
                            End If
                            MyW.PaxialCapCompressionGEO_DES(i, MyN) = MyW.PaxialCapCompressionGEO_DES(j, MyN) + MyPPax
                        Next
                    End If
                End If

                '  WALL tension capacity
                MyW.PaxialCapTensionGEO(uX, MyN) = 0
                MyW.PaxialCapTensionGEO_DES(uX, MyN) = 0

                ' Tension is summed upward from the deepest node. The value at node i is the
                ' resistance below i, and index 0 holds the total. The tfTension values are used,
                ' and no ignore type except 4 affects this sum.
                For i = uX - 1 To 0 Step -1

                    j = i + 1
                    Mydx = MyW.RES.EL(i) - MyW.RES.EL(j)
                    MyPPax = 0.5 * (MyW.SpLJ(i).tfTension(MyN) * PerLJ(i) + MyW.SpLI(j).tfTension(MyN) * PerLI(j)) * Mydx
                    MyPPax = MyPPax + 0.5 * (MyW.SpRJ(i).tfTension(MyN) * PerRJ(i) + MyW.SpRI(j).tfTension(MyN) * PerRI(j)) * Mydx
                    MyW.PaxialCapTensionGEO(i, MyN) = MyW.PaxialCapTensionGEO(j, MyN) + MyPPax

                    MyPPax = 0.5 * (MyW.SpLJ(i).tfTensionDES(MyN) * PerLJ(i) + MyW.SpLI(j).tfTensionDES(MyN) * PerLI(j)) * Mydx
                    MyPPax = MyPPax + 0.5 * (MyW.SpRJ(i).tfTensionDES(MyN) * PerRJ(i) + MyW.SpRI(j).tfTensionDES(MyN) * PerRI(j)) * Mydx
                    MyW.PaxialCapTensionGEO_DES(i, MyN) = MyW.PaxialCapTensionGEO_DES(j, MyN) + MyPPax
                Next
SkipCalculatePileGeo:
                ' Both paths reach this call. It adds end bearing to every node at or below the
                ' active wall bottom.
                Call WallAxial_PlaceBearing(MyN, MyW, DS.Staging(Windex).S(MyN))
            End If
            '
        End Sub
        ''' <summary>
        ''' MyValI returns the active section reaching up from node i, and MyValJ the one reaching
        ''' down, with -1 where there is none. Nodes outside the active top and bottom get -1 on
        ''' both. Comparisons are rounded to 5 decimals, so a node lying on an element end matches
        ''' it exactly.
        ''' </summary>
        Public Sub WallAxial_FindActiveWallSectionAtNode(ByRef i As Integer, ByRef MyN As Integer, ByRef Windex As Integer, ByRef DS As DesignSection, ByRef MyValI As Integer, ByRef MyValJ As Integer)
            Dim j As Integer
            Dim MyEL, MyTop, MyBottom As Double
            MyEL = DS.Staging(Windex).Wres.RES.EL(i)
            MyTop = DS.Staging(Windex).S(MyN).WallTopActive
            MyBottom = DS.Staging(Windex).S(MyN).WallBottomActive
            If MyEL < MyBottom Or MyEL > MyTop Then
                MyValI = -1
                MyValJ = -1
                Exit Sub
            End If
            '
            If DS.WallElements.Count = 0 Then ' *****************************************
                If Math.Round(MyEL, 5) >= Math.Round(MyTop, 5) Then
                    MyValI = -1
                Else
                    MyValI = DS.MyWallIndex(Windex)
                End If
                If Math.Round(MyEL, 5) = Math.Round(MyTop, 5) Then
                    MyValJ = DS.MyWallIndex(Windex)
                Else
                    If Math.Round(MyEL, 5) <= Math.Round(MyBottom, 5) Then
                        MyValJ = -1
                    Else
                        MyValJ = DS.MyWallIndex(Windex)
                    End If
                End If
            Else ' *****************************************
                MyValI = -1
                MyValJ = -1
                '
                ' first check for top of base wall
                If DS.BaseWallIsActive(Windex, MyN) AndAlso (Math.Round(MyEL, 5) < Math.Round(DS.Staging(Windex).MyWall.Top, 5) And Math.Round(MyEL, 5) >= Math.Round(DS.Staging(Windex).MyWall.Top - DS.Staging(Windex).MyWall.L, 5)) Then
                    MyValI = DS.MyWallIndex(Windex)
                Else
                    'check all wall element tops as long as wall type makes sense (non-integral walls only)
                    For j = 0 To DS.WallElements.Count - 1
                        If DS.WallElements(j).IsActive(MyN) AndAlso DS.WallElements(j).WallIndex = Windex AndAlso (Math.Round(MyEL, 5) < Math.Round(DS.WallElements(j).Top, 5) And Math.Round(MyEL, 5) >= Math.Round(DS.WallElements(j).Bottom, 5)) Then
                            If DS.WallElements(j).PositionOption = 0 Then
                                MyValI = DS.WallElements(j).WallProperty(MyN)
                            End If
                            Exit For
                        End If
                    Next
                End If
                ' now check J-side
                If DS.BaseWallIsActive(Windex, MyN) AndAlso (Math.Round(MyEL, 5) <= Math.Round(DS.Staging(Windex).MyWall.Top, 5) And Math.Round(MyEL, 5) > Math.Round(DS.Staging(Windex).MyWall.Top - DS.Staging(Windex).MyWall.L, 5)) Then
                    MyValJ = DS.MyWallIndex(Windex)
                    Exit Sub
                End If
                For j = 0 To DS.WallElements.Count - 1
                    ' note the LESS than equal symbol - so that for top of element, pick the INTEGRAL setting of the pile above it
                    If DS.WallElements(j).IsActive(MyN) AndAlso DS.WallElements(j).WallIndex = Windex AndAlso (Math.Round(MyEL, 5) <= Math.Round(DS.WallElements(j).Top, 5) And Math.Round(MyEL, 5) > Math.Round(DS.WallElements(j).Bottom, 5)) Then
                        If DS.WallElements(j).PositionOption = 0 Then
                            MyValJ = DS.WallElements(j).WallProperty(MyN)
                        End If
                        Exit Sub
                    End If
                Next
            End If

        End Sub    'supports non-integral BASE wall with integral wall elements
        Public Sub WallAxialGeotechCapacityCalcs_PlaceSkinFriction(ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer, ByRef MyPS As PileSetting, ByRef UseKoStressesB As Boolean, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef tempSCode As General_SoilCode, ByRef Wsec As Wall)
            Dim f, Ai, Aj As Double
            Dim i, WTYPE As Integer
            Dim PER(MyW.SpLI.GetUpperBound(0)) As Double
            Dim PEL(MyW.SpLI.GetUpperBound(0)) As Double
            '
            Dim DFRside As Double = MyPS.TensionRP
            Dim DFRmain As Double

            'INITIALIZE
            Dim MySFall As Double = MyPS.FSallow
            ' These are defaults that the soil-code lookups replace. The tension lookup also
            ' overwrites DFRside, setting it to TensionRP without a soil code and to 1 with one.
            Dim MySFtension As Double = MyPS.FSallow / MyPS.TensionRP
            'SOIL CODE
            WTYPE = WallAxial_Type(Wsec, DS.ProjectInfo)
            MySFall = WallAxial_GetSafetyFactorsFromSoilCode(MyN, DS, tempSCode, MyPS, WTYPE)
            MySFtension = WallAxial_GetSafetyFactorsFromSoilCodeTension(MyN, DS, tempSCode, MyPS, WTYPE, DFRside)
            'PILE MATERIAL DESIGN FACTOR
            Dim UseBondsST As Boolean = UseBonds
            ' Unreinforced type 0 and sheet types 1, 8 and 9 use the steel percentage. Reinforced
            ' type 0 and types 2 to 6 use the concrete one. Unlisted types leave DFRmain at 0, so
            ' tan(0) removes the friction term and only cohesion remains.
            Select Case Wsec.WallType
                Case Is = 0         'STEEL (PREFAB or CIP)
                    If Wsec.UseReinforcement = False Then
                        DFRmain = MyPS.DFRPsteel / 100
                    Else
                        DFRmain = MyPS.DFRPconc / 100
                    End If
                Case Is = 1, 8, 9    'STEEL SHEETS or Raked Steel Sheets
                    DFRmain = MyPS.DFRPsteel / 100
                Case Is = 2, 3     'CIP SECANT PILE (CONCRETE OR STEEL REINFORCED CONCRETE)
                    DFRmain = MyPS.DFRPconc / 100
                Case Is = 4, 5, 6      'Tangent Piles, Diaphragm Wall, Soldier-Pile Tremie Concrete Wall
                    DFRmain = MyPS.DFRPconc / 100
            End Select
            '
            If UseKoStressesB = True Then GoTo KoOption
            '
            For i = 0 To MyW.SpLI.GetUpperBound(0)
                ' Example without a soil code: R 1000, an angle whose tangent is 0.4 and c 0 give
                ' tf 400. Then tfDES is 400 / 3 = 133.3, tfTension is 400 × 0.5 = 200, and
                ' tfTensionDES is 400 / 6 = 66.7. With a soil code, tfTension equals tf and
                ' tfTensionDES is tf / GammaST.
                If MyW.SpLI(i).IsActive(MyN) Then
                    If MyW.SpLI(i).c(MyN) > 0 Then f = MyPS.AdhesionFactor(MyPS, MyW.SpLI(i).c(MyN)) Else f = 0
                    MyW.SpLI(i).tf(MyN) = MyW.SpLI(i).R(MyN) * Math.Tan(MyW.SpLI(i).Fr(MyN) * DFRmain) + MyW.SpLI(i).c(MyN) * f
                    MyW.SpLI(i).tfDES(MyN) = MyW.SpLI(i).tf(MyN) / MySFall
                    'SIDE SHEAR for TENSION capacity
                    MyW.SpLI(i).tfTension(MyN) = MyW.SpLI(i).tf(MyN) * DFRside
                    MyW.SpLI(i).tfTensionDES(MyN) = MyW.SpLI(i).tf(MyN) / MySFtension
                End If
                If MyW.SpLJ(i).IsActive(MyN) Then
                    If MyW.SpLJ(i).c(MyN) > 0 Then f = MyPS.AdhesionFactor(MyPS, MyW.SpLJ(i).c(MyN)) Else f = 0
                    MyW.SpLJ(i).tf(MyN) = MyW.SpLJ(i).R(MyN) * Math.Tan(MyW.SpLJ(i).Fr(MyN) * DFRmain) + MyW.SpLJ(i).c(MyN) * f
                    MyW.SpLJ(i).tfDES(MyN) = MyW.SpLJ(i).tf(MyN) / MySFall
                    'SIDE SHEAR for TENSION capacity
                    MyW.SpLJ(i).tfTension(MyN) = MyW.SpLJ(i).tf(MyN) * DFRside
                    MyW.SpLJ(i).tfTensionDES(MyN) = MyW.SpLJ(i).tf(MyN) / MySFtension
                End If
                If MyW.SpRI(i).IsActive(MyN) Then
                    If MyW.SpRI(i).c(MyN) > 0 Then f = MyPS.AdhesionFactor(MyPS, MyW.SpRI(i).c(MyN)) Else f = 0
                    MyW.SpRI(i).tf(MyN) = MyW.SpRI(i).R(MyN) * Math.Tan(MyW.SpRI(i).Fr(MyN) * DFRmain) + MyW.SpRI(i).c(MyN) * f
                    MyW.SpRI(i).tfDES(MyN) = MyW.SpRI(i).tf(MyN) / MySFall
                    'SIDE SHEAR for TENSION capacity
                    MyW.SpRI(i).tfTension(MyN) = MyW.SpRI(i).tf(MyN) * DFRside
                    MyW.SpRI(i).tfTensionDES(MyN) = MyW.SpRI(i).tf(MyN) / MySFtension
                End If
                If MyW.SpRJ(i).IsActive(MyN) Then
                    If MyW.SpRJ(i).c(MyN) > 0 Then f = MyPS.AdhesionFactor(MyPS, MyW.SpRJ(i).c(MyN)) Else f = 0
                    MyW.SpRJ(i).tf(MyN) = MyW.SpRJ(i).R(MyN) * Math.Tan(MyW.SpRJ(i).Fr(MyN) * DFRmain) + MyW.SpRJ(i).c(MyN) * f
                    MyW.SpRJ(i).tfDES(MyN) = MyW.SpRJ(i).tf(MyN) / MySFall
                    'SIDE SHEAR for TENSION capacity
                    MyW.SpRJ(i).tfTension(MyN) = MyW.SpRJ(i).tf(MyN) * DFRside
                    MyW.SpRJ(i).tfTensionDES(MyN) = MyW.SpRJ(i).tf(MyN) / MySFtension
                End If
                PER(i) = MyW.SpRI(i).tf(MyN) + MyW.SpLI(i).tf(MyN)
                PEL(i) = MyW.SpRJ(i).tf(MyN) + MyW.SpLJ(i).tf(MyN)
            Next i
            Exit Sub
KoOption:
            For i = 0 To MyW.SpLI.GetUpperBound(0)
                ' The normal stress is rebuilt as the spring's Ko times the vertical stress SvL at
                ' the node. The rest of the calculation matches the R-based loop.
                Ai = MyW.SpLI(i).Ko(MyN)
                If MyW.SpLI(i).IsActive(MyN) Then
                    If MyW.SpLI(i).c(MyN) > 0 Then f = MyPS.AdhesionFactor(MyPS, MyW.SpLI(i).c(MyN)) Else f = 0
                    MyW.SpLI(i).tf(MyN) = Ai * MyW.SvL(i, MyN) * Math.Tan(MyW.SpLI(i).Fr(MyN) * DFRmain) + MyW.SpLI(i).c(MyN) * f
                    MyW.SpLI(i).tfDES(MyN) = MyW.SpLI(i).tf(MyN) / MySFall
                    'SIDE SHEAR for TENSION capacity
                    MyW.SpLI(i).tfTension(MyN) = MyW.SpLI(i).tf(MyN) * DFRside
                    MyW.SpLI(i).tfTensionDES(MyN) = MyW.SpLI(i).tf(MyN) / MySFtension
                End If
                Aj = MyW.SpLJ(i).Ko(MyN)
                If MyW.SpLJ(i).IsActive(MyN) Then
                    If MyW.SpLJ(i).c(MyN) > 0 Then f = MyPS.AdhesionFactor(MyPS, MyW.SpLJ(i).c(MyN)) Else f = 0
                    MyW.SpLJ(i).tf(MyN) = Aj * MyW.SvL(i, MyN) * Math.Tan(MyW.SpLJ(i).Fr(MyN) * DFRmain) + MyW.SpLJ(i).c(MyN) * f
                    MyW.SpLJ(i).tfDES(MyN) = MyW.SpLJ(i).tf(MyN) / MySFall
                    'SIDE SHEAR for TENSION capacity
                    MyW.SpLJ(i).tfTension(MyN) = MyW.SpLJ(i).tf(MyN) * DFRside
                    MyW.SpLJ(i).tfTensionDES(MyN) = MyW.SpLJ(i).tf(MyN) / MySFtension
                End If
                Ai = MyW.SpRI(i).Ko(MyN)
                If MyW.SpRI(i).IsActive(MyN) Then
                    If MyW.SpRI(i).c(MyN) > 0 Then f = MyPS.AdhesionFactor(MyPS, MyW.SpRI(i).c(MyN)) Else f = 0
                    MyW.SpRI(i).tf(MyN) = Ai * MyW.SvL(i, MyN) * Math.Tan(MyW.SpRI(i).Fr(MyN) * DFRmain) + MyW.SpRI(i).c(MyN) * f
                    MyW.SpRI(i).tfDES(MyN) = MyW.SpRI(i).tf(MyN) / MySFall
                    'SIDE SHEAR for TENSION capacity
                    MyW.SpRI(i).tfTension(MyN) = MyW.SpRI(i).tf(MyN) * DFRside
                    MyW.SpRI(i).tfTensionDES(MyN) = MyW.SpRI(i).tf(MyN) / MySFtension
                End If
                Aj = MyW.SpRJ(i).Ko(MyN)
                If MyW.SpRJ(i).IsActive(MyN) Then
                    If MyW.SpRJ(i).c(MyN) > 0 Then f = MyPS.AdhesionFactor(MyPS, MyW.SpRJ(i).c(MyN)) Else f = 0
                    MyW.SpRJ(i).tf(MyN) = Aj * MyW.SvL(i, MyN) * Math.Tan(MyW.SpRJ(i).Fr(MyN) * DFRmain) + MyW.SpRJ(i).c(MyN) * f
                    MyW.SpRJ(i).tfDES(MyN) = MyW.SpRJ(i).tf(MyN) / MySFall
                    'SIDE SHEAR for TENSION capacity
                    MyW.SpRJ(i).tfTension(MyN) = MyW.SpRJ(i).tf(MyN) * DFRside
                    MyW.SpRJ(i).tfTensionDES(MyN) = MyW.SpRJ(i).tf(MyN) / MySFtension
                End If
            Next i
        End Sub
        ''' <summary>
        ''' Gives the same outputs as the non-bond routine, except that when UseBondsST holds, the
        ''' unit friction is the spring's Bond times Mydz, with neither stress nor adhesion.
        ''' UseBondsST starts from this instance's UseBonds. It is forced on for an unreinforced
        ''' type 0 wall whose beam depth is below W, and forced off for sheet types 1, 8 and 9.
        ''' </summary>
        Sub WallAxialGeotechCapacityCalcs_PlaceSkinFrictionFromBonds(ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer, ByRef MyPS As PileSetting, ByRef UseKoStressesB As Boolean, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef tempSCode As General_SoilCode, ByRef MySoils As List(Of Soil), ByRef MyWsec As Wall)
            Dim f, Ai, Aj As Double
            Dim i, WTYPE As Integer
            Dim PER(MyW.SpLI.GetUpperBound(0)) As Double
            Dim PEL(MyW.SpLI.GetUpperBound(0)) As Double
            '
            Dim DFRside As Double = MyPS.TensionRP
            Dim DFRmain As Double
            ' Factor applied to Bond values: 0.144 for unit system 1, ConvC for the others, and
            ' ConvC × 10000 for unit system 5.
            Dim Mydz As Double = 1
            If DS.ProjectInfo.UnitSystem = 1 Then
                Mydz = 0.144
            Else
                Mydz = DS.ProjectInfo.ConvC
                If DS.ProjectInfo.UnitSystem = 5 Then Mydz *= 10000
            End If

            'INITIALIZE
            Dim MySFall As Double = MyPS.FSallow
            Dim MySFtension As Double = MyPS.FSallow / MyPS.TensionRP
            'SOIL CODE
            WTYPE = WallAxial_Type(MyWsec, DS.ProjectInfo)
            MySFall = WallAxial_GetSafetyFactorsFromSoilCode(MyN, DS, tempSCode, MyPS, WTYPE)
            MySFtension = WallAxial_GetSafetyFactorsFromSoilCodeTension(MyN, DS, tempSCode, MyPS, WTYPE, DFRside)
            'PILE MATERIAL DESIGN FACTOR
            Dim UseBondsST As Boolean = UseBonds
            Select Case MyWsec.WallType
                Case Is = 0         'STEEL (PREFAB or CIP)
                    If MyWsec.UseReinforcement = False Then
                        DFRmain = MyPS.DFRPsteel / 100
                        'force bonds into calculation
                        If Math.Round(MyWsec.Beam.D, 3) < Math.Round(MyWsec.W, 3) Then UseBondsST = True
                        '
                    Else
                        DFRmain = MyPS.DFRPconc / 100
                    End If
                Case Is = 1, 8, 9           'STEEL SHEETS or Raked Steel Sheets
                    DFRmain = MyPS.DFRPsteel / 100
                    UseBondsST = False
                Case Is = 2, 3          'CIP SECANT PILE (CONCRETE OR STEEL REINFORCED CONCRETE)
                    DFRmain = MyPS.DFRPconc / 100
                Case Is = 4, 5, 6       'Tangent Piles, Diaphragm Wall, Soldier-Pile Tremie Concrete Wall
                    DFRmain = MyPS.DFRPconc / 100
            End Select
            '
            If UseKoStressesB = True Then GoTo KoOption
            '
            For i = 0 To MyW.SpLI.GetUpperBound(0)
                If MyW.SpLI(i).IsActive(MyN) Then
                    If MyW.SpLI(i).c(MyN) > 0 Then f = MyPS.AdhesionFactor(MyPS, MyW.SpLI(i).c(MyN)) Else f = 0
                    If UseBondsST = True Then
                        MyW.SpLI(i).tf(MyN) = MyW.SpLI(i).Bond(MyN) * Mydz
                    Else
                        MyW.SpLI(i).tf(MyN) = MyW.SpLI(i).R(MyN) * Math.Tan(MyW.SpLI(i).Fr(MyN) * DFRmain) + MyW.SpLI(i).c(MyN) * f
                    End If
                    MyW.SpLI(i).tfDES(MyN) = MyW.SpLI(i).tf(MyN) / MySFall
                    'SIDE SHEAR for TENSION capacity
                    MyW.SpLI(i).tfTension(MyN) = MyW.SpLI(i).tf(MyN) * DFRside
                    MyW.SpLI(i).tfTensionDES(MyN) = MyW.SpLI(i).tf(MyN) / MySFtension
                End If
                If MyW.SpLJ(i).IsActive(MyN) Then
                    If MyW.SpLJ(i).c(MyN) > 0 Then f = MyPS.AdhesionFactor(MyPS, MyW.SpLJ(i).c(MyN)) Else f = 0
                    If UseBondsST = True Then
                        MyW.SpLJ(i).tf(MyN) = MyW.SpLJ(i).Bond(MyN) * Mydz
                    Else
                        MyW.SpLJ(i).tf(MyN) = MyW.SpLJ(i).R(MyN) * Math.Tan(MyW.SpLJ(i).Fr(MyN) * DFRmain) + MyW.SpLJ(i).c(MyN) * f
                    End If
                    MyW.SpLJ(i).tfDES(MyN) = MyW.SpLJ(i).tf(MyN) / MySFall
                    'SIDE SHEAR for TENSION capacity
                    MyW.SpLJ(i).tfTension(MyN) = MyW.SpLJ(i).tf(MyN) * DFRside
                    MyW.SpLJ(i).tfTensionDES(MyN) = MyW.SpLJ(i).tf(MyN) / MySFtension
                End If
                If MyW.SpRI(i).IsActive(MyN) Then
                    If MyW.SpRI(i).c(MyN) > 0 Then f = MyPS.AdhesionFactor(MyPS, MyW.SpRI(i).c(MyN)) Else f = 0
                    If UseBondsST = True Then
                        MyW.SpRI(i).tf(MyN) = MyW.SpRI(i).Bond(MyN) * Mydz
                    Else
                        MyW.SpRI(i).tf(MyN) = MyW.SpRI(i).R(MyN) * Math.Tan(MyW.SpRI(i).Fr(MyN) * DFRmain) + MyW.SpRI(i).c(MyN) * f
                    End If
                    MyW.SpRI(i).tfDES(MyN) = MyW.SpRI(i).tf(MyN) / MySFall
                    'SIDE SHEAR for TENSION capacity
                    MyW.SpRI(i).tfTension(MyN) = MyW.SpRI(i).tf(MyN) * DFRside
                    MyW.SpRI(i).tfTensionDES(MyN) = MyW.SpRI(i).tf(MyN) / MySFtension
                End If
                If MyW.SpRJ(i).IsActive(MyN) Then
                    If MyW.SpRJ(i).c(MyN) > 0 Then f = MyPS.AdhesionFactor(MyPS, MyW.SpRJ(i).c(MyN)) Else f = 0
                    If UseBondsST = True Then
                        MyW.SpRJ(i).tf(MyN) = MyW.SpRJ(i).Bond(MyN) * Mydz
                    Else
                        MyW.SpRJ(i).tf(MyN) = MyW.SpRJ(i).R(MyN) * Math.Tan(MyW.SpRJ(i).Fr(MyN) * DFRmain) + MyW.SpRJ(i).c(MyN) * f
                    End If
                    MyW.SpRJ(i).tfDES(MyN) = MyW.SpRJ(i).tf(MyN) / MySFall
                    'SIDE SHEAR for TENSION capacity
                    MyW.SpRJ(i).tfTension(MyN) = MyW.SpRJ(i).tf(MyN) * DFRside
                    MyW.SpRJ(i).tfTensionDES(MyN) = MyW.SpRJ(i).tf(MyN) / MySFtension
                End If
                PER(i) = MyW.SpRI(i).tf(MyN) + MyW.SpLI(i).tf(MyN)
                PEL(i) = MyW.SpRJ(i).tf(MyN) + MyW.SpLJ(i).tf(MyN)
            Next i
            Exit Sub
KoOption:
            For i = 0 To MyW.SpLI.GetUpperBound(0)
                Ai = MyW.SpLI(i).Ko(MyN)
                If MyW.SpLI(i).IsActive(MyN) Then
                    If MyW.SpLI(i).c(MyN) > 0 Then f = MyPS.AdhesionFactor(MyPS, MyW.SpLI(i).c(MyN)) Else f = 0
                    If UseBondsST = True Then
                        MyW.SpLI(i).tf(MyN) = MyW.SpLI(i).Bond(MyN) * Mydz
                    Else
                        MyW.SpLI(i).tf(MyN) = Ai * MyW.SvL(i, MyN) * Math.Tan(MyW.SpLI(i).Fr(MyN) * DFRmain) + MyW.SpLI(i).c(MyN) * f
                    End If
                    MyW.SpLI(i).tfDES(MyN) = MyW.SpLI(i).tf(MyN) / MySFall
                    'SIDE SHEAR for TENSION capacity
                    MyW.SpLI(i).tfTension(MyN) = MyW.SpLI(i).tf(MyN) * DFRside
                    MyW.SpLI(i).tfTensionDES(MyN) = MyW.SpLI(i).tf(MyN) / MySFtension
                End If
                Aj = MyW.SpLJ(i).Ko(MyN)
                If MyW.SpLJ(i).IsActive(MyN) Then
                    If MyW.SpLJ(i).c(MyN) > 0 Then f = MyPS.AdhesionFactor(MyPS, MyW.SpLJ(i).c(MyN)) Else f = 0
                    If UseBondsST = True Then
                        MyW.SpLJ(i).tf(MyN) = MyW.SpLJ(i).Bond(MyN) * Mydz
                    Else
                        MyW.SpLJ(i).tf(MyN) = Aj * MyW.SvL(i, MyN) * Math.Tan(MyW.SpLJ(i).Fr(MyN) * DFRmain) + MyW.SpLJ(i).c(MyN) * f
                    End If
                    MyW.SpLJ(i).tfDES(MyN) = MyW.SpLJ(i).tf(MyN) / MySFall
                    'SIDE SHEAR for TENSION capacity
                    MyW.SpLJ(i).tfTension(MyN) = MyW.SpLJ(i).tf(MyN) * DFRside
                    MyW.SpLJ(i).tfTensionDES(MyN) = MyW.SpLJ(i).tf(MyN) / MySFtension
                End If
                Ai = MyW.SpRI(i).Ko(MyN)
                If MyW.SpRI(i).IsActive(MyN) Then
                    If MyW.SpRI(i).c(MyN) > 0 Then f = MyPS.AdhesionFactor(MyPS, MyW.SpRI(i).c(MyN)) Else f = 0
                    If UseBondsST = True Then
                        MyW.SpRI(i).tf(MyN) = MyW.SpRI(i).Bond(MyN) * Mydz
                    Else
                        MyW.SpRI(i).tf(MyN) = Ai * MyW.SvL(i, MyN) * Math.Tan(MyW.SpRI(i).Fr(MyN) * DFRmain) + MyW.SpRI(i).c(MyN) * f
                    End If
                    MyW.SpRI(i).tfDES(MyN) = MyW.SpRI(i).tf(MyN) / MySFall
                    'SIDE SHEAR for TENSION capacity
                    MyW.SpRI(i).tfTension(MyN) = MyW.SpRI(i).tf(MyN) * DFRside
                    MyW.SpRI(i).tfTensionDES(MyN) = MyW.SpRI(i).tf(MyN) / MySFtension
                End If
                Aj = MyW.SpRJ(i).Ko(MyN)
                If MyW.SpRJ(i).IsActive(MyN) Then
                    If MyW.SpRJ(i).c(MyN) > 0 Then f = MyPS.AdhesionFactor(MyPS, MyW.SpRJ(i).c(MyN)) Else f = 0
                    If UseBondsST = True Then
                        MyW.SpRJ(i).tf(MyN) = MyW.SpRJ(i).Bond(MyN) * Mydz
                    Else
                        MyW.SpRJ(i).tf(MyN) = Aj * MyW.SvL(i, MyN) * Math.Tan(MyW.SpRJ(i).Fr(MyN) * DFRmain) + MyW.SpRJ(i).c(MyN) * f
                    End If
                    MyW.SpRJ(i).tfDES(MyN) = MyW.SpRJ(i).tf(MyN) / MySFall
                    'SIDE SHEAR for TENSION capacity
                    MyW.SpRJ(i).tfTension(MyN) = MyW.SpRJ(i).tf(MyN) * DFRside
                    MyW.SpRJ(i).tfTensionDES(MyN) = MyW.SpRJ(i).tf(MyN) / MySFtension
                End If

            Next i
        End Sub
        ''' <summary>
        ''' Returns per-run perimeters: PER_Drive for the driving face, PER_Resist for the resisting
        ''' face, and PER_AboveExc for both faces above excavation. Each face gets half of a pile's
        ''' perimeter, or a sheet width. The GoTo labels route every case into the final step, which
        ''' caps both face values at the spacing S.
        ''' </summary>
        Public Sub WallEffective_Perimeter(ByRef W As Wall, ByRef PER_Drive As Double, ByRef PER_Resist As Double, ByRef PER_AboveExc As Double, ByRef MyI As ProjectInformation)
            Dim PER_Main, PER_OffSets, PER_Above As Double
            Dim UseMain, UseOffSets As Boolean

            ' Type 0: reinforced piles, and unreinforced beams no deeper than the hole width W,
            ' take half the hole circumference, π × W / 2, on each face. Deeper beams take half
            ' the steel perimeter. Example: W 2 and S 6 give 3.14 per face.
            If W.WallType = 0 Then
                PER_Above = W.S
                If W.UseReinforcement = False Then
                    If Math.Round(W.Beam.D * MyI.ConvDX, 3) <= Math.Round(W.W, 3) Then UseMain = True : GoTo SkipSingleBeam
                    PER_Main = WallEffective_PerimeterSteelBeam(W, MyI) / 2
                    PER_OffSets = PER_Main
                Else 'is reinforced CIP
                    UseMain = True
                    GoTo SkipSingleBeam
                End If
            End If
            ' Sheet, diaphragm and tremie types, and type 2 piles at least two widths apart, use
            ' the smaller of Swater and S on each face, and S above excavation.
            If W.WallType = 1 Or W.WallType = 4 Or W.WallType = 5 Or W.WallType = 6 Then
                UseOffSets = True : GoTo SkipToOffSets
            End If
            ' Overlapping type 2 piles use half the circumference capped at S/2; type 3 caps it at
            ' S.
            If W.WallType = 2 Then
                If W.W * 2 <= W.S Then
                    UseOffSets = True : GoTo SkipToOffSets
                End If
                PER_Main = Math.PI * W.W / 2
                PER_Main = Math.Min(PER_Main, W.S / 2)
                PER_OffSets = PER_Main
                GoTo SkipWallSheets
            End If
            If W.WallType = 3 Then
                PER_Main = Math.PI * W.W / 2
                PER_Main = Math.Min(PER_Main, W.S)
                PER_OffSets = PER_Main
                GoTo SkipWallSheets
            End If
            '
SkipSingleBeam:
            If UseMain = True Then
                PER_Main = Math.PI * W.W / 2
                PER_OffSets = Math.PI * W.W / 2
                GoTo SkipWallSheets
            End If
SkipToOffSets:
            If UseOffSets = True Then
                PER_Main = Math.Min(W.Swater, W.S)
                PER_OffSets = PER_Main
                PER_Above = W.S
            End If
SkipWallSheets:
            '
            PER_Main = Math.Min(PER_Main, W.S)
            PER_OffSets = Math.Min(PER_OffSets, W.S)
            PER_Drive = PER_Main
            PER_Resist = PER_OffSets
            PER_AboveExc = PER_Above
            '
        End Sub
        ''' <summary>
        ''' Gives the full section perimeter in beam units, then scales it by ConvDX. A pipe is π ×
        ''' D. A double channel is (2 × bf + D) × 2. Single channels and other shapes are 2 × bf + 2
        ''' × D, so bf 10 and D 12 give 44 before scaling.
        ''' </summary>
        Public Function WallEffective_PerimeterSteelBeam(ByRef W As Wall, ByRef MyI As ProjectInformation) As Double
            If W.Beam.Type = 1 Then  'pipe
                WallEffective_PerimeterSteelBeam = W.Beam.D * Math.PI
                '
            ElseIf W.Beam.Type = 3 Then 'channel
                If W.UseDoubleChannel Then
                    WallEffective_PerimeterSteelBeam = (W.Beam.bf * 2 + W.Beam.D) * 2
                Else
                    WallEffective_PerimeterSteelBeam = W.Beam.bf * 2 + W.Beam.D * 2
                End If
                '
            Else 'wide flange
                WallEffective_PerimeterSteelBeam = W.Beam.bf * 2 + W.Beam.D * 2
            End If
            '
            WallEffective_PerimeterSteelBeam *= MyI.ConvDX

        End Function
        ''' <summary>
        ''' Chooses the row of the soil code's PileR table. Sheets, and unreinforced type 0 whose
        ''' hole is no wider than the scaled flange width bf, give 0. Reinforced type 0, wider holes
        ''' and types 2 to 6 give 1. Unlisted types return 0.
        ''' </summary>
        Public Function WallAxial_Type(ByRef MyW As Wall, ByRef MyI As ProjectInformation) As Integer
            Select Case MyW.WallType
                Case 0
                    If MyW.UseReinforcement = False Then
                        WallAxial_Type = 0
                        If Math.Round(MyW.W, 4) > Math.Round(MyW.Beam.bf * MyI.ConvDX, 4) Then WallAxial_Type = 1
                    Else
                        WallAxial_Type = 1
                    End If
                Case 1
                    WallAxial_Type = 0
                Case 2, 3
                    WallAxial_Type = 1
                Case 4, 5, 6
                    WallAxial_Type = 1
            End Select
        End Function
        ''' <summary>
        ''' Returns FSallow unless stage MyN of wall 0 uses a soil code or stage 0 of wall 0 uses
        ''' multiple codes. In that case it returns GammaS from row WTYPE at combination RcombPiles,
        ''' or at combination 0 with multiple codes. These flags always come from wall 0, whichever
        ''' wall is being calculated.
        ''' </summary>
        Public Function WallAxial_GetSafetyFactorsFromSoilCode(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempSCODE As General_SoilCode, ByRef MyPS As PileSetting, ByRef WTYPE As Integer) As Double
            Dim MySF As Double = MyPS.FSallow
            Dim iComb As Integer = 0
            If DS.Staging(0).S(MyN).SoilCode_Use Or DS.Staging(0).S(0).UseMultipleCodes Then
                iComb = tempSCODE.S(0).RcombPiles
                If DS.Staging(0).S(0).UseMultipleCodes Then iComb = 0
                MySF = tempSCODE.PileR(WTYPE).GammaS(iComb)
            End If
            Return MySF
        End Function
        ''' <summary>
        ''' Uses the same selection as the skin factor and returns GammaB. Without a soil code it
        ''' falls back to FSallow, not FSbear.
        ''' </summary>
        Public Function WallAxial_GetSafetyFactorsFromSoilCodeBearing(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempSCODE As General_SoilCode, ByRef MyPS As PileSetting, ByRef WTYPE As Integer) As Double
            Dim MySF As Double = MyPS.FSallow
            Dim iComb As Integer = 0
            If DS.Staging(0).S(MyN).SoilCode_Use Or DS.Staging(0).S(0).UseMultipleCodes Then
                iComb = tempSCODE.S(0).RcombPiles
                If DS.Staging(0).S(0).UseMultipleCodes Then iComb = 0
                MySF = tempSCODE.PileR(WTYPE).GammaB(iComb)
            End If
            Return MySF
        End Function
        ''' <summary>
        ''' Also sets aTension. Without a soil code, aTension is TensionRP and the factor is FSallow
        ''' / TensionRP, so 3 and 0.5 give 6. With a soil code, aTension is 1 and GammaST alone
        ''' governs.
        ''' </summary>
        Public Function WallAxial_GetSafetyFactorsFromSoilCodeTension(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempSCODE As General_SoilCode, ByRef MyPS As PileSetting, ByRef WTYPE As Integer, ByRef aTension As Double) As Double
            Dim MySF As Double = MyPS.FSallow / MyPS.TensionRP
            aTension = MyPS.TensionRP
            Dim iComb As Integer = 0
            If DS.Staging(0).S(MyN).SoilCode_Use Or DS.Staging(0).S(0).UseMultipleCodes Then
                iComb = tempSCODE.S(0).RcombPiles
                If DS.Staging(0).S(0).UseMultipleCodes Then iComb = 0
                MySF = tempSCODE.PileR(WTYPE).GammaST(iComb)
                aTension = 1
            End If
            Return MySF
        End Function
        ''' <summary>
        ''' Reads each sum where it is complete: compression at the deepest node and tension at the
        ''' top node. Ratios are demand over capacity, so PmaxST 50 against 200 gives 0.25. A zero
        ''' capacity gives the ratio 100, and PminST is taken by absolute value.
        ''' </summary>
        Public Sub WallAxial_CalculatePileSafetyFactors(ByRef MyN As Integer, ByRef MyW As WallResults)
            Try
                Dim uX As Integer = MyW.RES.EL.GetUpperBound(0)
                MyW.PileCap_Comp(MyN) = MyW.PaxialCapCompressionGEO_DES(uX, MyN)
                MyW.PileCap_Tension(MyN) = MyW.PaxialCapTensionGEO_DES(0, MyN)
                If MyW.PileCap_Comp(MyN) <> 0 Then
                    MyW.RAT_PileComp(MyN) = MyW.RES.PmaxST(MyN) / MyW.PileCap_Comp(MyN)
                Else
                    MyW.RAT_PileComp(MyN) = 100
                End If
                If MyW.PileCap_Tension(MyN) <> 0 Then
                    MyW.RAT_PileTension(MyN) = Math.Abs(MyW.RES.PminST(MyN)) / MyW.PileCap_Tension(MyN)
                Else
                    MyW.RAT_PileTension(MyN) = 100
                End If
                MyW.PileCapIsCalculated(MyN) = True
            Catch ex As Exception
                MyW.PileCapIsCalculated(MyN) = False
            End Try
        End Sub
        Public Sub WallAxial_SetLocalRatEnvelopes(ByRef DS As DesignSection)
            Dim w As Integer
            For w = 0 To DS.GetNumberOfWalls
                WallAxial_SetLocalRatEnvelopes(DS.Staging(w).Wres)
            Next
        End Sub
        ''' <summary>
        ''' Keeps the largest ratio over stages whose capacities were calculated, scanning up to one
        ''' less than the ratio array's upper bound. Both envelopes start at 0, so they stay 0 when
        ''' no stage was calculated.
        ''' </summary>
        Public Sub WallAxial_SetLocalRatEnvelopes(ByRef MyW As WallResults)
            Try
                Dim uN As Integer = MyW.RAT_PileComp.GetUpperBound(0) - 1
                MyW.RAT_PileCompENV = 0
                MyW.RAT_PileTensionENV = 0
                Dim n As Integer
                For n = 0 To uN
                    If MyW.PileCapIsCalculated(n) Then
                        MyW.RAT_PileCompENV = Math.Max(MyW.RAT_PileCompENV, MyW.RAT_PileComp(n))
                        MyW.RAT_PileTensionENV = Math.Max(MyW.RAT_PileTensionENV, MyW.RAT_PileTension(n))
                    End If
                Next
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' A wall with a base footing divides by FSbear. Without one, the divisor comes from the
        ''' soil-code bearing lookup. Any exception zeroes both values and is rethrown to the
        ''' caller.
        ''' </summary>
        Public Sub WallAxial_CalculateBearing(ByRef MyN As Integer, ByRef MyW As WallResults, ByVal MyB As Boring, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef MyPS As PileSetting, ByRef Wsec As Wall, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            Try
                If Not MyPS.IncludeEndBearing Then
                    MyW.PaxialBearingCap(MyN) = 0
                    MyW.PaxialBearingCap_DES(MyN) = 0
                Else
                    Dim WTYPE As Integer
                    Dim MySF As Double = MyPS.FSbear
                    If Not DS.MyWall(Windex).HasBaseFooting Then
                        WTYPE = WallAxial_Type(Wsec, DS.ProjectInfo)
                        MySF = WallAxial_GetSafetyFactorsFromSoilCodeBearing(MyN, DS, tempUserCode, MyPS, WTYPE)
                    End If
                    MyW.PaxialBearingCap(MyN) = WallAxial_CalculateBearingULT(MyN, Wsec, MyB, DS, Windex, MySoils, tempUserCode, MyPS, MyW, MyScratch, P3)
                    MyW.PaxialBearingCap_DES(MyN) = MyW.PaxialBearingCap(MyN) / MySF
                End If
            Catch ex As Exception
                MyW.PaxialBearingCap(MyN) = 0
                MyW.PaxialBearingCap_DES(MyN) = 0
                Throw
            End Try
        End Sub
        ''' <summary>
        ''' Averages soil properties below the wall base, applies the Footing bearing equation, and
        ''' multiplies the unit result by the bearing area. With a base footing, the base drops by
        ''' the footing thickness, the area becomes footing width times spacing, and the footing
        ''' counts as continuous.
        ''' </summary>
        Public Function WallAxial_CalculateBearingULT(ByRef MyN As Integer, ByRef MyW As Wall, ByVal MyB As Boring, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef MyPS As PileSetting, ByRef Wres As WallResults, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep) As Double
            Dim Abear As Double
            Dim IsContinuousB As Boolean
            Dim MyWidth, MyLength As Double
            Dim IsPlugged As Boolean = True
            Dim UseStrip As Boolean = False
            Abear = WallEffective_BearingArea(MyW, DS.ProjectInfo, IsPlugged, IsContinuousB, MyWidth)
            MyLength = MyWidth
            Dim i, iW As Integer
            Dim cAve, phiAve, gAve, MyEL, Mydz, Xb, ZBase As Double
            Dim MyEXC As Double = Math.Min(DS.Staging(Windex).S(MyN).SurfaceR(0).Y, DS.Staging(Windex).S(MyN).SurfaceL(DS.Staging(Windex).S(MyN).SurfaceL.GetUpperBound(0)).Y)
            Xb = DS.Staging(Windex).S(MyN).SurfaceR(0).X
            ZBase = DS.Staging(Windex).S(MyN).WallBottomActive
            If DS.Staging(Windex).MyWall.HasBaseFooting Then
                ZBase += -DS.Staging(Windex).MyWall.BaseFoot.T
                Abear = DS.Staging(Windex).MyWall.BaseFoot.Width * MyW.S
                IsContinuousB = True
            End If
            ' Soil is sampled on a vertical line midway between the first right surface point and
            ' wall 0's X. In custom-line mode, an equivalent boring is generated at that X first.
            Xb = (Xb + DS.Staging(0).MyWall.X) / 2
            If DS.UseCustomLineMode Then
                Call DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, Xb, DS, MyB, MySoils, P3)
            End If
            ' Eleven samples at spacing max(2 × width, 1) / 10 cover twice the width below the
            ' base, so a width of 1.5 gives steps of 0.3 down to 3.0. Cohesion, friction angle and
            ' unit weight are plain averages of the samples.
            Mydz = Math.Max(2 * MyWidth, 1) / 10
            Dim WatEL As Double
            Dim tempSoil As Soil
            Dim MySv, MyDf As Double
            WatEL = MODwater.Water_EL(MyN, Xb, DS, iW, DS.Staging(0).S(MyN))
            MyEL = ZBase
            'average soil properties below the wall base
            For i = 0 To 10
                tempSoil = SoilAt_XYZ_DS(MyN, Xb, MyEL, DS, MyB, MySoils, tempUserCode, False, False, False, False, P3.Slabs, P3, 0)
                cAve += tempSoil.c
                phiAve += tempSoil.FR
                MyEL -= Mydz
                ' The submerged or dry weight is chosen once, by comparing the base level with
                ' WatEL, not separately for each sample.
                If ZBase <= WatEL Then
                    gAve += tempSoil.gt - DS.Staging(0).Water.g
                Else
                    gAve += tempSoil.gd
                End If
            Next
            cAve /= 11
            phiAve /= 11
            gAve /= 11
            gAve *= DS.ProjectInfo.ConvG
            cAve *= DS.ProjectInfo.ConvC
            ' Overburden is the smaller vertical stress of the two sides at the node Find_iAtEL
            ' returns for the base. Embedment is the depth of the base below excavation, never
            ' negative.
            i = MOD_Walls.Find_iAtEL(Wres, ZBase)
            MySv = Math.Min(Wres.SvL(i, MyN), Wres.SvR(i, MyN))
            MyDf = Math.Max(MyEXC - ZBase, 0)
            Dim MyFoot As New Footing(False)
            DS.Staging(Windex).S(MyN).MyXML.Add_SimpleText("Examine end bearing for axial wall capacity")
            Return MyFoot.BearingCapacityEquation_qU(MyScratch, MyWidth, MyLength, IsContinuousB, UseStrip, MyDf, 0, gAve, cAve, phiAve, MySv, 0, 0, 0, 10, DS.Staging(Windex).S(MyN).Bearing_Capacity_Equation, DS.Staging(Windex).S(MyN).MyXML) * Abear
        End Function
        ''' <summary>
        ''' Returns the tip area and sets MyWidth and IsContinuousB for the bearing equation. ConvA2
        ''' converts steel section areas to project units. Types not handled here return area 0 and
        ''' width 0.
        ''' </summary>
        Public Function WallEffective_BearingArea(ByRef W As Wall, ByRef MyI As ProjectInformation, ByVal IsPlugged As Boolean, ByRef IsContinuousB As Boolean, ByRef MyWidth As Double) As Double
            Dim Area, Width As Double
            Dim Alpha As Double
            Dim ConvA2 As Double = MyI.ConvDX ^ 2
            If W.WallType = 0 Then
                IsContinuousB = False
                Width = W.W
                If W.UseReinforcement = False Then
                    ' A concrete-filled pipe uses the hole circle π × W² / 4. An unplugged pipe
                    ' uses the steel ring area from PipeA, with the pipe diameter as the width. A
                    ' plugged pipe uses the full circle of D.
                    If W.Beam.Type = 1 Then 'pipe
                        If W.FillWConcrete Then
                            Area = Math.PI * W.W ^ 2 / 4
                            GoTo SkipAreas
                        End If
                        If IsPlugged = False Then
                            Area = MOD_Struts.PipeA(W.Beam.D, W.Beam.tP, 10) * ConvA2
                            Width = W.Beam.D * MyI.ConvDX
                            GoTo SkipAreas
                        End If
                        Area = ConvA2 * Math.PI * W.Beam.D ^ 2 / 4
                        GoTo SkipAreas
                    End If
                    ' Other beams bear on their steel area, doubled for a double channel, with the
                    ' beam depth as width, when the beam is at least as deep as W. Otherwise they
                    ' bear on the hole circle.
                    If Math.Round(W.Beam.D * MyI.ConvDX, 3) >= Math.Round(W.W, 3) Then
                        Area = W.Beam.A * ConvA2
                        Width = W.Beam.D * MyI.ConvDX
                        If W.Beam.Type = 3 AndAlso W.UseDoubleChannel Then Area *= 2
                    Else
                        Area = Math.PI * W.W ^ 2 / 4
                    End If
                Else
                    Area = Math.PI * W.W ^ 2 / 4
                End If
            End If
            If W.WallType = 1 Then
                Area = W.Sheet.A * MyI.ConvDX ^ 2
                Width = W.Sheet.Tw * MyI.ConvDX
                IsContinuousB = True
            End If
            If W.WallType = 2 Then
                ' Overlapping secant piles take 0.85 W as width. Their area is two circles less
                ' twice an overlap term built from Alpha = Acos(S / 2W). The branch condition W >
                ' S/2 keeps the Acos argument below 1.
                If W.W > W.S / 2 Then
                    Width = W.W * 0.85
                    Alpha = Math.Acos(W.S * 0.5 / W.W)
                    Area = 2 * Math.PI * W.W ^ 2 / 4 - 2 * (2 * Alpha * (0.5 * W.W) ^ 2 - 1 * Math.Cos(Alpha) * W.W * Math.Sin(Alpha) * W.W)
                    IsContinuousB = True
                Else
                    Area = Math.PI * W.W ^ 2 / 4
                    Width = W.W
                End If
            End If
            If W.WallType = 3 Then
                Area = Math.PI * W.W ^ 2 / 4
                Width = W.W
            End If
            If W.WallType = 4 Or W.WallType = 5 Then
                Area = W.Diaphragm(0).A
                Width = W.W
                IsContinuousB = True
            End If
            If W.WallType = 6 Then
                Area = W.W * W.S
                Width = W.W
                IsContinuousB = True
            End If
SkipAreas:
            MyWidth = Width
            Return Area
        End Function
        '
        Public Sub WallAxial_PlaceBearing(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage)
            ' Adds ultimate and design bearing to every node at or below the active wall bottom,
            ' so the deepest nodes carry skin plus tip resistance. It must run after the
            ' integration, which rewrites these columns from scratch.
            Dim i As Integer
            Dim MyEL As Double = ST.WallBottomActive
            'ADD END BEARING
            Try
                For i = 0 To MyW.RES.EL.GetUpperBound(0)
                    If MyW.RES.EL(i) <= MyEL Then
                        MyW.PaxialCapCompressionGEO(i, MyN) += MyW.PaxialBearingCap(MyN)
                        MyW.PaxialCapCompressionGEO_DES(i, MyN) += MyW.PaxialBearingCap_DES(MyN)
                    End If
                Next
            Catch ex As Exception

            End Try
        End Sub
        Public Function API_AdhesionFactor(ByRef Type As Integer, ByRef MySP As SoilSpring, ByRef MyN As Integer) As Double

        End Function
        ''' <summary>
        ''' Returns 1 when SV is not positive. Su/SV of 0.25 gives 0.5 × 0.25^−0.5 = 1.0. A ratio of
        ''' 4 gives 0.5 × 4^−0.25 ≈ 0.354 and sets tempWARNINGb, since it exceeds 3. Both branches
        ''' give 0.5 at a ratio of 1.
        ''' </summary>
        Public Function API_Approach_1(ByRef Su As Double, ByRef SV As Double, ByRef tempWARNINGb As Boolean) As Double

            'Return unitless factor of adhesion from su
            'su = averge undrained shear strength
            'Use alpha method
            '==> If su/Sv < 1.0   a = .5(su/sv)^-.5
            '==> If su/Sv >= 1.0  a = .5(su/sv)^-.25
            Dim f As Double = 1
            tempWARNINGb = False

            If SV > 0 Then
                Dim mult As Double = (Su / SV)
                If mult < 1 Then
                    f = 0.5 * mult ^ -0.5
                Else
                    f = 0.5 * mult ^ -0.25
                    If mult > 3 Then tempWARNINGb = True
                End If
            End If
            Return f
        End Function
        ''' <summary>
        ''' The limits 24 and 74 are in unit system 2. For any other MyU they are rescaled by
        ''' UnitConvert(1).S over UnitConvert(MyU − 1).S. Between the limits the factor falls
        ''' linearly from 1 to 0.5, so in unit system 2, c = 49 gives 1 − 25 × 0.5 / 50 = 0.75.
        ''' </summary>
        Public Function API_Approach_2(ByRef c As Double, ByRef MyU As Integer) As Double
            'unitless function of undrained shear strength as described in API (1993)
            'c ~ undrained cohesion

            Dim Lower As Double = 24
            Dim Upper As Double = 74
            If MyU <> 2 Then
                Lower *= UnitConvert(1).S / UnitConvert(MyU - 1).S
                Upper *= UnitConvert(1).S / UnitConvert(MyU - 1).S
            End If
            If c <= Lower Then
                API_Approach_2 = 1
            End If
            If c > Lower And c < Upper Then
                API_Approach_2 = 1 - (c - Lower) * 0.5 / (Upper - Lower)
            End If
            If c >= Upper Then
                API_Approach_2 = 0.5
            End If
        End Function

    End Class
    ''' <summary>
    ''' Module-wide settings. Reset_PileSettings makes a single entry, and PileStressCheck_STR reads
    ''' FSallow from index 0.
    ''' </summary>
    Public PileSettings() As PileSetting
    ''' <summary>
    ''' Replaces the array with one new PileSetting built for unit system MyU, so earlier entries
    ''' are discarded.
    ''' </summary>
    Public Sub Reset_PileSettings(ByVal MyU As Integer)
        ReDim PileSettings(0)
        Try
            Dim i As Integer

            For i = 0 To PileSettings.GetUpperBound(0)
                PileSettings(i) = New PileSetting(MyU)
            Next i
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Relative stiffness T = (E·I / (f·R))^(1/5), so E·I 32 with f·R 1 gives T 2.
    ''' DM7_LateralPileAnalysis passes the reduced design factor as f and 1 as R. Double division by
    ''' zero gives infinity rather than an exception.
    ''' </summary>
    Function DM7_LatPile_RelativeStiffness(ByRef E As Double, ByRef I As Double, ByRef f As Double, ByRef R As Double) As Double
        'R = Rspacing
        Try
            Return (E * I / (f * R)) ^ (1 / 5)
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Fixed-head deflection coefficient from x = Lpile / T. Below 5 it is a straight line, so x =
    ''' 2 gives 1.0983; from 5 on it is 0.94.
    ''' </summary>
    Function DM7_LatPile_Fd_Fixed(ByRef Lpile As Double, ByRef T As Double) As Double
        'where L = pile length and T = relative stiff each is in same units [ft]
        ' fixed head
        'TUBERS
        Try
            Dim x As Double = Lpile / T
            If x >= 5 Then
                Return 0.94
            Else
                Return -0.065 * x + 1.2283
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Fixed-head moment coefficient. Below a ratio of 4 it is 1.0981 minus 0.1461 times the
    ''' base-2.714 logarithm of x, so x = 1 gives 1.0981. From 4 on it is 0.94.
    ''' </summary>
    Function DM7_LatPile_Fm_Fixed(ByRef Lpile As Double, ByRef T As Double) As Double
        'where L = pile length and T = relative stiff each is in same units [ft]
        ' fixed head
        'NAVFAC
        Try
            Dim x As Double = Lpile / T
            If x >= 4 Then
                Return 0.94
            Else
                Return 1 - 0.1461 * Math.Log(x, 2.714) + 0.0981
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Head deflection is Fd × P × T³ / (E × I), so Fd 1, P 100, T 2 and E·I 800 give 1.
    ''' </summary>
    Function DM7_LatPile_dx(ByRef Fd As Double, ByRef P As Double, ByRef T As Double, ByRef E As Double, ByRef I As Double) As Double
        '
        'Return pile head deflection [ft]
        '
        'Fd ~ deflection coefficient           [unitless]
        'T  ~ relative stiffness of the pile   [ft]
        'P  ~ lateral load on the pile head    [lbs]
        'E  ~ elastic modulus of the pile material [psf]
        'I  ~ moment of inertia of pile section [ft^4]
        Try
            DM7_LatPile_dx = Fd * (P * T ^ 3 / (E * I))
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Moment coefficient times load times relative stiffness: 0.94 × 100 × 2 = 188.
    ''' </summary>
    Function DM7_LatPile_M(ByRef Fm As Double, ByRef P As Double, ByRef T As Double) As Double
        '
        ' Return max pile bending moment
        'Fm  ~ moment coefficient             [unitless]
        'P   ~  lateral load on the pile [lbs]
        Try
            Return Fm * P * T
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Free-head deflection coefficient, a cubic in x = Lpile / T below 5. For x = 2 it gives −1.6
    ''' + 10.1 − 21.15 + 17.05 = 4.4. From 5 on it is 2.25.
    ''' </summary>
    Function DM7_LatPile_Fd_Free(ByRef Lpile As Double, ByRef T As Double) As Double
        'where L = pile length and T = relative stiff each is in same units [ft]
        'TUBERS
        Try
            Dim x As Double = Lpile / T
            If x >= 5 Then
                Return 2.25
            Else
                Return -0.2 * x ^ 3 + 2.525 * x ^ 2 - 10.575 * x + 17.05
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Free-head moment coefficient, 0.7x² − 5x + 10.4 below 4, so x = 2 gives 3.2. It reaches 1.6
    ''' at x = 4, the constant used from there on.
    ''' </summary>
    Function DM7_LatPile_Fm_Free(ByRef Lpile As Double, ByRef T As Double) As Double
        'where L = pile length and T = relative stiff each is in same units [ft]
        'TUBERS
        Try
            Dim x As Double = Lpile / T
            If x >= 4 Then
                Return 1.6
            Else
                Return 0.7 * x ^ 2 - 5 * x + 10.4
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Blends the free and fixed curves by the ratio Dpile / Dembed. A ratio of 1 or less uses the
    ''' free curve, 2.5 or more the fixed curve, and values between mix them linearly. A ratio of
    ''' 1.75 is the midpoint, so free 4.4 and fixed 1.0983 give 2.749.
    ''' </summary>
    Function DM7_LatPile_fd(ByRef Dpile As Double, ByRef Dembed As Double, ByRef Lpile As Double, ByRef T As Double) As Double
        'Dpile is the pile shaft diameter within the layer that the pile is embedded
        'Dembed is the width over which pressures acts on the pile
        '
        'curves are valid for using Es from the upper 10 to 20% of the pile length
        Dim T_free, T_fixed As Double
        Dim deltaD As Double
        deltaD = Dpile / Dembed
        If deltaD <= 1 Then
            DM7_LatPile_fd = DM7_LatPile_Fd_Free(Lpile, T)
        ElseIf deltaD >= 2.5 Then
            DM7_LatPile_fd = DM7_LatPile_Fd_Fixed(Lpile, T)
        Else
            T_free = DM7_LatPile_Fd_Free(Lpile, T)
            T_fixed = DM7_LatPile_Fd_Fixed(Lpile, T)
            DM7_LatPile_fd = T_free + (T_fixed - T_free) * (deltaD - 1) / (2.5 - 1)
        End If
    End Function
    ''' <summary>
    ''' Applies the same blend to the moment curves; the free value carries the weight (2.5 − ratio)
    ''' / 1.5.
    ''' </summary>
    Function DM7_LatPile_fM(ByRef Dpile As Double, ByRef Dembed As Double, ByRef Lpile As Double, ByRef T As Double) As Double
        'curves are valid for using Es from the upper 10 to 20% of the pile length

        Dim T_free, T_fixed As Double
        Dim deltaD As Double
        deltaD = Dpile / Dembed
        If deltaD <= 1 Then
            DM7_LatPile_fM = DM7_LatPile_Fm_Free(Lpile, T)
        ElseIf deltaD >= 2.5 Then
            DM7_LatPile_fM = DM7_LatPile_Fm_Fixed(Lpile, T)
        Else
            T_free = DM7_LatPile_Fm_Free(Lpile, T)
            T_fixed = DM7_LatPile_Fm_Fixed(Lpile, T)
            DM7_LatPile_fM = T_free + (T_fixed - T_free) * (deltaD - 1) / (2.5 - 1)
        End If
    End Function
    '
    Sub DM7_SetReductionFactors(ByRef Xpiles() As Double, ByRef Spiles() As Double, ByRef Rfactor() As Double, ByRef DR_Side As Integer, ByRef DX() As Double, ByRef DY() As Double)
        '
        Try
            'coefficient accounts for pile spacing for retaining walls that can be assumed to act as a diaphragm (Canadian Foundation Engineering Manual, 1985) [unitless]
            Dim i, j As Integer
            ' Computes a lateral reduction factor for each pile in a row and writes it to Rfactor
            ' at the pile's original index. Work is done on copies sorted by X, with iNew tracking
            ' where each came from. RX comes from a pile's own spacing over DY, and DeltaEff
            ' averages the in-line factors for the gaps to its neighbours over DX; the result is
            ' their product. With a single pile, RS is empty, RS(0) throws, and Rfactor is left
            ' untouched.
            Dim Umax As Integer = Xpiles.GetUpperBound(0)
            Dim RS(Umax - 1) As Double
            Dim xa(Umax) As Double
            Dim Sa(Umax) As Double
            Dim Da(Umax) As Double, Fa(Umax) As Double
            Dim Ra(Umax) As Double
            Dim DeltaEff(Umax) As Double
            Dim RX(Umax) As Double
            Dim RY(Umax) As Double
            Dim iNew(Umax) As Double

            Dim DMA_PR, DMA_NX As Double
            '
            For i = 0 To Umax
                xa(i) = Xpiles(i)
                Sa(i) = Spiles(i)
                Da(i) = DX(i)
                Fa(i) = DY(i)
                iNew(i) = i
            Next
            'first sort if needed
            For i = 0 To Umax - 1
                ' Exchange sort on X. Each out-of-order pair is swapped together with its spacing,
                ' widths and original index, so the arrays stay aligned.
                For j = i + 1 To Umax
                    If xa(i) > xa(j) Then
                        Call SwapValues(xa(i), xa(j))
                        Call SwapValues(Sa(i), Sa(j))
                        Call SwapValues(Da(i), Da(j))
                        Call SwapValues(Fa(i), Fa(j))
                        Call SwapValues(iNew(i), iNew(j))
                    End If
                Next j
            Next i
            For i = 0 To Umax - 1
                RS(i) = xa(i + 1) - xa(i)
            Next i
            For i = 0 To Umax
                ' Uses each pile's spacing over its DY width. A zero DY gives infinity, whose
                ' logarithm makes RspaceOneDir return its cap of 1.
                RX(i) = DM7_LatPile_RspaceOneDir(Sa(i) / Fa(i))
            Next i
            If Umax > 1 Then
                ' Interior piles average the factors for the gap behind and the gap ahead, each
                ' divided by the pile's DX width. Gaps of 3 and 8 with width 1 give 0.5 × (0.4926
                ' + 0.992) = 0.742.
                For i = 1 To Umax - 1
                    DMA_PR = DM7_LatPile_RspaceOneDir(RS(i - 1) / Da(i))
                    DMA_NX = DM7_LatPile_RspaceOneDir(RS(i) / Da(i))
                    DeltaEff(i) = 0.5 * (DMA_PR + DMA_NX) 'effective spacing amplifier in line
                Next i
            End If
            ' End piles treat the missing neighbour as factor 1. A first pile with a gap of 3
            ' ahead gets 0.5 × (1 + 0.4926) ≈ 0.746.
            i = 0
            DMA_PR = 1
            DMA_NX = DM7_LatPile_RspaceOneDir(RS(i) / Da(i))
            DeltaEff(i) = 0.5 * (DMA_PR + DMA_NX)
            '
            i = Umax
            DMA_PR = DM7_LatPile_RspaceOneDir(RS(i - 1) / Da(i))
            DMA_NX = 1
            DeltaEff(i) = 0.5 * (DMA_PR + DMA_NX)

            ' Reduces the end pile on the DR_Side side a further 10 percent when its DeltaEff is
            ' at most 1. That pile is the first when DR_Side is 0 or less, otherwise the last.
            If DR_Side <= 0 Then
                If DeltaEff(0) <= 1 Then DeltaEff(0) *= 0.9
            Else
                If DeltaEff(Umax) <= 1 Then DeltaEff(Umax) *= 0.9
            End If
            '
            For i = 0 To Umax
                RY(i) = DeltaEff(i) * RX(i)
            Next i
            For i = 0 To Umax
                Rfactor(iNew(i)) = RY(i)
            Next i
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' 0.5092 × ln(Rspace) − 0.0668, held between 0 and 1. A ratio of 3 gives 0.4926; the factor
    ''' reaches 1 near a ratio of 8.13 and 0 near 1.14.
    ''' </summary>
    Function DM7_LatPile_RspaceOneDir(ByRef Rspace As Double) As Double
        Try
            DM7_LatPile_RspaceOneDir = 0.5092 * Math.Log(Rspace, Math.Exp(1)) - 0.0668
            DM7_LatPile_RspaceOneDir = Math.Min(DM7_LatPile_RspaceOneDir, 1)
        Catch ex As Exception
            DM7_LatPile_RspaceOneDir = 0
        End Try
        DM7_LatPile_RspaceOneDir = Math.Max(DM7_LatPile_RspaceOneDir, 0)
    End Function
    '
    Sub DM7_LateralPileAnalysis(ByRef DR_Side As Integer, ByRef Xpile() As Double, ByRef Lpile() As Double, ByRef Spile() As Double, ByRef Fpile() As Double, ByRef FXgroup As Double, ByRef Dembed() As Double, ByRef DXpile() As Double, ByRef DYpile() As Double, ByRef Ipile() As Double, ByRef Epile() As Double, ByRef MyU As Integer, ByRef FXreaction() As Double, ByRef Mreaction() As Double, ByRef DX As Double)
        ' Splits the group force FXgroup among piles by stiffness and returns each pile's force
        ' and moment plus the group deflection. A pile's stiffness per spacing is E·I / (Fd·T³) /
        ' S, the inverse of the DM7_LatPile_dx deflection per unit load. The group deflection is
        ' FXgroup over the sum of these stiffnesses. Any exception leaves the outputs as they
        ' were.
        Dim i, Umax As Integer
        Dim RfactorDM7() As Double
        Dim Fdesign() As Double
        Dim Tstiff() As Double
        Dim Fdx(), FMx() As Double
        Dim Kstiffe() As Double
        Dim MySum As Double = 0
        Dim DX_GROUP As Double
        Dim FXpileDES() As Double
        Dim McapPileDES() As Double
        'calculate group reduction factors based on dimensions

        Try
            Umax = Xpile.GetUpperBound(0)
            ReDim RfactorDM7(Umax)

            Call DM7_SetReductionFactors(Xpile, Spile, RfactorDM7, DR_Side, DXpile, DYpile)

            'note RfactorDM7 (r in DM7) is always used as using an effective pile line width meaning the entire pile group moves in a single direction
            ReDim Fdesign(Umax)

            For i = 0 To Umax
                ' Each pile's Fpile is scaled by its row reduction factor before entering the
                ' relative stiffness.
                Fdesign(i) = Fpile(i) * RfactorDM7(i)
            Next i
            ReDim Tstiff(Umax)
            For i = 0 To Umax
                Tstiff(i) = DM7_LatPile_RelativeStiffness(Epile(i), Ipile(i), Fdesign(i), 1.0#)
            Next i
            ReDim Fdx(Umax), FMx(Umax)

            ' Each coefficient has its own Try, so a failing pile gets 0 without stopping the
            ' others.
            For i = 0 To Umax
                Try
                    Fdx(i) = DM7_LatPile_fd(DXpile(i), Dembed(i), Lpile(i), Tstiff(i))
                Catch ex1 As Exception
                    Fdx(i) = 0
                End Try
                Try
                    FMx(i) = DM7_LatPile_fM(DXpile(i), Dembed(i), Lpile(i), Tstiff(i))
                Catch ex2 As Exception
                    FMx(i) = 0
                End Try
            Next

            'Now deal with actual forces
            ReDim Kstiffe(Umax)
            For i = 0 To Umax
                Kstiffe(i) = Epile(i) * Ipile(i) / (Fdx(i) * Tstiff(i) ^ 3)
                Kstiffe(i) = Kstiffe(i) / Spile(i)
            Next i
            For i = 0 To Umax
                MySum = MySum + Kstiffe(i)
            Next i
            DX_GROUP = FXgroup / MySum
            ReDim FXpileDES(Umax)
            For i = 0 To Umax
                ' Example: stiffnesses per spacing of 10 and 30, spacings 1 and FXgroup 80 give a
                ' deflection of 80 / 40 = 2 and pile forces of 20 and 60.
                FXpileDES(i) = Kstiffe(i) * Spile(i) * FXgroup / MySum
            Next i
            'moments
            ReDim McapPileDES(Umax)
            For i = 0 To Umax
                ' Each pile's moment is its force times its blended moment coefficient FMx.
                McapPileDES(i) = FXpileDES(i) * FMx(i)
            Next i

            For i = 0 To Umax
                FXreaction(i) = FXpileDES(i)
                Mreaction(i) = McapPileDES(i)
            Next i
            DX = DX_GROUP
        Catch ex As Exception

        End Try
    End Sub
    '
    Function Find_SubgradeModulusAlongVerticalLine(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MySoils As List(Of Soil), ByVal MyB As Boring, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef X As Double, ByRef Z1 As Double, ByRef Z2 As Double, ByRef MyW As WallInstance, ByRef tempUserCode As General_SoilCode, ByVal nDIV As Double, ByRef BPILE As Double, ByVal MyU As Integer, ByRef UseCustomLine As Boolean, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep) As Double
        ' given a point and a boring and and X and Z1, Z2, find a subgrade modulus Es for the entire pile/wall segment
        'The subgrade modulus is determined based on normally consolidated or overconsolidated soils.
        '
        Dim i As Integer
        Dim deltaZ As Double
        If UseCustomLine = True Then
            Call DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyB, MySoils, P3)
        End If
        ' Samples are spaced (Z1 − Z2) / nDIV. With Z1 10, Z2 0 and nDIV 4 they fall at 10, 7.5,
        ' 5, 2.5 and 0, and the depth divisor max(1, step × i) is 1, 2.5, 5, 7.5 and 10. The
        ' result is the plain average of all samples.
        deltaZ = Z1 - Z2
        deltaZ = deltaZ / nDIV
        Dim tempZ As Double
        Dim tempSoil As Soil
        Dim LastEsub, Kur, gs, UW, WatEL As Double
        Dim ESUB(nDIV) As Double
        Dim Esub_Ave As Double
        Dim g_UNIT As Double = 0.001
        If MyU >= 2 Then g_UNIT = DS.ProjectInfo.ConvG
        For i = 0 To nDIV
            tempZ = Z1 - deltaZ * i
            tempSoil = SoilAt_XYZ(MyN, X, tempZ, ST, MyB, MyW, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
            Kur = tempSoil.rkur
            ' The starting value is f times rkur. Model 0 replaces it with rEur·E over the depth
            ' divisor. Model 1 uses rEur·E·(σ'/Pref)^m over that divisor, with σ' from SVE and the
            ' local pore pressure. Other models, and model 0 or 1 soils without positive weight,
            ' keep the starting value.
            ESUB(i) = tempSoil.f * Kur
            gs = tempSoil.gt * g_UNIT ' (T / m3)
            '
            Select Case tempSoil.Model
                Case 0
                    If gs <= 0 Then GoTo SkipThisOne
                    ESUB(i) = tempSoil.rEur * tempSoil.E / Math.Max(1, deltaZ * i)
                Case 1
                    UW = MODwater.Water_UatXYZ(MyN, GWT, MyW, ST, ST, X, tempZ, 0, MyU, DS.ProjectInfo, DS, Wres, P3)
                    ' The water level is GWT.Z at or left of the wall's X and GWT.Zexc to its
                    ' right, unless a custom water surface is defined.
                    If X <= MyW.X Then WatEL = GWT.Z Else WatEL = GWT.Zexc
                    If GWT.UseCustomSurface Then WatEL = GWT.CustomSurface.Y_Surface(X)
                    LastEsub = MOD_SVE.SVE(P3.Slabs, MyN, X, tempZ, WatEL, UW, ST, MyB, MyW, True, MyU, MySoils, DS, True, False, tempUserCode, True, P3)
                    LastEsub = Math.Max(LastEsub, 0)
                    If gs > 0 Then
                        ESUB(i) = tempSoil.rEur * tempSoil.E * (LastEsub / tempSoil.Pref) ^ tempSoil.m / Math.Max(1, deltaZ * i)
                    End If
            End Select
SkipThisOne:
            Esub_Ave = Esub_Ave + ESUB(i)
        Next
        Return Esub_Ave / (nDIV + 1)
    End Function
    '
    Public Function PileStressCheck_STR(ByRef MyN As Integer, ByRef SP As Support, ByRef M As Double, ByRef P As Double, ByRef DS As DesignSection, ByVal MyU As Integer, ByRef PassStressChecksToPileB As Boolean, ByRef iSP As Integer, ByRef P3 As Project3D_Deep) As Double
        ' Returns the interaction value of the structural check of support SP under moment M and
        ' axial load P. Concrete-filled pipes use the composite routine. Other sections use
        ' Check_Steel_Strut with the ultimate code, and with the allowable code as well when the
        ' two differ. With PassStressChecksToPileB, the results are stored on SP for stage MyN. On
        ' an exception, the value BC.StressCheck held at that point is returned.
        Dim BC As New Beam_Check()
        Dim BL As New BeamLoad()
        BC.IncludeWeight = False
        BC.AnA = SP.Angle
        Dim WH As String
        Dim BM As Integer
        Dim NEWxSec As Slab
        Dim tempMn, tempM2 As Double
        Try

            BM = SP.Index

            BL.P = P
            BC.AnA = 0
            BC.AnB = 0
            BC.Cb = 1
            BC.CmX = 1
            BC.CmY = 1
            BC.Kx = 1
            BC.Ky = 1
            BC.Lb = 1
            BC.Lx = 1
            BC.Ly = 1
            BC.UseAngleA = True

            BC.AnB = P3.Struts(BM).BM.Rotation
            BC.IncludeWeight = False
            ' Splits the moment by strut rotation: 0 puts it all on Mx, 90 all on Myy, and other
            ' angles give the absolute cosine and sine parts. At 30 degrees, M 100 gives 86.6 and
            ' 50. With custom unbraced lengths, rotation 90 swaps which of LuV and LuH becomes Lx
            ' and which becomes Ly.
            If SP.UseCustomUnbraced = True Then
                If P3.Struts(BM).BM.Rotation = 0 Then
                    BC.Lx = SP.LuV
                    BC.Ly = SP.LuH
                    BC.Lb = Math.Min(SP.LuV, SP.LuH)
                    BL.Mx = M
                    BL.Myy = 0
                ElseIf P3.Struts(BM).BM.Rotation = 90 Then
                    BC.Lx = SP.LuH
                    BC.Ly = SP.LuV
                    BC.Lb = Math.Min(SP.LuV, SP.LuH)
                    BL.Mx = 0
                    BL.Myy = M
                Else
                    BC.Lx = SP.LuV
                    BC.Ly = SP.LuH
                    BC.Lb = Math.Min(SP.LuV, SP.LuH)
                    BL.Mx = Math.Abs(M * Math.Cos(P3.Struts(BM).BM.Rotation * Math.PI / 180))
                    BL.Myy = Math.Abs(M * Math.Sin(P3.Struts(BM).BM.Rotation * Math.PI / 180))
                End If
            Else
                If P3.Struts(BM).BM.Rotation = 0 Then
                    BL.Mx = M
                    BL.Myy = 0
                ElseIf P3.Struts(BM).BM.Rotation = 90 Then
                    BL.Mx = 0
                    BL.Myy = M
                Else
                    BL.Mx = Math.Abs(M * Math.Cos(P3.Struts(BM).BM.Rotation * Math.PI / 180))
                    BL.Myy = Math.Abs(M * Math.Sin(P3.Struts(BM).BM.Rotation * Math.PI / 180))
                End If
            End If

            If P3.Struts(SP.Index).BM.Type = 1 And P3.Struts(SP.Index).FillWithConcrete Then 'piles
                '
                BM = SP.Index
                ' The value written to tempM2 serves as the axial capacity, and the return value
                ' as the moment capacity. The check is sqrt((P/tempM2)² + (M/tempMn)²), so 60
                ' percent axial with 80 percent moment gives 1.0. The allowable axial load is
                ' tempM2 over the first module setting's FSallow.
                NEWxSec.D = P3.Struts(BM).BM.D - P3.Struts(BM).BM.tP
                NEWxSec.Fc = P3.Struts(BM).FcConc ' concrete capacity [psi, or kpa]
                NEWxSec.Fy = P3.Struts(BM).BM.Fy
                tempMn = MOD_Concrete.Pipe_CIRCOL_Mult(NEWxSec, MyU, P3.Struts(BM).BM.tP, P3.Struts(BM).BM.D, BL.P, False, P3.Struts(BM).BM.Fy, 0, tempM2, DS.ProjectInfo)
                SP.Pult(MyN) = tempM2
                SP.PultSTR(MyN) = tempM2
                BC.Pa = tempM2 / PileSettings(0).FSallow
                SP.PallSTR(MyN) = BC.Pa
                BC.StressCheck = Math.Sqrt((BL.P / tempM2) ^ 2 + (M / tempMn) ^ 2)
                SP.StressCheck(MyN) = Math.Round(BC.StressCheck, 3)
            Else
                Call Check_Steel_Strut(MyN, BC, BL, SP, P3.Struts(SP.Index), MOD_SteelCodes.SteelCodes(DS.MySupportSteelCodeULT), False, False, WH, MyU, iSP, DS.ProjectInfo, False, DS, SP.MyXML(MyN), False, 1)
                If PassStressChecksToPileB = True Then
                    SP.ResultsExist(MyN) = True
                    SP.Pult(MyN) = BC.Pa
                    SP.PultSTR(MyN) = BC.Pa
                End If
                ' When both steel codes are the same, the allowable structural capacity equals the
                ' ultimate one.
                If DS.MySupportSteelCodeULT <> DS.MySupportSteelCodeALL Then
                    Call Check_Steel_Strut(MyN, BC, BL, SP, P3.Struts(SP.Index), MOD_SteelCodes.SteelCodes(DS.MySupportSteelCodeALL), False, False, WH, MyU, iSP, DS.ProjectInfo, True, DS, SP.MyXML(MyN), False, 1)
                Else
                    SP.PallSTR(MyN) = SP.PultSTR(MyN)
                End If
            End If
            If PassStressChecksToPileB = True Then
                SP.ResultsExist(MyN) = True
                SP.Pall(MyN) = BC.Pa
                SP.PallSTR(MyN) = BC.Pa
                SP.StressCheck(MyN) = Math.Round(BC.StressCheck, 3)
            End If
        Catch ex As Exception

        End Try
        PileStressCheck_STR = BC.StressCheck
    End Function
    ''' <summary>
    ''' Searches for the moment at which PileStressCheck_STR reaches 1 under axial load P, for Type
    ''' 2 supports only; other types return 0. Nothing is stored on the support, because the checks
    ''' run with PassStressChecksToPileB False.
    ''' </summary>
    Public Function PileStressCheck_FindMallow(ByRef MyN As Integer, ByRef SP As Support, ByRef STR As List(Of Strut), ByRef M As Double, ByRef P As Double, ByRef DS As DesignSection, ByVal MyU As Integer, ByRef iSP As Integer, ByRef P3 As Project3D_Deep) As Double
        Dim MC1, MC0, MC, dMC, Smin, FS0, FS1 As Double
        Dim i, BM As Integer
        Dim SUBDIVS As Double = 12
        Dim ConvE As Double = 144
        Dim ConvA As Double = 30
        If MyU >= 2 Then SUBDIVS = DS.ProjectInfo.ConvLD : ConvE = DS.ProjectInfo.ConvE / DS.ProjectInfo.ConvAE

        BM = SP.Index
        If SP.Type = 2 Then
            ' The search limit is the largest of Zxx, Zyy, Sxx and Syy, divided by SUBDIVS³ and
            ' multiplied by Fy × ConvE. In unit system 1, a modulus of 1728 becomes 1 before the
            ' stress factor.
            Smin = Math.Max(STR(BM).BM.Zxx, STR(BM).BM.Zyy)
            Smin = Math.Max(STR(BM).BM.Sxx, Smin)
            Smin = Math.Max(STR(BM).BM.Syy, Smin)
            Smin *= 1 / SUBDIVS ^ 3
            MC1 = Smin * (STR(BM).BM.Fy * ConvE)
            MC0 = 0
            ' Checks axial load alone first; a value of 1 or more gives an allowable moment of 0.
            ' Otherwise the moment rises in 30 steps of MC1/30, and the first step reaching 1 is
            ' paired with the step before it. MC1 300 gives steps of 10, so checks of 0.9 at 40
            ' and 1.1 at 50 bracket the answer. If no step reaches 1, 0 is returned.
            FS1 = PileStressCheck_STR(MyN, SP, MC0, P, DS, MyU, False, iSP, P3)
            '
            If FS1 >= 1 Then
                PileStressCheck_FindMallow = 0
            Else
                dMC = MC1 / ConvA
                For i = 1 To ConvA
                    MC = dMC * i
                    FS0 = PileStressCheck_STR(MyN, SP, MC, P, DS, MyU, False, iSP, P3)
                    If FS0 >= 1 Then
                        'moment between MC0 and MC where the stress check is exactly 1
                        PileStressCheck_FindMallow = Mod_Math.Find_VALinBetweenX(1, FS1, MC0, FS0, MC)
                        Exit For
                    End If
                    MC0 = MC
                    FS1 = FS0
                Next
            End If
            '
        End If

        '
    End Function
    ''' <summary>
    ''' Computes ultimate compression capacity of an inclined pile support. It sums skin friction
    ''' over nF segments by the trapezoid rule, adds an optional grouting-pressure term, and adds
    ''' optional tip bearing. Points advance from where the pile passes BaseEl, in X (Zarray) and in
    ''' elevation, so an angle of 90 runs straight down.
    ''' </summary>
    Function PILE_FindAxialCapacity(ByRef MyN As Integer, ByRef MySP As Support, ByRef BaseEl As Double, ByVal MyB As Boring, ByRef MyW As WallInstance, ByRef MyST As Stage, ByRef GWT As GroundWaterStageData, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef nF As Integer, ByRef DS As DesignSection, ByVal LimitSkinB As Boolean, ByVal mSkin As Double, ByRef IncludeEndBearingB As Boolean, ByRef MyU As Integer, ByRef R As RT_Wall, ByRef MyPS As PileSetting, ByRef UseCustomLineMode As Boolean, ByRef Wres As WallResults, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep) As Double
        Dim i, iFIX, iLayer As Integer
        Dim Zarray(nF), Elevation(nF), ESUB(nF), Fr(nF), Pho(nF), h(nF), b(nF), lastA(nF), lastD(nF), Tau(nF) As Double
        Dim ss0, ss1, ss2, tauSkin, AllowableSkinFriction, Es_Layer, pSeg, AreaTip As Double
        Dim X0, pEND, pPIKE, PILE_CONSTANT As Double
        Dim DFR_steel As Double = MyPS.DFRPsteel / 100    'PILE MATERIAL DESIGN FACTOR

        Dim MySoil, MySoilINT As Soil

        ' MyUR takes P3.Tiebacks(0) and receives this setting's adhesion limits and multipliers
        ' before TB_Adhesion is called on it. UseC_mult sets Adhesion_Mode 1, which makes a_C
        ' equal Cmult.
        Dim MyUR As Tieback = P3.Tiebacks(0)
        MyUR.Adhesion_Mode = 0
        MyUR.UseDFR_mult = MyPS.UseDFR_mult
        If MyPS.UseC_mult = True Then
            MyUR.Adhesion_Mode = 1
        End If
        MyUR.UserGeoCap = False
        MyUR.Clim1 = MyPS.Clim1
        MyUR.Clim2 = MyPS.Clim2
        MyUR.aC1 = MyPS.aC1
        MyUR.aC2 = MyPS.aC2
        MyUR.Cmult = MyPS.Cmult
        MyUR.DFRmult = MyPS.DFRmult

        Dim MyCF As Double = 1000
        MyCF = DS.ProjectInfo.ConvC

        Dim Pirim2 As Double
        'set up perimeter
        Dim UnitPileLength2d As Double = DS.ProjectInfo.ConvG
        Dim ConvLD As Double = DS.ProjectInfo.ConvLD
        ' Only MyU 1, 2 and 5 are listed. MyU 5 and other systems keep ConvLD, MyCF and
        ' UnitPileLength2d from ProjectInfo, and systems not listed leave PILE_CONSTANT at 0.
        Select Case MyU
            ' Unit system 1 divides section dimensions by 12 and cohesion by 1000. In unit system
            ' 2, the 0.01 constant is replaced by ConvC.
            Case 1
                ConvLD = 12      'US-F convert feet to inches
                MyCF = 1000
                PILE_CONSTANT = 0.012
                UnitPileLength2d = 0.001
            Case 2
                ConvLD = 100     '100 cm = 1 M
                MyCF = 1
                PILE_CONSTANT = 0.01

                UnitPileLength2d = 1    'assumes that pile length is in meters

                PILE_CONSTANT = DS.ProjectInfo.ConvC
            Case 5
                PILE_CONSTANT = DS.ProjectInfo.ConvC * 10000
        End Select

        Dim phi As Double = MySP.Angle * Math.PI / 180
        Dim PERIM_C As Double
        ' Perimeter per length is 2 × (D + bf) for beam type 0 and π × D for pipes, each divided
        ' by ConvLD. Other supports or shapes keep 0, which removes skin friction and makes the
        ' tip width X0 zero.
        If MySP.Type = 2 Then
            iFIX = MySP.Index
            If P3.Struts(MySP.Index).BM.Type = 0 Then
                PERIM_C = 2 * (P3.Struts(iFIX).BM.D + P3.Struts(iFIX).BM.bf) / ConvLD
            End If
            If P3.Struts(MySP.Index).BM.Type = 1 Then 'pipe
                PERIM_C = P3.Struts(iFIX).BM.D * Math.PI / ConvLD
            End If
        End If
        '
        Zarray(0) = MySP.X - Math.Max(MySP.Z - BaseEl, 0) * Math.Tan(Math.PI / 2 - phi)
        ' Starts where the pile axis reaches BaseEl, or at the support itself if it is already
        ' below. A support 3 above BaseEl at 45 degrees starts 3 lower and 3 toward smaller X.
        Elevation(0) = MySP.Z - Math.Max(MySP.Z - BaseEl, 0)
        '
        Dim ES_W As Double = MODwater.Water_EL(MyN, GWT, Zarray(0), MyW.X, DS.Staging(0).S(MyN))
        Dim UW_pile As Double = MODwater.Water_UatXYZ(MyN, GWT, MyW, MyST, MyST, Zarray(0), Elevation(0), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
        Pho(0) = MOD_SVE.SVE(P3.Slabs, MyN, Zarray(0), Elevation(0), ES_W, UW_pile, MyST, MyB, MyW, True, MyU, MySoils, DS, R, UseCustomLineMode, tempUserCode, True, P3)

        ESUB(0) = PERIM_C

        'subdivide the length of the pile that is embedded
        Dim PileSubdivL As Double
        ' The segment length is the fixed plus free length over nF. For a pressured anchor it is
        ' only the free length, since the pressure term covers the fixed part.
        If MyUR.IsPressured = False Then
            PileSubdivL = (MySP.Lfix + MySP.Lfree) / nF
        Else
            PileSubdivL = MySP.Lfree / nF
        End If
        '
        Dim ElevAtCenterOfPile As Double = MOD_SVE.Y_Surface(MyN, MySP.X, MyST, MyW, P3, False)
        Dim TempSoilELev As Double
        ' The limiting level is mSkin diameters (perimeter / π), times the sine of the angle,
        ' below the lower of the start point and the ground at the support's X. mSkin 20,
        ' perimeter π and a vertical pile put it 20 below.
        If LimitSkinB = True Then TempSoilELev = Math.Min(Elevation(0), ElevAtCenterOfPile) - (mSkin * PERIM_C * Math.Sin(phi) / Math.PI)
        If UseCustomLineMode = True Then Call DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, Zarray(0), DS, MyB, MySoils, P3)
        MySoil = SoilAt_XYZ(MyN, Zarray(0), Elevation(0), MyST, MyB, MyW, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
        iLayer = LayerAt_XYZ(MyN, Zarray(0), Elevation(0), MyST, MyB, MyW, DS, False, P3.Soils, P3)
        If iLayer >= 0 Then h(0) = Pho(0) * MyB.MyLayers(iLayer).Ko Else h(0) = 0

        b(0) = (Math.Abs(Pho(0) * Math.Cos(phi)) + Math.Abs(h(0) * Math.Sin(phi)) + Math.Abs(h(0) * Math.Sin(phi))) / 2

        Fr(0) = b(0) * Math.Tan(DFR_steel * MySoil.FR * Math.PI / 180) + MySoil.c / MyCF

        Dim a_C As Double

        'COMPRESSION
        Select Case MyUR.Adhesion_Mode
            Case 1
                a_C = MyUR.Cmult
            Case Else
                a_C = 1
        End Select
        Dim CMult_FY As Double
        If MyUR.UseDFR_mult = True Then CMult_FY = MyUR.DFRmult Else CMult_FY = 1
        ' Computes the cap once, as friction plus adhesion at the limiting level. Each segment's
        ' skin force is later held to segment length × perimeter × this value.
        If LimitSkinB = True Then
            'LimitSkin skips the mid-point friction and uses the friction at the limiting elevation
            i = 0
            ES_W = MODwater.Water_EL(MyN, GWT, Zarray(i), MyW.X, DS.Staging(0).S(MyN))
            UW_pile = MODwater.Water_UatXYZ(MyN, GWT, MyW, MyST, MyST, Zarray(i), TempSoilELev, 0, MyU, DS.ProjectInfo, DS, Wres, P3)
            If UseCustomLineMode = True Then Call DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, Zarray(i), DS, MyB, MySoils, P3)

            Es_Layer = MOD_SVE.SVE(P3.Slabs, MyN, Zarray(i), TempSoilELev, ES_W, UW_pile, MyST, MyB, MyW, True, MyU, MySoils, DS, R, False, tempUserCode, True, P3)

            ESUB(i) = ESUB(0)

            MySoilINT = SoilAt_XYZ(MyN, Zarray(i), TempSoilELev, MyST, MyB, MyW, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
            iLayer = LayerAt_XYZ(MyN, Zarray(i), TempSoilELev, MyST, MyB, MyW, DS, False, P3.Soils, P3)
            If iLayer >= 0 Then
                ss0 = Es_Layer * MyB.MyLayers(iLayer).Ko    'assumes BOUNDED NODES,(same left and right soil)
                '
            Else
                ss0 = 0
                '
            End If

            Pirim2 = 1
            If MySoilINT.c > 0 Then
                Pirim2 = MyUR.TB_Adhesion(MyUR, MySoilINT.c / MyCF)
            End If

            ss1 = ss0
            ss2 = CMult_FY * ss1 * Math.Tan(DFR_steel * MySoilINT.FR * Math.PI / 180)
            tauSkin = Pirim2 * a_C * MySoilINT.c / MyCF
            AllowableSkinFriction = ss2 + tauSkin
        End If

        i = 0
        ES_W = MODwater.Water_EL(MyN, GWT, Zarray(i), MyW.X, DS.Staging(0).S(MyN))
        UW_pile = MODwater.Water_UatXYZ(MyN, GWT, MyW, MyST, MyST, Zarray(i), Elevation(i), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
        If UseCustomLineMode = True Then Call DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, Zarray(i), DS, MyB, MySoils, P3)
        Pho(i) = MOD_SVE.SVE(P3.Slabs, MyN, Zarray(i), Elevation(i), ES_W, UW_pile, MyST, MyB, MyW, True, MyU, MySoils, DS, R, False, tempUserCode, True, P3)

        ESUB(i) = ESUB(0)

        MySoilINT = SoilAt_XYZ(MyN, Zarray(i), Elevation(i), MyST, MyB, MyW, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
        iLayer = LayerAt_XYZ(MyN, Zarray(i), Elevation(i), MyST, MyB, MyW, DS, False, P3.Soils, P3)
        If iLayer >= 0 Then
            h(i) = Pho(i) * MyB.MyLayers(iLayer).Ko
        Else
            h(i) = 0
        End If

        ' TB_Adhesion supplies the adhesion factor only for positive cohesion; otherwise Pirim2
        ' stays 1.
        Pirim2 = 1
        'adhesion is based on soil layer thickness, mutliplied by perimeter, so wall length is implictly included
        If MySoilINT.c > 0 Then
            Pirim2 = MyUR.TB_Adhesion(MyUR, MySoilINT.c / MyCF)
        End If

        ' The shaft's normal stress is the layer's Ko × σv, or 0 outside any layer. Unit friction
        ' is that stress times the tangent of the scaled friction angle in degrees, times DFRmult
        ' when enabled.
        b(i) = h(i)
        Fr(i) = CMult_FY * b(i) * Math.Tan(DFR_steel * MySoilINT.FR * Math.PI / 180)
        Tau(i) = Pirim2 * a_C * MySoilINT.c / MyCF

        For i = 1 To nF
            Zarray(i) = Zarray(0) - (PileSubdivL * Math.Cos(phi) * i)
            Elevation(i) = Elevation(0) - (PileSubdivL * Math.Sin(phi) * i)

            ES_W = MODwater.Water_EL(MyN, GWT, Zarray(i), MyW.X, DS.Staging(0).S(MyN))
            UW_pile = MODwater.Water_UatXYZ(MyN, GWT, MyW, MyST, MyST, Zarray(i), Elevation(i), 0, MyU, DS.ProjectInfo, DS, Wres, P3)

            If UseCustomLineMode = True Then Call DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, Zarray(i), DS, MyB, MySoils, P3)
            Pho(i) = MOD_SVE.SVE(P3.Slabs, MyN, Zarray(i), Elevation(i), ES_W, UW_pile, MyST, MyB, MyW, True, MyU, MySoils, DS, True, False, tempUserCode, True, P3)
            ESUB(i) = ESUB(0)

            MySoilINT = SoilAt_XYZ(MyN, Zarray(i), Elevation(i), MyST, MyB, MyW, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)

            iLayer = LayerAt_XYZ(MyN, Zarray(i), Elevation(i), MyST, MyB, MyW, DS, False, P3.Soils, P3)
            If iLayer >= 0 Then
                h(i) = Pho(i) * MyB.MyLayers(iLayer).Ko
                '
            Else
                h(i) = 0
            End If

            Pirim2 = 1

            'adhesion is based on soil layer thickness, mutliplied by perimeter, so wall length is implictly included
            If MySoilINT.c > 0 Then
                Pirim2 = MyUR.TB_Adhesion(MyUR, MySoilINT.c / MyCF)
            End If

            b(i) = h(i)
            Fr(i) = CMult_FY * b(i) * Math.Tan(DFR_steel * MySoilINT.FR * Math.PI / 180)
            Tau(i) = Pirim2 * a_C * MySoilINT.c / MyCF

            ' Trapezoid over one segment. Length 1, perimeter 3, and unit resistance 2 above and 4
            ' below give 1 × (6 + 12) / 2 = 9.
            pSeg = PileSubdivL * ((Fr(i - 1) + Tau(i - 1)) * ESUB(i - 1) + (Fr(i) + Tau(i)) * ESUB(i)) / 2

            If LimitSkinB = True Then pSeg = Math.Min(pSeg, PileSubdivL * PERIM_C * AllowableSkinFriction)

            pPIKE += pSeg
        Next

        If MyUR.IsPressured = True Then
            ' Pressured anchors add perimeter × Pressure × fixed length × PILE_CONSTANT.
            pPIKE += PERIM_C * MyUR.Pressure * MySP.Lfix * PILE_CONSTANT
        End If

        ' X0, the perimeter over π, which for a pipe is its diameter, is used as both footing
        ' width and length in the bearing equation.
        X0 = PERIM_C / Math.PI
        '

        Dim pFOOT As Double

        Dim MyRp As New MyXML_Result

        If IncludeEndBearingB = True Then
            Dim uX As Integer = Tau.GetUpperBound(0)

            ' Bearing uses the tip soil. Its unit weight is scaled by UnitPileLength2d, the last
            ' node's Tau is the cohesion term, and the overburden is the smaller of Es_Layer and
            ' the tip vertical stress.
            Dim PhiQb As Double = MySoilINT.gt * UnitPileLength2d
            Dim MyFoot As New Footing(False)
            pFOOT = MyFoot.BearingCapacityEquation_qU(MyScratch, X0, X0, False, True, BaseEl - TempSoilELev, 0, PhiQb, Tau(uX), MySoilINT.FR, Math.Min(Es_Layer, Pho(uX)), 0, 0, 0, 1, MyST.Bearing_Capacity_Equation, MyRp)
            ' The unit bearing becomes a force only for Type 2 supports. H piles use the steel
            ' area; pipes use the full circle with PlugInPipes on and the steel ring with it off.
            ' Each area is divided by ConvLD².
            If MySP.Type = 2 Then
                iFIX = MySP.Index
                If P3.Struts(MySP.Index).BM.Type = 0 Then 'piles
                    AreaTip = P3.Struts(iFIX).BM.A / ConvLD ^ 2
                End If
                If P3.Struts(MySP.Index).BM.Type = 1 Then 'piles
                    If MyPS.PlugInPipes = True Then
                        AreaTip = P3.Struts(iFIX).BM.D ^ 2 * Math.PI / (4 * ConvLD ^ 2)
                    Else
                        AreaTip = (P3.Struts(iFIX).BM.D ^ 2 - (P3.Struts(iFIX).BM.D - P3.Struts(iFIX).BM.tP * 2) ^ 2) * Math.PI / (4 * ConvLD ^ 2)
                        '
                    End If
                End If
                pEND = AreaTip * pFOOT
            End If
            pPIKE += pEND
        End If

        Return pPIKE

    End Function
    ''' <summary>
    ''' For EQ −1 this is tan²(45° + φ/2) × e^(π tan φ); φ 30 gives 3 × 6.13 ≈ 18.4.
    ''' </summary>
    Function PILE_Nq(ByRef FR As Double, ByRef EQ As Integer) As Double
        Dim ANGLE As Double = FR * Math.PI / 180
        Select Case EQ
            Case Is = -1
                PILE_Nq = (Math.Tan(Math.PI / 4 + ANGLE / 2) ^ 2) * Math.Exp(Math.PI * Math.Tan(ANGLE))

            Case Is = 0
                'TERZAGHI

            Case Is = 1
                'MEYERHOF
        End Select

    End Function
    ''' <summary>
    ''' φ 0 gives 5.14 for any EQ. For EQ −1 and φ not 0 it is (Nq − 1) × cos φ / sin φ, using
    ''' Footing.FOOT_Nq; an Nq of 18.4 at 30 degrees gives 17.4 × 1.732 ≈ 30.1.
    ''' </summary>
    Function PILE_Nc(ByRef FR As Double, ByRef EQ As Integer) As Double
        Dim ANGLE As Double = FR * Math.PI / 180
        If FR = 0 Then PILE_Nc = 5.14
        Select Case EQ
            Case Is = -1
                Dim MyF As New Footing(False)
                If FR <> 0 Then PILE_Nc = (MyF.FOOT_Nq(FR) - 1) * Math.Cos(ANGLE) / Math.Sin(ANGLE)
                'OR COTAN = 1/TAN --> B.M. DAS principles of foundation engineering
            Case Is = 0
                'TERZAGHI

            Case Is = 1
                'MEYERHOF
        End Select

    End Function
    '
    Sub Calc_Pile_Axial_CompressionAndTension(ByRef DS As DesignSection, ByRef tempC As General_SoilCode, ByRef MyN As Integer, ByRef Windex As Integer, ByRef check_uplift As Boolean, ByRef P3 As Project3D_Deep)
        ' Fills the design compression and uplift load columns for all Nd + 1 nodes of wall Windex
        ' at stage MyN. Wall 0's UseWallAxial decides whether they are computed; when it is off,
        ' both columns are zeroed. The two arrays differ only in the check_uplift flag passed
        ' down, which swaps the load factors.
        Dim C As Integer
        Dim Umax As Integer
        Umax = DS.Staging(Windex).Wres.Nd
        Dim PC(Umax) As Double
        Dim PT(Umax) As Double
        If DS.Staging(0).S(MyN).UseWallAxial = True Then
            Call calc_total_pile_axial(DS, PC, tempC, MyN, Windex, False, P3)
            Call calc_total_pile_axial(DS, PT, tempC, MyN, Windex, True, P3)
            For C = 0 To DS.Staging(Windex).Wres.Nd
                DS.Staging(Windex).Wres.PdesignComp(C, MyN) = PC(C)
                DS.Staging(Windex).Wres.PdesignTension(C, MyN) = PT(C)
            Next
        Else
            For C = 0 To DS.Staging(Windex).Wres.Nd
                DS.Staging(Windex).Wres.PdesignComp(C, MyN) = 0
                DS.Staging(Windex).Wres.PdesignTension(C, MyN) = 0
            Next
        End If
        '
    End Sub
    ''' <summary>
    ''' Adds supports, vertical surcharges and vertical line loads into P, each inside its own Try
    ''' so one failure does not stop the others. P is not cleared here, so the caller passes a fresh
    ''' array.
    ''' </summary>
    Sub calc_total_pile_axial(ByRef DS As DesignSection, ByRef P() As Double, ByRef tempC As General_SoilCode, ByRef MyN As Integer, ByRef Windex As Integer, ByRef check_uplift As Boolean, ByRef P3 As Project3D_Deep)
        Try
            Calc_PileAxialSupports(MyN, DS.Staging(Windex).Wres, P, DS.Supports, Windex, tempC, check_uplift, P3)
        Catch ex As Exception

        End Try
        Try
            Calc_Pile_PAXIAL_VerticalSurcharge(DS.Surcharges, P, MyN, DS.Staging(Windex).Wres, Windex, tempC, check_uplift)
        Catch ex As Exception

        End Try
        Try
            Calc_Pile_PAXIAL_VerticalLineLoads(DS.LineLoads, P, DS.Staging(Windex).Wres, Windex, MyN, tempC, check_uplift)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Adds the vertical part of each active support on this wall to the top node only, scaled by
    ''' wall spacing over support spacing. Fx 100 at 30 degrees gives 50, and a wall spacing of 8
    ''' against 4 makes it 100. Only supports whose Z is at or above EL(0) count. Types 0, 2 and 5
    ''' use Fx × sin(angle), type 3 the slab reaction, and other types are skipped.
    ''' </summary>
    Sub Calc_PileAxialSupports(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef P() As Double, ByRef MySP As List(Of Support), ByRef Windex As Integer, ByRef tempC As General_SoilCode, ByRef check_uplift As Boolean, ByRef P3 As Project3D_Deep)
        Dim SFss As Double
        Dim i As Integer
        Dim tempP As Double

        Dim iB As Integer = MySP.Count - 1

        Dim FS_DR As Double = tempC.S(0).F_DriveEarth
        '
        Dim fScover, FSeq As Double
        Dim FS_RES As Double
        ' The uplift check takes the driving water factor, the compression check the resisting
        ' one. The value is only passed to the slab reaction.
        If check_uplift = True Then
            FS_RES = tempC.S(0).F_WaterDR
        Else
            FS_RES = tempC.S(0).F_WaterRES
        End If
        'MySP must be sorted by elevation

        For i = 0 To iB

            'Now consider wall sections
            If MySP(i).IsActive(MyN) = True Then
                If Windex = MySP(i).WallIndex Or Windex = MySP(i).WallIndexEnd Then
                    If MyW.RES.EL(0) <= MySP(i).Z Then

                        Select Case MySP(i).Type

                            Case Is = 0, 2, 5
                                '
                                If check_uplift = False Then
                                    SFss = MySP(i).Angle * Math.PI / 180
                                    tempP = (MySP(i).Fx(MyN)) * Math.Sin(SFss)
                                    ' In the compression check, negative components are divided by
                                    ' FS_DR and positive ones kept; the uplift check reverses
                                    ' this.
                                    If tempP < 0 Then tempP = tempP / FS_DR
                                    P(0) += tempP * MyW.S / MySP(i).S
                                Else
                                    SFss = MySP(i).Angle * Math.PI / 180
                                    tempP = (MySP(i).Fx(MyN)) * Math.Sin(SFss)
                                    If tempP > 0 Then tempP = tempP / FS_DR
                                    P(0) += tempP * MyW.S / MySP(i).S
                                End If
                            Case 3     'from slab

                                Dim FZSP As Double = MOD_Supports.SlabSupportVerticalReaction(MySP(i), MyN, fScover, FSeq, P3.DesignSections(0).ProjectInfo, FS_RES, P3)
                                tempP = FZSP
                                P(0) = P(0) + (tempP * MyW.S / MySP(i).S)

                        End Select
                    End If
                End If
            End If
        Next i

    End Sub
    ''' <summary>
    ''' Adds vertical surcharges lying on this wall to the node loads. The end with the higher z
    ''' gives qsT and the lower end gives qsF, each times the wall spacing. MR_Qz is (qsF − qsT)
    ''' divided by the negative span elFI − elF. Surcharges with equal z values are skipped by the
    ''' span test.
    ''' </summary>
    Sub Calc_Pile_PAXIAL_VerticalSurcharge(ByRef S As List(Of Surcharge), ByRef P() As Double, ByRef MyN As Integer, ByRef MyW As WallResults, ByRef nWINDEX As Integer, ByRef tempC As General_SoilCode, ByRef check_uplift As Boolean)
        '
        Dim C2, uY As Integer

        Dim elF, elFI, qsT, qsF, QS_AVE, MR_Qz, qs_Loaded As Double
        Dim LF_D, LF_E As Double
        '
        If S.Count = 0 Then Exit Sub

        Try
            For uY = 0 To S.Count - 1
                If S(uY).WallIndex = nWINDEX And S(uY).IsOnWall = True And S(uY).IsActive(MyN) Then    'no surcharges at inactive steps
                    elF = Math.Max(S(uY).z(0, MyN), S(uY).z(1, MyN))
                    elFI = Math.Min(S(uY).z(0, MyN), S(uY).z(1, MyN))
                    If S(uY).z(0, MyN) > S(uY).z(1, MyN) Then
                        qsT = S(uY).Qz(0, MyN) * MyW.S
                        qsF = S(uY).Qz(1, MyN) * MyW.S
                        MR_Qz = (qsF - qsT) / (elFI - elF)
                    ElseIf S(uY).z(0, MyN) < S(uY).z(1, MyN) Then
                        qsT = S(uY).Qz(1, MyN) * MyW.S
                        qsF = S(uY).Qz(0, MyN) * MyW.S
                        MR_Qz = (qsF - qsT) / (elFI - elF)
                    End If
                    QS_AVE = (qsT + qsF) / 2

                    ' Picks LF_D or LF_E by the sign of the average load. In the compression check
                    ' a negative average takes LF_E and any other takes LF_D; the uplift check
                    ' reverses this.
                    Call SetSoilCaseLoadFactors(S(uY).Type, tempC.S(0), LF_D, LF_E, False, False)

                    If check_uplift = True Then
                        If QS_AVE < 0 Then qs_Loaded = LF_D Else qs_Loaded = LF_E
                    Else
                        If QS_AVE < 0 Then qs_Loaded = LF_E Else qs_Loaded = LF_D
                    End If
                    '
                    If elFI <> elF Then
                        ' Each node inside the span receives the factor × its segment length × (2
                        ' × qsT + MR_Qz × (elF − EL)) / 2. Each node below the span receives qsF ×
                        ' factor. Node 0 and nodes at or above elF receive nothing.
                        For C2 = 1 To MyW.Nd
                            If MyW.RES.EL(C2) < elF And MyW.RES.EL(C2) >= elFI Then
                                P(C2) += qs_Loaded * (MyW.RES.EL(C2 - 1) - MyW.RES.EL(C2)) * (2 * qsT + MR_Qz * (elF - MyW.RES.EL(C2))) / 2

                            ElseIf MyW.RES.EL(C2) < elFI Then
                                P(C2) += qsF * qs_Loaded
                            End If
                        Next C2

                    End If
                End If
            Next uY
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Adds each active vertical line load on this wall to every node at or below its Z, times
    ''' spacing and a factor chosen by sign as for surcharges. Pz 5, spacing 8 and factor 1.2 put 48
    ''' on each such node.
    ''' </summary>
    Sub Calc_Pile_PAXIAL_VerticalLineLoads(ByRef L As List(Of LineLoad), ByRef P() As Double, ByRef MyW As WallResults, ByRef nWINDEX As Integer, ByRef MyN As Integer, ByRef tempC As General_SoilCode, ByRef check_uplift As Boolean)
        Dim LL_Factor, PzT As Double
        Dim C As Integer
        Dim i As Integer
        Dim LL_Factor_D, LL_Factor_E As Double
        If L.Count = 0 Then Exit Sub
        '
        Try
            For i = 0 To L.Count - 1

                If L(i).WallIndex = nWINDEX And L(i).IsOnWall = True And L(i).IsActive(MyN) Then

                    Call SetSoilCaseLoadFactors(L(i).Type, tempC.S(0), LL_Factor_D, LL_Factor_E, False, False)

                    PzT = L(i).Pz(MyN)

                    If check_uplift = True Then
                        If PzT < 0 Then LL_Factor = LL_Factor_D Else LL_Factor = LL_Factor_E
                    Else
                        If PzT < 0 Then LL_Factor = LL_Factor_E Else LL_Factor = LL_Factor_D
                    End If
                    '
                    For C = 0 To MyW.Nd
                        If MyW.RES.EL(C) <= L(i).Z(MyN) Then
                            P(C) += L(i).Pz(MyN) * MyW.S * LL_Factor
                        End If

                    Next C
                End If
            Next i
        Catch ex As Exception

        End Try

    End Sub
End Module
