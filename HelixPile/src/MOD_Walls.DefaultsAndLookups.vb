' Supplies the Wall class with XML persistence, lookups and default setup. ReadArrayFromXML and
' ReadXmlFile rebuild walls from XML. ReadXmlFile also converts units and clamps material indices
' into the project's Steel, Concrete and RebarSteel tables. WriteToFile writes one wall into a
' single-section file in the layout ReadXmlFile reads back. Lookup functions scan wall arrays or
' lists by tag, or by type class and width. SetDefaultWallByWallTypeClass resets spacings, widths,
' steel beam sections and rebar from a WallTypeClass and the unit system, and calls
' LoadCombinationWallFromDesignation for combined sheet piles, which may call
' ResetConcreteAreaFromExternalPipe to rebuild diaphragm stiffness.
Imports HelixPile.Mod_Math
Imports HelixPile.ModMain
Partial Module MOD_Walls
    Partial Public Class Wall

        ''' <summary>
        ''' Rebuilds an array of walls from the children of wn. A Number child sizes WL by ReDim to
        ''' upper bound NumWall, so Number 2 gives three slots. Each WallSection child then fills
        ''' the next slot in document order through ReadFromXML. WL is cleared first, so Number has
        ''' to come before the WallSection elements, and a negative Number leaves WL as Nothing.
        ''' </summary>
        Public Shared Sub ReadArrayFromXML(ByRef wn As System.Xml.XmlNode, ByRef WL() As Wall)
            WL = Nothing
            Dim ICount As Integer = -1
            For Each xn2 As Xml.XmlNode In wn.ChildNodes
                Select Case xn2.LocalName
                    Case "Number"
                        ' InnerText is converted implicitly to Integer, so non-numeric text throws
                        ' here.
                        Dim NumWall As Integer = xn2.InnerText
                        If NumWall >= 0 Then
                            ReDim WL(NumWall)
                        End If
                    Case "WallSection"
                        ICount += 1
                        WL(ICount) = New Wall
                        WL(ICount).ReadFromXML(xn2)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes this wall as the only WallSection, with ID "ID1", under a WallSectionDB root
        ''' tagged with the unit system MyU, which is the layout ReadXmlFile expects. Any existing
        ''' file is deleted first, and a failed delete, such as when no file exists yet, is ignored
        ''' so the write still proceeds.
        ''' </summary>
        Public Sub WriteToFile(ByRef MyFile1 As String, ByRef MyU As Integer)
            Try
                My.Computer.FileSystem.DeleteFile(MyFile1)
            Catch ex As Exception
            End Try
            Dim objWriter As New Xml.XmlTextWriter(MyFile1, System.Text.Encoding.UTF8)
            ' The True argument writes standalone="yes" into the declaration.
            objWriter.WriteStartDocument(True) 'Write XML processing instruction.
            objWriter.WriteStartElement("WallSectionDB")
            objWriter.WriteAttributeString("ID", "DB")
            objWriter.WriteElementString("UnitSystem", MyU)
            WriteToXML(objWriter, "WallSection", "ID1")
            objWriter.WriteEndElement()
            objWriter.WriteEndDocument()
            objWriter.Close()
        End Sub

        ''' <summary>
        ''' Loads the first WallSection under the WallSectionDB root of MyFile1 and returns it. It
        ''' returns Nothing when no section is found or when any exception occurs, because the whole
        ''' read sits inside a catch that discards errors.
        ''' </summary>
        Public Shared Function ReadXmlFile(ByRef MyFile1 As String, MyU As Integer) As Wall
            Try
                Dim myreader As Xml.XmlNodeList = ReturnXmlNodeList(MyFile1, "/WallSectionDB")
                ' Stays -1 unless a UnitSystem element appears before the WallSection. A file
                ' without it, or with it after the section, therefore counts as differing from MyU
                ' and goes through conversion with -1 as the source.
                Dim MyFileUnitSystem As Integer = -1
                For Each xn2 As Xml.XmlNode In myreader
                    Select Case xn2.LocalName
                        Case "WallSectionDB"
                            For Each mn3 As Xml.XmlNode In xn2.ChildNodes
                                Select Case mn3.LocalName
                                    Case "UnitSystem"
                                        MyFileUnitSystem = mn3.InnerText
                                    Case "WallSection"
                                        Dim W As New Wall
                                        W.ReadFromXML(mn3)
                                        ' Converts units only when the file's system differs from
                                        ' the caller's; for example, a file saved with 1 and
                                        ' opened under 2 goes through DetermineUnitConvertor(1,
                                        ' 2).
                                        If MyU <> MyFileUnitSystem Then
                                            Dim MyUnitChange As UnitConversion = DetermineUnitConvertor(MyFileUnitSystem, MyU)
                                            ModifyUnits_OneWall(W, MyUnitChange, True)
                                        End If
                                        ' Clamps material indices to the current project's tables,
                                        ' so a file written against a longer material list cannot
                                        ' index past the end; smaller indices are kept unchanged.
                                        W.SteelMatIndex = Math.Min(W.SteelMatIndex, Project3D.Steel.GetUpperBound(0))
                                        W.ConcMatIndex = Math.Min(W.ConcMatIndex, Project3D.Concrete.GetUpperBound(0))
                                        W.UnreinforcedConcMatIndex = Math.Min(W.UnreinforcedConcMatIndex, Project3D.Concrete.GetUpperBound(0))
                                        ' The GFRP material is always reset to index 0 rather than
                                        ' carried over from the file.
                                        W.GFRPmatIndex = 0
                                        ' Every diaphragm is forced to the wall's concrete
                                        ' material, and its rebar index is clamped the same way as
                                        ' the wall's.
                                        For Each MyDiaph In W.Diaphragm
                                            MyDiaph.ConcMatIndex = W.ConcMatIndex
                                            MyDiaph.RebarMatIndex = Math.Min(MyDiaph.RebarMatIndex, Project3D.RebarSteel.GetUpperBound(0))
                                        Next
                                        ' Returns on the first WallSection, so any later sections
                                        ' in the file are ignored.
                                        Return W
                                End Select
                            Next
                    End Select
                Next
            Catch ex As Exception
            End Try
            Return Nothing
        End Function
        ''' <summary>
        ''' Collects the positions in L of walls whose type class equals TYPE_CLASS_TO_MATCH and
        ''' whose width W equals WIDTH_TO_MATCH after both are rounded to three decimals. So 2.0004
        ''' matches 2.0, but 2.0006 rounds to 2.001 and does not. Returns an empty list when nothing
        ''' matches; L must not be Nothing.
        ''' </summary>
        Public Shared Function ReturnMatchingIndexList(ByRef L() As Wall, ByRef TYPE_CLASS_TO_MATCH As Integer, ByRef WIDTH_TO_MATCH As Double) As List(Of Integer)
            Dim OutList As New List(Of Integer)
            Dim I As Integer = -1
            For Each Lwall In L
                I += 1
                If Lwall.WallTypeClassIndex = TYPE_CLASS_TO_MATCH Then
                    If Math.Round(Lwall.W, 3) = Math.Round(WIDTH_TO_MATCH, 3) Then
                        OutList.Add(I)
                    End If
                End If
            Next
            Return OutList
        End Function
        ''' <summary>
        ''' Acts only when Beam.Type is 1. Each diaphragm becomes type 4 with a diameter equal to
        ''' the pipe's inner bore, D - 2*tP, so D = 18 and tP = 0.75 give H = 16.5.
        ''' </summary>
        Public Sub ResetConcreteAreaFromExternalPipe()
            'This takes the external dimension of the PP pipe and makes it into an annular concrete area for diaphragms
            If Beam.Type = 1 Then
                Dim concE = Project3D.Concrete(Me.ConcMatIndex).E
                ' ConcreteEffectI is treated as a percentage, so 70 becomes a 0.7 stiffness
                ' factor.
                Dim concIeff As Double = Me.ConcreteEffectI / 100
                For Each MyDiaph In Diaphragm
                    MyDiaph.Type = 4
                    MyDiaph.H = Beam.D - 2 * Beam.tP
                    MyDiaph.A = Math.PI / 4 * MyDiaph.H ^ 2
                    ' Ixx comes from PipeI with half of H as the second argument, scaled by the
                    ' effective-stiffness factor.
                    MyDiaph.Ixx = PipeI(MyDiaph.H, 0.5 * MyDiaph.H, 8) * concIeff
                    ' When reinforcement is included, the concrete-only Ixx is replaced by an
                    ' equivalent inertia from a detailed section: its EI divided by the concrete
                    ' modulus concE.
                    If Me.IncludeReinforcementEI = True Then
                        MyDiaph.Fcd = Project3D.Concrete(MyDiaph.ConcMatIndex).Fc
                        MyDiaph.Fyd = Project3D.RebarSteel(MyDiaph.RebarMatIndex).Fb
                        Dim testsec As New ConcreteDetailedSection
                        Dim IrebarOnly As Double
                        testsec.SetFromConcreteSection(MyDiaph, 0, True, True, False, 0, False, 2, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo)
                        IrebarOnly = testsec.getEI(Project3D, 0, concIeff, True) / concE
                        MyDiaph.Ixx = IrebarOnly
                    End If
                    ' The section is circular, so both axes take the same inertia.
                    MyDiaph.Iyy = MyDiaph.Ixx
                Next
            End If
        End Sub

        ''' <summary>
        ''' Linear search that returns the first wall whose Tag equals TAG_TO_MATCH; when tags are
        ''' duplicated, later matches are never reached.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef L As List(Of Wall), ByRef TAG_TO_MATCH As String) As Wall
            'returns Nothing if it does not exist in the list
            If L Is Nothing Then Return Nothing
            For Each Lwall In L
                If Lwall.Tag = TAG_TO_MATCH Then
                    Return Lwall
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Array overload with the same first-match search as the list version.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef L() As Wall, ByRef TAG_TO_MATCH As String) As Wall
            'returns Nothing if it does not exist in the list
            If L Is Nothing Then Return Nothing
            For Each Lwall In L
                If Lwall.Tag = TAG_TO_MATCH Then
                    Return Lwall
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Index counterpart of ReturnFromTag that returns the position of the first matching tag;
        ''' an empty array has upper bound -1, skips the loop and yields -1.
        ''' </summary>
        Public Shared Function ReturnIndexFromTag(ByRef L() As Wall, ByRef TAG_TO_MATCH As String) As Integer
            'returns -1 if it does not exist in the list
            If L Is Nothing Then Return -1
            For I As Integer = 0 To L.GetUpperBound(0)
                If L(I).Tag = TAG_TO_MATCH Then
                    Return I
                End If
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Derives a rotational connection stiffness from a base of 900000, cut to 70% when the
        ''' unit system is above 1, then divided by a factor chosen by wall type. For example,
        ''' WallType 2 in unit system 1 gives 900000 / 10000 = 90, and WallType 0 in unit system 2
        ''' gives 630000 / 100000 = 6.3.
        ''' </summary>
        Public Function ReturnKrWallConnections(ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim KrRHS As Double = 900000.0   '(kip per square inch per inch)
            If MyI.UnitSystem > 1 Then
                KrRHS *= 0.7 'kN/mm2/m
            End If
            Select Case Me.WallType
                Case 0, 1
                    KrRHS /= 100000 'per inch  OR KIPinch/radian or kN*mm/rad
                Case 2
                    KrRHS /= 10000
                ' Types 4 and 5 return the undivided base, 900000 or 630000.
                Case 4, 5
                    Return KrRHS 'sheet pile
                ' Any other type uses the same 100000 divisor as types 0 and 1.
                Case Else
                    KrRHS /= 100000
            End Select
            Return KrRHS
        End Function

        ''' <summary>
        ''' Rounds a required diameter up to the first preferred size at or above it; for example,
        ''' diamL 2.2 with MyU 1 gives 2.5, and exactly 2.5 stays 2.5. Past the largest entry it
        ''' adds a fixed 0.25 instead (0.1 when MyU is above 1), so 9 becomes 9.25.
        ''' </summary>
        Public Shared Function ReturnPreferredDrillDiameter(ByRef diamL As Double, ByRef MyU As Integer) As Double
            Dim list As List(Of Double) = ReturnPreferredDrillDiameters(MyU)
            For I As Integer = 0 To list.Count - 1
                If list(I) >= diamL Then
                    Return list(I)
                End If
            Next
            Dim AddDiam As Double = 0.25
            If MyU > 1 Then AddDiam = 0.1
            Return diamL + AddDiam
        End Function
        ''' <summary>
        ''' Returns the preferred-diameter table in ascending order, which the caller's first-match
        ''' search relies on. MyU 1 gets the first list; every other value, including 0, gets the
        ''' second.
        ''' </summary>
        Public Shared Function ReturnPreferredDrillDiameters(MyU As Integer) As List(Of Double)
            Dim diams As New List(Of Double)
            If MyU = 1 Then
                diams.Add(0.5)
                diams.Add(0.75)
                diams.Add(1)
                diams.Add(1.5)
                diams.Add(2)
                diams.Add(2.5)
                diams.Add(3)
                diams.Add(3.5)
                diams.Add(4)
                diams.Add(5)
                diams.Add(6)
                diams.Add(7)
                diams.Add(8)
            Else
                diams.Add(0.15)
                diams.Add(0.3)
                diams.Add(0.45)
                diams.Add(0.6)
                diams.Add(0.8)
                diams.Add(0.9)
                diams.Add(1)
                diams.Add(1.25)
                diams.Add(1.5)
                diams.Add(2)
                diams.Add(2.25)
                diams.Add(2.5)
                diams.Add(3)
            End If
            Return diams
        End Function
        ''' <summary>
        ''' Reinitialises this wall for a new type class. It copies the class settings, replaces
        ''' geometry and spacing defaults only when the main wall type changes or AlwaysChange is
        ''' set, then picks a default steel section and rebar layout where the class uses them. A
        ''' positive Hexc switches some types to a wider width once it passes a threshold; the
        ''' default -1 never does.
        ''' </summary>
        Public Sub SetDefaultWallByWallTypeClass(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef NewWalLTypeClass As Integer, ByRef MainWallType As Integer, ByRef WCLASS As WallTypeClass, SizeStandard As Integer, Optional ByVal AlwaysChange As Boolean = False, Optional Hexc As Double = -1)
            Dim CopyFromSpaceData As Boolean
            ' The type change must be detected before WallType is overwritten below, or the
            ' defaults would never be reapplied.
            If Me.WallType <> MainWallType Then CopyFromSpaceData = True
            Me.WallType = MainWallType
            If AlwaysChange = True Then CopyFromSpaceData = True

            ' PassSettingsToWall runs first, and WallType, WallTypeClassIndex and PileType are
            ' then set from the arguments, so the argument values hold afterwards.
            WCLASS.PassSettingsToWall(Me, MyI)
            Me.WallType = MainWallType
            Me.WallTypeClassIndex = NewWalLTypeClass
            Me.PileType = WCLASS.PileType

            If CopyFromSpaceData = True Then  'If_New_MaterialType OR New_FooliatorType OR AlwaysChange
                Select Case MainWallType
                    Case 0 'CFA 'add_WallDes
                        'If increased reinforcement is desired, must set after this point
                        Dim Width_in As Double = 2
                        Dim S_in As Double = 7
                        ' Unit systems above 1 use the second set of values throughout this
                        ' method.
                        If MyI.UnitSystem > 1 Then Width_in = 0.6 : S_in = 1.8

                        Dim DbreakThrough_in As Double = 35
                        ' 35 / 3.5 evaluates to 10, which becomes the threshold in that unit
                        ' system.
                        If MyI.UnitSystem > 1 Then DbreakThrough_in = 35 / 3.5

                        ' Width grows from 2 to 3 (0.6 to 0.9) only when Hexc is positive and
                        ' strictly above the threshold, so Hexc equal to 35 keeps 2.
                        If Hexc > 0 Then
                            If Hexc > DbreakThrough_in Then  'Steel Level (4' before by project code
                                Width_in = 3
                                If MyI.UnitSystem > 1 Then Width_in = 0.9
                            End If
                        End If
                        W = Width_in
                        S = S_in
                        Sact = Width_in
                        ' Passive spacing is three widths capped at S: width 2 gives min(6, 7) =
                        ' 6, and width 3 gives min(9, 7) = 7.
                        Spass = Math.Min(Width_in * 3, S_in)
                        Swater = Width_in
                    Case 1 'AIG
                        S = 1
                        Sact = 1
                        Spass = 1
                        Swater = 1
                    Case 2 'Class B slurry trench
                        Dim Width_in As Double = 3
                        Dim MaxWidth_in As Double = 5
                        If MyI.UnitSystem > 1 Then Width_in = 0.9 : MaxWidth_in = 1.5

                        Dim DbreakThrough_in As Double = 65
                        If MyI.UnitSystem > 1 Then DbreakThrough_in = 19

                        If Hexc > 0 Then
                            If Hexc > DbreakThrough_in Then  'Rubble Level -1' before by project code
                                Width_in = 4
                                If MyI.UnitSystem > 1 Then Width_in = 1.2
                            End If
                        End If
                        ' With Hexc 70 in unit system 1, 70 > 65, so W becomes 4 while every
                        ' spacing stays at the maximum of 5.
                        W = Width_in
                        S = MaxWidth_in
                        Sact = S
                        Spass = S
                        Swater = S
                    Case 3 'MiniPile
                        Dim d As Double = 3
                        If MyI.UnitSystem > 1 Then d = 0.9
                        S = d
                        Sact = S
                        Spass = S
                        Swater = S
                        W = d
                    Case 4 'Soldier Pile
                        Dim DrillShaftD As Double = 3
                        If MyI.UnitSystem > 1 Then DrillShaftD = 0.9
                        ' Only classes 20, 29 and 30 get soldier-pile defaults here; any other
                        ' class keeps its previous spacings and width.
                        Select Case NewWalLTypeClass
                            Case 20
                                S = 1
                                Sact = S
                                Spass = S
                                Swater = S
                                W = DrillShaftD
                            Case 29
                                'Custom -
                                Dim Smax As Double = 15
                                Dim wp As Double = 12
                                If MyI.UnitSystem > 1 Then Smax = 5 : wp = 4
                                W = wp
                                ' Each diaphragm becomes type 1, with flange width, web and flange
                                ' thickness all equal to the shaft diameter and height equal to
                                ' the pile width, both scaled by ConvLD. Its area and Ixx are then
                                ' recomputed from that shape.
                                For Each MyDiaphram In Diaphragm
                                    MyDiaphram.Type = 1
                                    MyDiaphram.Bf = DrillShaftD * MyI.ConvLD
                                    MyDiaphram.Tw = MyDiaphram.Bf
                                    MyDiaphram.Tf = MyDiaphram.Tw
                                    MyDiaphram.H = wp * MyI.ConvLD
                                    MyDiaphram.A = MyDiaphram.Return_Area(False, MyI)
                                    MyDiaphram.Ixx = MyDiaphram.Return_Ixx(False, MyI)
                                Next
                                S = Smax
                                Sact = S
                                Spass = S
                                Swater = S
                            Case 30
                                'Custom -
                                Dim Smax As Double = 15
                                Dim wp As Double = 12
                                If MyI.UnitSystem > 1 Then Smax = 5 : wp = 4
                                W = wp
                                For Each MyDiaphram In Diaphragm
                                    ' Same as class 29, except the diaphragms become type 2.
                                    MyDiaphram.Type = 2
                                    MyDiaphram.Bf = DrillShaftD * MyI.ConvLD
                                    MyDiaphram.Tw = MyDiaphram.Bf
                                    MyDiaphram.Tf = MyDiaphram.Tw
                                    MyDiaphram.H = wp * MyI.ConvLD
                                    MyDiaphram.A = MyDiaphram.Return_Area(False, MyI)
                                    MyDiaphram.Ixx = MyDiaphram.Return_Ixx(False, MyI)
                                Next
                                S = Smax
                                Sact = S
                                Spass = S
                                Swater = S
                            Case Else
                        End Select
                    Case 5 'Secant/Tangent
                        Dim DrillShaftD As Double = 3
                        Dim DrillShaftD_Max As Double = 5
                        If MyI.UnitSystem > 1 Then DrillShaftD = 0.9 : DrillShaftD_Max = 1.5
                        S = DrillShaftD_Max
                        Sact = S
                        Spass = S
                        Swater = S
                        W = DrillShaftD
                    Case 8 'Combined sheetPile
                        'this must be done before the initial length is determined
                        Dim Manufac As String = "Skyline Steel"
                        Dim Desig As String = ""
                        ' Classes 26, 27, 28 and 46 each map to a fixed designation, and 28 and 46
                        ' also widen the manufacturer filter. Any other class leaves Desig empty,
                        ' and LoadCombinationWallFromDesignation then loads nothing.
                        Select Case WallTypeClassIndex
                            Case 26
                                Desig = "HZ 1080 M A M-12/AZ 19-700"
                            Case 27
                                Desig = "HZ 1080 M A M-24/AZ 19-700"
                            Case 28, 46
                                Desig = "PA 48/19-700"
                                Manufac = "ALL MANUFACTURERS"
                        End Select
                        LoadCombinationWallFromDesignation(Desig, Manufac, Me, MyI)

                    Case 9 'BoxSheet
                        ' anEI stays 0 for any class other than 32.
                        Dim anEI As Integer
                        Select Case WallTypeClassIndex
                            Case 31
                                anEI = 0
                            Case 32
                                anEI = 1
                        End Select
                        Dim NewBoxSheet As New MOD_BoxSheetPiles.BoxSheetPile
                        ' Box sheet data and unit spacings are applied only when the database read
                        ' succeeds; otherwise the wall keeps its earlier values.
                        If NewBoxSheet.ReadFromDatabase("AZ31", MyI, anEI) = True Then
                            NewBoxSheet.Copy(Me.MyBoxSheet)
                            S = 1
                            Sact = 1
                            Spass = 1
                            Swater = 1
                        End If
                    Case 10 'Vinyl
                        W = 0.5 'account for PP_Pile
                        If MyI.UnitSystem > 1 Then
                            W = 0.15
                        End If
                        S = 1
                        Sact = 1
                        Spass = 1
                        Swater = 1
                    Case 11 'SheetPile (always introduced loaded at 2 pacanel widths (17-inch))
                        ' The named vinyl profile's section data is copied into the wall before
                        ' the spacings are set to 1.
                        MOD_VinylSheetPiles.VinylSheetPile.PassMatchedSectionDataToWall("ESC-GW610-6.4", Me, MyI)
                        S = 1
                        Sact = 1
                        Spass = 1
                        Swater = 1
                End Select
            End If
            ' Types 8 and 11 already received a complete section above, so only other types whose
            ' class uses a steel beam get a default beam here.
            If Not (Me.WallType = 8 Or Me.WallType = 11) AndAlso WCLASS.UsesSteelBeam Then
                Dim desiredsize As Integer = 0
                Dim sizeAppropriate As Double
                sizeAppropriate = 2.5
                If MyI.UnitSystem > 1 Then sizeAppropriate = 0.8
                ' Wide walls take the second catalogue entry: W above 2.5 (0.8 in other unit
                ' systems) selects index 1, as the wider CFA width of 3 does.
                If Me.W > sizeAppropriate Then desiredsize = 1
                Dim MyList As New List(Of String)
                ' SizeStandard 0 or 1 picks between two catalogues by
                ' ReadCanadianSteelMemberDatabase. Standards 2, 3 and 6 each have their own list,
                ' and any other standard leaves MyList empty.
                If SizeStandard <= 1 Then

                    If ReadCanadianSteelMemberDatabase = False Then
                        Select Case WCLASS.PileType
                            Case 1  'SteelSection
                                MyList.Add("HP14X73")
                                MyList.Add("W27x129")
                            Case 3, 4  'Channel or steel tubing
                                MyList.Add("MC12x45")
                                MyList.Add("MC18x50")
                            Case 2  'pipe sections
                                MyList.Add("PP12.75x0.545")
                                MyList.Add("PP18x0.75")
                        End Select
                    Else
                        Select Case WCLASS.PileType
                            Case 1 'SteelSection
                                MyList.Add("W360X110")
                                MyList.Add("W690X192")
                            Case 3, 4  'Channel or steel tubing
                                MyList.Add("C310X45")
                                MyList.Add("C380X74")
                            Case 2  'pipe sections
                                MyList.Add("PP12.75x0.545")
                                MyList.Add("PP18x0.75")
                        End Select
                    End If

                Else
                    Select Case SizeStandard
                        Case 2
                            Select Case WCLASS.PileType
                                Case 1
                                    MyList.Add("HE 360B")
                                    MyList.Add("HE 700B")
                                Case 3, 4
                                    MyList.Add("UPN 300")
                                    MyList.Add("UPN 400")
                                Case 2 'pipe section
                                    MyList.Add("PP12.75x0.545")
                                    MyList.Add("PP18x0.75")
                            End Select
                        Case 3
                            Select Case WCLASS.PileType
                                Case 1
                                    MyList.Add("UB 350x350x106")
                                    MyList.Add("UB 700x300x185")
                                Case 3, 4
                                    MyList.Add("UPN 300")
                                    MyList.Add("UPN 400")
                                Case 2 'pipe section
                                    MyList.Add("PP12.75x0.545")
                                    MyList.Add("PP18x0.75")
                            End Select
                        Case 6
                            Select Case WCLASS.PileType
                                Case 1
                                    MyList.Add("400WC144")
                                    MyList.Add("700WB173")
                                Case 3, 4
                                    MyList.Add("380PFC")
                                    MyList.Add("380PFC")
                                Case 2
                                    MyList.Add("PP12.75x0.545")
                                    MyList.Add("PP18x0.75")
                            End Select
                    End Select
                End If
                ' An empty list, from an unhandled PileType or standard, skips the beam assignment
                ' entirely.
                If desiredsize <= MyList.Count - 1 Then
                    Dim DesiredDes As String = MyList.Item(desiredsize)
                    ' Pipe piles go through PipeSectionEnter with the class's concrete-fill flag;
                    ' other sections are looked up in the steel member database.
                    If WCLASS.PileType = 2 Then
                        PipeSectionEnter(DesiredDes, WCLASS.FillWithConcrete, Me.Beam, MyI)
                    Else
                        GetSteelBeamFromDataBaseNew(DesiredDes, Me.Beam, ReadMetricSteelMemberDatabase, MyI.UnitSystem, True)
                    End If
                End If
            End If
            ' For rebar-reinforced classes, the first diaphragm's depth is set from the wall width
            ' before PassSettingsToWall runs again. Each diaphragm then gets a default bar layout
            ' by its Type, and Diaphragm(0) must exist.
            If WCLASS.UsesRebarMAT Then
                Me.Diaphragm(0).H = Me.W * MyI.ConvLD
                WCLASS.PassSettingsToWall(Me, MyI)
                Dim NRebarPerSide As Integer = 2
                ' Two bars per side in unit system 1, four otherwise.
                If MyI.UnitSystem > 1 Then NRebarPerSide = 4
                Dim bar As New Rebar
                If SizeStandard <= 1 Then
                    bar = RebarFrom(Rebars, "#9")
                Else
                    bar = RebarFrom(Rebars, GREEK_PHI & "30")
                End If
                For Each d In Me.Diaphragm
                    Select Case d.Type
                        ' Type 4 gets 12 bars in the top set only.
                        Case 4
                            d.UseUserRebars = False
                            d.RStop(0).N = 12
                            d.RStop(0).R = bar
                            ' Steel area is the bar count times the single-bar area.
                            d.RStop(0).Ast = d.RStop(0).N * d.RStop(0).R.Ast
                        Case 0
                            d.UseUserRebars = False
                            d.RStop(0).N = NRebarPerSide
                            d.RStop(0).R = bar
                            d.RStop(0).Ast = d.RStop(0).N * d.RStop(0).R.Ast
                            d.RSbot(0).N = NRebarPerSide
                            d.RSbot(0).R = bar
                            d.RSbot(0).Ast = d.RSbot(0).N * d.RSbot(0).R.Ast
                        ' Types 1 and 2 scale the second set by Bf / Tw, so 6 bars with Bf 36 and
                        ' Tw 12 give 18. N is Integer, so a fractional ratio is rounded to a whole
                        ' count. Unlike types 0 and 4, UseUserRebars is left unchanged.
                        Case 1
                            d.RSbot(0).N = 6
                            d.RSbot(0).R = bar
                            d.RSbot(0).Ast = d.RSbot(0).N * d.RSbot(0).R.Ast
                            d.RStop(0).N = d.RSbot(0).N * d.Bf / d.Tw
                            d.RStop(0).R = bar
                            d.RStop(0).Ast = d.RStop(0).N * d.RStop(0).R.Ast
                        Case 2
                            d.RStop(0).N = 6
                            d.RStop(0).R = bar
                            d.RStop(0).Ast = d.RStop(0).N * d.RStop(0).R.Ast
                            d.RSbot(0).N = d.RStop(0).N * d.Bf / d.Tw
                            d.RSbot(0).R = bar
                            d.RSbot(0).Ast = d.RSbot(0).N * d.RSbot(0).R.Ast
                    End Select
                Next
            End If
        End Sub


        ''' <summary>
        ''' Loads a combined sheet pile section into W by class. Classes 27 and 26 use the double
        ''' and single pile loaders with the manufacturer filter, and 28 and 46 use the pipe pile
        ''' loader without it. The Boolean result is widened to Double, so True returns -1 and False
        ''' returns 0, and any other class returns 0.
        ''' </summary>
        Public Shared Function LoadCombinationWallFromDesignation(ByRef DES As String, ByRef MAN As String, ByRef W As Wall, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim Loaded As Boolean
            Select Case W.WallTypeClassIndex
                Case 27
                    Loaded = CombinedSheetPile_DoublePile_OpenFromDataBase(DES, W, MAN, MyI)
                Case 28, 46
                    Loaded = CombinedSheetPile_PipePile_OpenFromDataBase(DES, W, MyI)
                    If W.WallTypeClassIndex = 46 Then
                        ' The reset runs whether or not the load succeeded, and it only has an
                        ' effect when the loaded beam has Type 1.
                        W.ResetConcreteAreaFromExternalPipe()
                    End If
                Case 26
                    Loaded = CombinedSheetPile_SinglePile_OpenFromDataBase(DES, W, MAN, MyI)
            End Select
            Return Loaded
        End Function
    End Class
End Module
