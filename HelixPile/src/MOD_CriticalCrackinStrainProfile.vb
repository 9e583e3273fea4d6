''' <summary>
''' Keeps a catalogue of critical cracking strains for building construction types, where each
''' profile groups one or more deformation modes and gives each mode a critical strain with lower
''' and upper bounds. SetDefaults fills a list with ten built-in profiles through SetFrom_0 to
''' SetFrom_9, so a profile's position in the list equals its test-condition constant. Get_eCritical
''' chooses a profile by that index and returns the smallest eCrit it holds, through ReturnMinEcrit.
''' Profiles are saved and loaded in two ways: as delimited text through the paired ToString and
''' FromString overloads, and as XML through WriteXMLlist and ReadXMLlist with their per-item
''' helpers. Every reader clears its target list before filling it, and the text format must be read
''' back in exactly the order it was written.
''' </summary>
Module MOD_CriticalCrackinStrainProfile
    ''' <summary>
    ''' One deformation mode of a profile. In every default entry eMIN ≤ eCrit ≤ eMax, and where a
    ''' source gives a single value all three are set equal to it.
    ''' </summary>
    Structure DeformationModeBuilding
        Dim Mode As Integer
        Dim Describe As String
        Dim eCrit As Double
        Dim eMIN As Double
        Dim eMax As Double
    End Structure
    ''' <summary>
    ''' A shared list for the whole module; nothing in this module fills it, so a caller must pass
    ''' it to SetDefaults or to one of the readers.
    ''' </summary>
    Public CriticalCrackingStrainProfiles As New List(Of CriticalCrackingStrainProfile)
    Public Class CriticalCrackingStrainProfile
        ''' <summary>
        ''' Holds one of the TestCond_ constants below, which also match the profile's index in a
        ''' list built by SetDefaults.
        ''' </summary>
        Public TestConditions As Integer 'Integer
        Public Describe As String
        Public Ref As String
        ''' <summary>
        ''' DeformationModeBuilding is a Structure, so each Add or AddRange stores a copy and later
        ''' changes to a local variable do not reach the list.
        ''' </summary>
        Public ModeOfDeformation As List(Of DeformationModeBuilding)
        Public Const ModeDeform_0TensileFromFlexure As Integer = 0
        Public Const ModeDeform_1DiagonalTensile As Integer = 1
        Public Const ModeDeform_2Shear_Approx As Integer = 2
        Public Const ModeDeform_3Shear_Distort As Integer = 3
        Public Const ModeDeform_4ShearStrain As Integer = 4
        Public Const ModeDeform_5TensionFromFlexure As Integer = 5
        Public Const ModeDeform_6Tension As Integer = 6
        Public Const ModeDeform_7PrincipalTensile As Integer = 7
        ''' <summary>
        ''' Indexed by Mode, with eight texts for the mode constants 0 to 7, so a Mode outside that
        ''' range makes ModeDescribeS(I.Mode) throw.
        ''' </summary>
        Public Shared ModeDescribeS() As String = {"Tensile from flexure", "Diagonal tensile", "Shear approximation", "Shear distortions", "Shear strain", "Tension from flexure", "Tension", "Principal strain"}
        Public Const TestCond_0BrickBuilding_LH_greater3 As Integer = 0
        Public Const TestCond_1HollowTile_ClinkerBlock_BrickWork As Integer = 1
        Public Const TestCond_2FullScaleBrickWalls_withConcreteBeams_LHbetween1p2_3 As Integer = 2
        Public Const TestCond_3ConcreteBeamsSupportingBrickWalls As Integer = 3
        Public Const TestCond_4Fibreboard_or_Plywood_OnWoodFrame As Integer = 4
        Public Const TestCond_5Gypsum_Fibreboard_on_WoodFrame As Integer = 5
        Public Const TestCond_6StructClayTilesWithCementLimeMortar As Integer = 6
        Public Const TestCond_7ClayBrickWithCementLimeMortar As Integer = 7
        Public Const TestCond_8CementLime_MortaredConcreteBlocks As Integer = 8
        Public Const TestCond_9FullScaleBrickWallInFieldTest As Integer = 9

        Public Sub New()
            ModeOfDeformation = New List(Of DeformationModeBuilding)
        End Sub

        ''' <summary>
        ''' Ignores the instance it is called on and fills L with ten new profiles in constant
        ''' order, so L(3), for example, is the SetFrom_3 profile. Any entries already in L are
        ''' removed first.
        ''' </summary>
        Public Sub SetDefaults(ByRef L As List(Of CriticalCrackingStrainProfile))
            L.Clear()
            Dim I As New CriticalCrackingStrainProfile
            I.SetFrom_0()
            L.Add(I)
            Dim I1 As New CriticalCrackingStrainProfile
            I1.SetFrom_1()
            L.Add(I1)

            Dim I2 As New CriticalCrackingStrainProfile
            I2.SetFrom_2()
            L.Add(I2)
            Dim I3 As New CriticalCrackingStrainProfile
            I3.SetFrom_3()
            L.Add(I3)
            Dim I4 As New CriticalCrackingStrainProfile
            I4.SetFrom_4()
            L.Add(I4)
            Dim I5 As New CriticalCrackingStrainProfile
            I5.SetFrom_5()
            L.Add(I5)

            Dim I6 As New CriticalCrackingStrainProfile
            I6.SetFrom_6()
            L.Add(I6)
            Dim I7 As New CriticalCrackingStrainProfile
            I7.SetFrom_7()
            L.Add(I7)
            Dim I8 As New CriticalCrackingStrainProfile
            I8.SetFrom_8()
            L.Add(I8)
            Dim I9 As New CriticalCrackingStrainProfile
            I9.SetFrom_9()
            L.Add(I9)
        End Sub

        ''' <summary>
        ''' Each SetFrom_ method appends to ModeOfDeformation without clearing it, so calling one on
        ''' an instance that already has modes adds more modes and replaces nothing.
        ''' </summary>
        Public Sub SetFrom_0()
            TestConditions = TestCond_0BrickBuilding_LH_greater3
            Describe = "Brick buildings with L/H>3"
            Ref = "16. D.E. POLSHIN and R.A. TOKAR: Maximum allowable non-uniform settlement of structures, Proc of the 4th Int. conference on Soil Mechanics and Found. Eng, 1957, Vol. 1, 402-405"
            Dim I As New DeformationModeBuilding
            I.Mode = ModeDeform_0TensileFromFlexure
            I.eCrit = 0.0005
            I.eMIN = I.eCrit
            I.eMax = I.eCrit
            I.Describe = ModeDescribeS(I.Mode)
            ModeOfDeformation.Add(I)
        End Sub
        Public Sub SetFrom_1()
            TestConditions = TestCond_1HollowTile_ClinkerBlock_BrickWork
            Describe = "Full scale frames with brick in-fill"
            ' When a profile cites more than one source, the entries are joined with vbCrLf. This
            ' is why the text format ends Ref with DIVS rather than with a line break.
            Ref = "17. R.J. MAINSTONE: On the stiffness and strenghs of in-filled frames, Proc. of the Inst. of Civ. Engrs., 1971, Supplemental Vol. IV, Paper 7360S, 57-90" & vbCrLf
            Ref &= "18. R.J. MAINSTONE and G.A. WEEKS: The influence of bounding frame on the racking stiffness and strengths of brick walls, Proc. of the 2nd Int. Brick and Masonry Conf., England, 1970, 165-171"

            Dim I As New DeformationModeBuilding
            I.Mode = ModeDeform_1DiagonalTensile
            I.eCrit = 0.001
            I.eMIN = 0.0008100000000000001
            I.eMax = 0.0013700000000000001
            I.Describe = ModeDescribeS(I.Mode)
            ModeOfDeformation.Add(I)
            Dim II As New DeformationModeBuilding
            II.Mode = ModeDeform_2Shear_Approx
            II.eCrit = 0.0021
            II.eMIN = 0.0016
            II.eMax = 0.0027
            II.Describe = ModeDescribeS(II.Mode)
            ModeOfDeformation.Add(II)

        End Sub
        Public Sub SetFrom_2()
            TestConditions = TestCond_2FullScaleBrickWalls_withConcreteBeams_LHbetween1p2_3
            Describe = "Full brick walls with supporting concrete beams 1.2 <L/H<3"
            Ref = "19. J. BURHOUSE: Composite action between brick panel walls amd their supporting beams, Proc., Inst. of Civ. Engrs, 1969, Part. III, 5, 782-783"
            Dim I As New DeformationModeBuilding
            I.Mode = ModeDeform_0TensileFromFlexure
            I.eCrit = 0.00049
            I.eMIN = 0.00037999999999999997
            I.eMax = 0.0006
            I.Describe = ModeDescribeS(I.Mode)
            ModeOfDeformation.Add(I)
        End Sub
        Public Sub SetFrom_3()
            TestConditions = TestCond_3ConcreteBeamsSupportingBrickWalls
            Describe = "Concrete beams supporting brick walls"
            Ref = "19. J. BURHOUSE: Composite action between brick panel walls amd their supporting beams, Proc., Inst. of Civ. Engrs, 1969, Part. III, 5, 782-783"
            Dim I As New DeformationModeBuilding
            I.Mode = ModeDeform_0TensileFromFlexure
            I.eCrit = 0.00035000000000000005
            I.eMIN = I.eCrit
            I.eMax = I.eCrit
            I.Describe = ModeDescribeS(I.Mode)
            ModeOfDeformation.Add(I)
        End Sub
        Public Sub SetFrom_4()
            TestConditions = TestCond_4Fibreboard_or_Plywood_OnWoodFrame
            Describe = "Fibreboard or plywood on wood frame"
            Ref = "20. M. BOZOZUK, Soil shrinkage damages shallow foundations at Ottawa Canada, The Engineering Journal, 1964, Part III, 5, 782-783"
            Dim I As New DeformationModeBuilding
            I.Mode = ModeDeform_4ShearStrain
            I.eCrit = 0.01
            I.eMIN = 0.0066
            I.eMax = 0.0166
            I.Describe = ModeDescribeS(I.Mode)
            ModeOfDeformation.Add(I)
        End Sub
        Public Sub SetFrom_5()
            TestConditions = TestCond_5Gypsum_Fibreboard_on_WoodFrame
            Describe = "Gypsum fibreboard on wood frame"
            Ref = "20. M. BOZOZUK, Soil shrinkage damages shallow foundations at Ottawa Canada, The Engineering Journal, 1964, Part III, 5, 782-783"
            Dim I As New DeformationModeBuilding
            I.Mode = ModeDeform_4ShearStrain
            I.eCrit = 0.0053
            I.eMIN = 0.0037
            I.eMax = 0.006999999999999999
            I.Describe = ModeDescribeS(I.Mode)
            ModeOfDeformation.Add(I)
        End Sub
        Public Sub SetFrom_6()
            TestConditions = TestCond_6StructClayTilesWithCementLimeMortar
            Describe = "Structural clay tiles with cement-lime mortar"
            Ref = "20. M. BOZOZUK, Soil shrinkage damages shallow foundations at Ottawa Canada, The Engineering Journal, 1964, Part III, 5, 782-783"
            Dim I As New DeformationModeBuilding
            I.Mode = ModeDeform_4ShearStrain
            I.eCrit = 0.001
            I.eMIN = I.eCrit
            I.eMax = I.eCrit
            I.Describe = ModeDescribeS(I.Mode)
            ModeOfDeformation.Add(I)
        End Sub
        Public Sub SetFrom_7()
            TestConditions = TestCond_7ClayBrickWithCementLimeMortar
            Describe = "Clay brick with cement-lime mortar"
            Ref = "20. M. BOZOZUK, Soil shrinkage damages shallow foundations at Ottawa Canada, The Engineering Journal, 1964, Part III, 5, 782-783"
            Dim I As New DeformationModeBuilding
            I.Mode = ModeDeform_4ShearStrain
            I.eCrit = 0.0015
            I.eMIN = 0.001
            I.eMax = 0.002
            I.Describe = ModeDescribeS(I.Mode)
            ModeOfDeformation.Add(I)
        End Sub
        Public Sub SetFrom_8()
            TestConditions = TestCond_8CementLime_MortaredConcreteBlocks
            Describe = "Cement-lime mortared concrete blocks."
            Ref = "20. M. BOZOZUK, Soil shrinkage damages shallow foundations at Ottawa Canada, The Engineering Journal, 1964, Part III, 5, 782-783"
            Dim I As New DeformationModeBuilding
            I.Mode = ModeDeform_4ShearStrain
            I.eCrit = 0.001
            I.eMIN = I.eCrit
            I.eMax = I.eCrit
            I.Describe = ModeDescribeS(I.Mode)
            ModeOfDeformation.Add(I)
        End Sub
        Public Sub SetFrom_9()
            TestConditions = TestCond_9FullScaleBrickWallInFieldTest
            Describe = "Full scale brick wall in field test"
            Ref = "22. G.S. LITTLEJOHN: Observations on brick walls subjected to mining subsidence, Proc. of the Conf. on settlement of structures, Cambridge, 1974, 384-393" & vbCrLf
            Ref &= "23. G.S. LITTLEJOHN: DiscussionConf. on settlement of structures, Cambridge, 1974, 764-767" & vbCrLf
            Dim I As New DeformationModeBuilding
            I.Mode = ModeDeform_6Tension
            I.eCrit = 0.00025
            I.eMIN = 0.00025
            I.eMax = 0.0003
            I.Describe = ModeDescribeS(I.Mode)
            ModeOfDeformation.Add(I)
        End Sub
        ''' <summary>
        ''' Copies the fields into C and creates C when it is Nothing. Because ModeOfDeformation
        ''' holds structures, AddRange gives C its own copies of the mode values, although C keeps
        ''' its own list object.
        ''' </summary>
        Public Sub CopyTo(ByRef C As CriticalCrackingStrainProfile)
            If C Is Nothing Then C = New CriticalCrackingStrainProfile()
            C.TestConditions = TestConditions
            C.Describe = Describe
            C.Ref = Ref
            ' Clearing first makes C's modes an exact match for this profile's modes instead of
            ' adding them to whatever C held before.
            C.ModeOfDeformation.Clear()
            C.ModeOfDeformation.AddRange(ModeOfDeformation)
        End Sub
        ''' <summary>
        ''' Works on the list C and does not read this instance's fields. It writes a header line,
        ''' the last index, each profile in list order and an end line, which is the layout the list
        ''' overload of FromString expects.
        ''' </summary>
        Public Overloads Function ToString(ByRef DIVS As String, ByRef MyVER As Double, ByRef C As List(Of CriticalCrackingStrainProfile)) As String
            Dim I As Integer
            Dim S As String = "*Start: Critical cracking profiles" & vbCrLf
            ' Writes Count - 1, not Count. With ten profiles this writes 9, and with an empty list
            ' it writes -1, so the reader's loop from 0 To -1 adds nothing.
            S &= C.Count - 1 & vbCrLf
            If C.Count - 1 >= 0 Then
                For I = 0 To C.Count - 1
                    S &= C(I).ToString(DIVS, MyVER)
                Next
            End If
            S &= "End: Critical cracking profiles" & vbCrLf
            Return S
        End Function
        ''' <summary>
        ''' Record layout: Describe and vbCrLf, then Ref and DIVS, then TestConditions and vbCrLf,
        ''' then the last mode index and vbCrLf, then one line per mode in the order Describe,
        ''' eCrit, eMax, eMIN, Mode. The single-profile FromString reads the fields in this same
        ''' order.
        ''' </summary>
        Public Overloads Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            ' Replaces an empty description with one space before writing, so the first line of
            ' each record is never empty. Note that this changes the instance's own Describe
            ' field.
            If Describe = "" Then Describe = " "
            Dim S As String = Describe & vbCrLf
            ' Ref may contain vbCrLf, so it ends with DIVS. If it ended with a line break, a
            ' reader splitting on lines would cut a multi-source reference in two.
            S &= Ref & DIVS
            S &= TestConditions & vbCrLf
            Dim LT As Integer
            Dim I As Integer
            ' Stored as the last index, the same way as the list count, so a profile with no modes
            ' writes -1.
            LT = ModeOfDeformation.Count - 1
            S &= LT & vbCrLf
            If LT >= 0 Then
                For I = 0 To LT
                    S &= ModeOfDeformation(I).Describe & DIVS
                    S &= ModeOfDeformation(I).eCrit & DIVS
                    S &= ModeOfDeformation(I).eMax & DIVS
                    S &= ModeOfDeformation(I).eMIN & DIVS
                    S &= ModeOfDeformation(I).Mode & vbCrLf
                Next
            End If
            Return S
        End Function
        ''' <summary>
        ''' n1 is the read position in e, shared by every GetTextToCharNew call, so each field must
        ''' be read in the order ToString wrote it or every later field shifts.
        ''' </summary>
        Public Overloads Sub FromString(ByRef e As String, ByRef DIVS As String, ByRef MyVER As Double, ByRef n1 As Integer, ByRef C As List(Of CriticalCrackingStrainProfile))
            ' Reads past the "*Start" header line and throws away its text.
            GetTextToCharNew(e, n1, vbCrLf)
            Dim TTC As Integer = CInt(GetTextToCharNew(e, n1, vbCrLf))
            C.Clear()
            If TTC >= 0 Then
                Dim J As Integer
                For J = 0 To TTC
                    Dim A1 As New CriticalCrackingStrainProfile
                    A1.FromString(e, DIVS, MyVER, n1)
                    C.Add(A1)
                Next
            End If
            ' Reads the "End: Critical cracking profiles" line, leaving n1 after this block for
            ' whatever reads next.
            GetTextToCharNew(e, n1, vbCrLf)
        End Sub
        Public Overloads Sub FromString(ByRef e As String, ByRef DIVS As String, ByRef MyVER As Double, ByRef n1 As Integer)
            Me.Describe = GetTextToCharNew(e, n1, vbCrLf)
            ' Reads up to DIVS, not up to vbCrLf, to match how Ref is written and to keep any line
            ' breaks inside a multi-source reference.
            Me.Ref = GetTextToCharNew(e, n1, DIVS)
            ' The text is given straight to an Integer field, which relies on Visual Basic's
            ' implicit conversion; if the text is not numeric, the read fails here.
            Me.TestConditions = GetTextToCharNew(e, n1, vbCrLf)
            Dim LT As Integer = CInt(GetTextToCharNew(e, n1, vbCrLf))
            Dim I As Integer
            Me.ModeOfDeformation.Clear()
            If LT >= 0 Then
                For I = 0 To LT
                    Dim Item As New DeformationModeBuilding
                    ' Reads the mode fields in the written order eCrit, eMax, eMIN. eMax comes
                    ' before eMIN in this format even though the structure declares them the other
                    ' way round.
                    Item.Describe = GetTextToCharNew(e, n1, DIVS)
                    Item.eCrit = CDbl(GetTextToCharNew(e, n1, DIVS))
                    Item.eMax = CDbl(GetTextToCharNew(e, n1, DIVS))
                    Item.eMIN = CDbl(GetTextToCharNew(e, n1, DIVS))
                    Item.Mode = GetTextToCharNew(e, n1, vbCrLf)
                    ModeOfDeformation.Add(Item)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Starts from the first mode and keeps the smaller value each time. For the SetFrom_1
        ''' profile, the values 0.001 and 0.0021 give 0.001. The profile must hold at least one
        ''' mode, or ModeOfDeformation(0) throws.
        ''' </summary>
        Public Function ReturnMinEcrit() As Double
            Dim I As Integer
            ReturnMinEcrit = ModeOfDeformation(0).eCrit
            For I = 0 To ModeOfDeformation.Count - 1
                ReturnMinEcrit = Math.Min(ReturnMinEcrit, ModeOfDeformation(I).eCrit)
            Next
        End Function
        Public Shared Sub WriteXMLlist(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of CriticalCrackingStrainProfile))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "list")
            ' The counter starts at -1 so the first profile is written with ID 0. The Integer is
            ' converted to the String parameter, and its value is not read back by ReadXMLlist.
            Dim I As Integer = -1
            For Each itm As CriticalCrackingStrainProfile In L
                I += 1
                itm.WriteToXML(wn, "CriticalCrackingStrainProfile", I)
            Next
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Accepts the child nodes of the list element and builds one profile for each element
        ''' named CriticalCrackingStrainProfile. It matches on LocalName, so any other node is
        ''' skipped, and the IDs are not used.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of CriticalCrackingStrainProfile))
            L.Clear()
            For Each wk1 As Xml.XmlNode In wn
                Select Case wk1.LocalName
                    Case "CriticalCrackingStrainProfile"
                        Dim A As New CriticalCrackingStrainProfile
                        A.ReadXML(wk1.ChildNodes)
                        L.Add(A)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Writes the scalar fields first, then one ModeOfDeformation element for each mode, with
        ''' IDs counting up from 0.
        ''' </summary>
        Public Overloads Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("TestConditions", TestConditions)
            wn.WriteElementString("Describe", Describe)
            wn.WriteElementString("Ref", Ref)
            Dim I As Integer = -1
            For Each itm As DeformationModeBuilding In ModeOfDeformation
                I += 1
                WriteDeformationModeBuildingToXML(wn, "ModeOfDeformation", I, itm)
            Next
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Matches child elements by name, so their order in the XML does not matter. A missing
        ''' scalar element leaves that field unchanged, while the modes are always rebuilt from
        ''' scratch.
        ''' </summary>
        Public Overloads Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            ModeOfDeformation.Clear()
            For Each wk1 As Xml.XmlNode In wn
                Select Case wk1.LocalName
                    Case "TestConditions" : TestConditions = CInt(wk1.InnerText)
                    Case "Describe" : Describe = wk1.InnerText
                    Case "Ref" : Ref = wk1.InnerText
                    Case "ModeOfDeformation"
                        Dim I As New DeformationModeBuilding
                        ReadDeformationModeBuildingXML(wk1.ChildNodes, I)
                        ModeOfDeformation.Add(I)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Shared, and takes the structure ByRef so the same helper serves any
        ''' DeformationModeBuilding. Each numeric value goes through WriteElementString as text.
        ''' </summary>
        Public Shared Sub WriteDeformationModeBuildingToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef D As DeformationModeBuilding)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("Mode", D.Mode)
            wn.WriteElementString("Describe", D.Describe)
            wn.WriteElementString("eCrit", D.eCrit)
            wn.WriteElementString("eMIN", D.eMIN)
            wn.WriteElementString("eMax", D.eMax)
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' D is ByRef because DeformationModeBuilding is a value type; if it were passed ByVal, the
        ''' values parsed here would be lost when the call returns. Any element that is not present
        ''' keeps the value D already had.
        ''' </summary>
        Public Shared Sub ReadDeformationModeBuildingXML(ByRef wn As Xml.XmlNodeList, ByRef D As DeformationModeBuilding)
            For Each wk1 As Xml.XmlNode In wn
                Select Case wk1.LocalName
                    Case "Mode" : D.Mode = CInt(wk1.InnerText)
                    Case "Describe" : D.Describe = wk1.InnerText
                    Case "eCrit" : D.eCrit = CDbl(wk1.InnerText)
                    Case "eMIN" : D.eMIN = CDbl(wk1.InnerText)
                    Case "eMax" : D.eMax = CDbl(wk1.InnerText)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Returns the smallest critical strain of the profile at MatCritIndex, or 0.003 when the
        ''' index is negative.
        ''' </summary>
        Public Shared Function Get_eCritical(ByRef C As List(Of CriticalCrackingStrainProfile), ByRef MatCritIndex As Integer) As Double
            Get_eCritical = 0.003
            If MatCritIndex >= 0 Then
                ' Limits the index to the last profile. Because the parameter is ByRef, the
                ' caller's variable is changed too. With the ten defaults, an index of 12 becomes
                ' 9, which gives 0.00025 from the SetFrom_9 profile. When the index is not
                ' negative, C must hold at least one profile.
                MatCritIndex = Math.Min(MatCritIndex, C.Count - 1)
                Get_eCritical = C(MatCritIndex).ReturnMinEcrit
            End If
        End Function
    End Class
End Module
