' Saves and restores concrete section data in two formats. PrestressParameters writes its
' prestress settings and strand layers as a text block with one value per line and reads them back
' in the same order. ConcreteSection holds section geometry, reinforcement, materials and
' capacities, and its constructor builds beam or column defaults from the project's concrete,
' rebar-steel and rebar tables. Each section is written as one XML element. An array of sections
' is written under a Number element that holds the upper bound, and it is read back by sizing the
' array from Number and then filling the slots in document order.
Imports System.Math
Imports System.Xml
Imports DeepEx.DeepDebug
Imports HelixPile.MOD_3D_Project

Partial Module MOD_ConcreteSections

    Partial Public Class PrestressParameters

        'If Type = completely Prestressed

        'P = PrestressForce(MyVER, CE) * Number of strands

        Public Overloads Function ToString(ByRef MyVER As Double, ByRef DIVS As String) As String
            ' The result is built one value per line, ending in vbCrLf, and FromString reads the
            ' values back by position, so the order written here must stay the same as the order
            ' read there.
            ToString = vbNullString
            ToString = ToString & CStr(PrestressType) + vbCrLf
            'If Type = completely Strained
            ToString = ToString & CStr(PrestressBarIndex) + vbCrLf
            ToString = ToString & CStr(PrestressBarLayout) + vbCrLf
            ToString = ToString & CStr(PrestressBar_cToOuter) + vbCrLf
            ToString = ToString & CStr(PrestressBar_D) + vbCrLf
            ToString = ToString & CStr(PrestressBar_B) + vbCrLf
            ToString = ToString & CStr(PrestressSet_NbarsX) + vbCrLf
            ToString = ToString & CStr(PrestressSet_NbarsY) + vbCrLf
            ToString = ToString & CStr(jackAtStressLimit) + vbCrLf
            ToString = ToString & CStr(jackPercentage) + vbCrLf
            ToString = ToString & CStr(ti) + vbCrLf
            ToString = ToString & CStr(td) + vbCrLf
            ToString = ToString & CStr(tf) + vbCrLf
            ToString = ToString & CStr(CE) + vbCrLf
            ToString = ToString & CStr(H) + vbCrLf
            ' The count is written as the upper bound, not as the number of strands: three strands
            ' write 2, and an empty list writes -1.
            Dim N As Integer = PrestressStrands.Count - 1
            ToString = ToString & CStr(N) + vbCrLf
            ' Each strand appends its own lines after the count, and MyVER and DIVS are passed on
            ' to it unchanged.
            For Each ps In PrestressStrands
                ToString = ToString + ps.ToString(MyVER, DIVS)
            Next
        End Function

        ''' <summary>
        ''' Values are taken from s starting at position n, in the order ToString writes them. n is
        ''' passed ByRef to every read and to each strand's FromString, so they all share one read
        ''' position.
        ''' </summary>
        Public Overloads Sub FromString(ByRef s As String, ByRef MyVER As Double, ByRef DIVS As String, ByRef n As Integer)

            Dim N1 As Integer
            Dim i As Integer

            ' The list is cleared first so that reading into an existing object replaces its
            ' strands instead of adding to them.
            PrestressStrands.Clear()

            PrestressType = GetTextToCharNew(s, n, ControlChars.Cr)

            PrestressBarIndex = GetTextToCharNew(s, n, ControlChars.Cr)
            PrestressBarLayout = GetTextToCharNew(s, n, ControlChars.Cr)
            PrestressBar_cToOuter = GetTextToCharNew(s, n, ControlChars.Cr)
            PrestressBar_D = GetTextToCharNew(s, n, ControlChars.Cr)
            PrestressBar_B = GetTextToCharNew(s, n, ControlChars.Cr)
            PrestressSet_NbarsX = GetTextToCharNew(s, n, ControlChars.Cr)
            PrestressSet_NbarsY = GetTextToCharNew(s, n, ControlChars.Cr)

            ' PrestressMatType is not part of the text. It is rebuilt from the bar index just
            ' read, so this line has to come after PrestressBarIndex is set.
            PrestressMatType = ReturnPrestressMatOnBarIndex(PrestressBarIndex)

            ' ToString wrote this Boolean with CStr as True or False, and CBool turns that text
            ' back into a Boolean. The other fields take the string by implicit conversion.
            jackAtStressLimit = CBool(GetTextToCharNew(s, n, ControlChars.Cr))
            jackPercentage = GetTextToCharNew(s, n, ControlChars.Cr)
            ti = GetTextToCharNew(s, n, ControlChars.Cr)
            td = GetTextToCharNew(s, n, ControlChars.Cr)
            tf = GetTextToCharNew(s, n, ControlChars.Cr)
            CE = GetTextToCharNew(s, n, ControlChars.Cr)
            H = GetTextToCharNew(s, n, ControlChars.Cr)

            ' N1 is the upper bound written by ToString, not a count.
            N1 = GetTextToCharNew(s, n, ControlChars.Cr)

            ' A written value of -1 skips the loop and leaves the list empty. Otherwise 0 To N1
            ' reads N1 + 1 layers, for example 3 layers when N1 is 2.
            If N1 >= 0 Then
                For i = 0 To N1
                    Dim PS = New ReinforcementLayer
                    ' The strand reads its own lines at the shared position n, after the last
                    ' prestress field.
                    PS.FromString(s, n, MyVER, DIVS)
                    PrestressStrands.Add(PS)
                Next
            End If

        End Sub

    End Class

    Partial Public Class ConcreteSection

        Public Name As String
        Public Section As String 'section code name AxB
        ''' <summary>
        ''' These codes match the Section_Type_ constants below.
        ''' </summary>
        Public Type As Integer ' 0 = RECT, 1 = T-BEAM, 2 = INV-T-BEAM, 3 = GBEAM, 4 = Circular
        Public IsBeam As Boolean
        Public IsColumn As Boolean
        Public Section_close_to_edge As Boolean
        Public Section_At_top_of_column As Boolean
        ''' <summary>
        ''' These two values are the modes that ClearanceType can hold, and new sections start in
        ''' Clearance_Center.
        ''' </summary>
        Public Const Clearance_Center As Integer = 0
        Public Const Clearance_ShearReinf As Integer = 1
        Public ClearanceType As Integer = Clearance_Center
        Public MyColor As Color

        Public E As Double
        Public Ixx As Double
        Public Iyy As Double
        Public A As Double
        Public Tf As Double 'Flange thickness
        Public Tw As Double 'Web width Or circular diameter
        Public Bf As Double 'Base flange width (only For T)
        Public Dinside As Double 'Dimension inside stirrups
        Public H As Double 'Total Height

        Public RStop As ReinforcementSet()
        Public RSbot As ReinforcementSet()

        Public RSleft As ReinforcementSet()
        Public RSright As ReinforcementSet()

        Public NbarsColumnRequired As Integer

        Public N_stirrup_legs As Double
        Public Theta As Double 'Panel angle
        Public Alpha As Double 'Stirrups Angle
        Public Position As Integer 'Represents the Position of the reinforcement in the section (all the same).
        Public reinf_pos As Integer 'Represents the Position of the reinforcement in the section (best fitting).
        Public ReinforcementIsDefined As Boolean 'Represents the section has defined reinforcements

        Public UseMultipleLayers As Boolean
        Public nLtop As Integer
        Public nLbot As Integer

        Public W As Double
        Public Fc As Double
        Public Fcd As Double
        Public Fy As Double
        Public Fyd As Double
        Public Fall As Double
        Public Fmax As Double
        Public Mmax As Double

        Public omega As Double

        Public Rv As Rebar
        Public Sv As Double
        Public Sh As Double
        Public Sv_crit As Double
        Public Sh_crit As Double
        Public IsSpiral As Boolean
        Public Shear_Spacing As Double
        Public Shear_Spacing_Critical As Double

        Public ConcMatIndex As Integer
        Public RebarMatIndex As Integer
        Public TimberMatIndex As Integer

        '############## Moment - Normal capacity curves
        Public Menv() As Double 'counterclockwise
        Public Nenv() As Double 'counterclockwise

        Public VcapX As Double
        Public VcapY As Double
        Public TreatAsSlab As Boolean

        Public UseUserRebars As Boolean
        Public UserRebars As New List(Of ReinforcementLayer)

        Public Tsection_DefineSideBars As Boolean
        Public Tsection_RBside As Rebar
        Public Tsection_RBspace As Double
        Public Tsection_HasInnerFlangeReinf As Boolean
        Public Tsection_InnerFlange As New ReinforcementLayer
        Public Tsection_UseWeb2ndLayer As Boolean
        Public Tsection_Web2ndLayer As New ReinforcementLayer

        Public HasSteelBeams As Boolean
        Public SteelBMS As New List(Of PositionedSteelBeam)
        Public SteelSecHasConc As Boolean

        Public UseGFRP As Boolean
        Public GFRPmatIndex As Integer

        ''' <summary>
        ''' These codes are the values stored in Type.
        ''' </summary>
        Public Const Section_Type_Rectangular = 0
        Public Const Section_Type_T_beam = 1
        Public Const Section_Type_Reversed_T_beam = 2
        Public Const Section_Type_G_beam = 3
        Public Const Section_Type_Circular = 4
        Public Const Section_Type_Custom = 5
        Public Const Section_Type_Reversed_G_beam = 6
        Public Const Section_Type_CircularHollow = 7
        Public Const Section_Type_Octagon = 8
        Public Const Section_Type_Steel = 9
        Public Const Section_Type_SprayInRectangular = 11

        Public PRS As New PrestressParameters

        ''' <summary>
        ''' These codes give the meaning of PRS.PrestressType, which this class reads back through
        ''' its PrestressType function.
        ''' </summary>
        Public Const PrestressType_NonPrestressed As Integer = 0
        Public Const PrestressType_PrestressedOnly As Integer = 1
        Public Const PrestressType_Mixed As Integer = 2

        ''' <summary>
        ''' These codes give the meaning of PRS.PrestressBarLayout.
        ''' </summary>
        Public Const PrestressBarLayout_Circular As Integer = 0
        Public Const PrestressBarLayout_Square As Integer = 1
        Public Const PrestressBarLayout_Rectangular As Integer = 2
        Public Const PrestressBarLayout_User As Integer = 3

        Public IsDrilledPile As Boolean
        Public UseSingleLayer As Boolean = False

        Public UseFiberReinforcement As Boolean = False
        Public fiberReinfPercent As Double = 0.1
        Public Fe3 As Double = 0.0

        ''' <summary>
        ''' A ChildClass_Type of 0 gives a beam with 2 stirrup legs and a flange. Any other value
        ''' gives a column with 4 legs and no flange. Both start with Type 0 (rectangular) and with
        ''' one reinforcement set on each side.
        ''' </summary>
        Public Sub New(Optional ByRef ChildClass_Type As Integer = 0)

            Name = "Concrete Section"

            If ChildClass_Type = 0 Then
                'BEAM (default)
                Type = 0
                IsBeam = True
                IsColumn = False
                E = 0
                Ixx = 0
                Iyy = 0
                Tf = 20
                Tw = 25
                Bf = 100
                H = 65
                H = 60
                ' A is the gross rectangle Tw × H. With the final H of 60 this gives 25 × 60 =
                ' 1500 for the beam.
                A = Tw * H
                N_stirrup_legs = 2
            Else
                'COLUMN (default)
                Type = 0
                IsBeam = False
                IsColumn = True
                E = 0
                Ixx = 0
                Iyy = 0
                Tf = 0
                Tw = 60
                Bf = 0
                H = 65
                H = 60
                ' For the column the same product gives 60 × 60 = 3600.
                A = Tw * H
                N_stirrup_legs = 4
            End If
            omega = 0

            'Create RStop and RSbot
            ReDim RStop(0)
            ReDim RSbot(0)
            ReDim RSleft(0)
            ReDim RSright(0)
            ' Each side array has a single set, so RStop, RSbot, RSleft and RSright are never
            ' Nothing after construction, and the XML writer always finds an array to write.
            RStop(0) = New ReinforcementSet()
            RSbot(0) = New ReinforcementSet()
            RSleft(0) = New ReinforcementSet()
            RSright(0) = New ReinforcementSet()

            ' C of every side set starts at 5.
            RStop(0).C = 5
            RSbot(0).C = 5
            RSleft(0).C = 5
            RSright(0).C = 5

            Shear_Spacing = 0
            Shear_Spacing_Critical = 0

            ' R of every side set, and also Rv below, is set to the first entry of
            ' MOD_3D_Project.Rebars, so that table must hold at least one rebar before any section
            ' is built.
            RStop(0).R = MOD_3D_Project.Rebars(0)
            RSbot(0).R = MOD_3D_Project.Rebars(0)
            RSleft(0).R = MOD_3D_Project.Rebars(0)
            RSright(0).R = MOD_3D_Project.Rebars(0)

            Theta = 21.8
            Alpha = 90
            Position = 0
            reinf_pos = 0
            ReinforcementIsDefined = False

            UseMultipleLayers = False
            nLtop = 0
            nLbot = 0

            W = 0
            ' ConcMatIndex and RebarMatIndex still hold their default of 0 at this point, so Fc
            ' and Fy come from the first concrete entry and from the first Ft value of the first
            ' rebar-steel entry.
            Fc = MOD_3D_Project.Concrete(ConcMatIndex).Fc
            Fcd = 0
            Fy = MOD_3D_Project.RebarSteel(RebarMatIndex).Ft(0)
            Fyd = 0
            Fall = 0
            Fmax = 0
            Mmax = 0
            Rv = MOD_3D_Project.Rebars(0)
            Sv = 0
            Sh = 0
            Sv_crit = 0
            Sh_crit = 0
            IsSpiral = False

            ConcMatIndex = 0
            RebarMatIndex = 0

            TreatAsSlab = False

        End Sub

        ''' <summary>
        ''' This only forwards the value from PRS. The prestress material index is kept in PRS
        ''' alone, not in this class.
        ''' </summary>
        Public Function PrestressMatIndex() As Integer
            PrestressMatIndex = PRS.PrestressMatIndex
        End Function

        ''' <summary>
        ''' This also forwards from PRS, so changing the prestress type means changing
        ''' PRS.PrestressType.
        ''' </summary>
        Public Function PrestressType() As Integer
            PrestressType = PRS.PrestressType
        End Function

        ''' <summary>
        ''' The array is written as a GENNAME element with the attribute id="array". Inside it come
        ''' a Number element and then one Concrete_Section element for each slot, in index order.
        ''' </summary>
        Public Shared Sub WriteArrayToXML(ByRef x As XmlWriter, ByRef C() As ConcreteSection, ByRef GENNAME As String)
            x.WriteStartElement(GENNAME)
            x.WriteAttributeString("id", "array")
            Dim N As Integer = -1
            If Not C Is Nothing Then
                N = C.GetUpperBound(0)
            End If
            ' Number holds the upper bound, so four sections write 3. A Nothing array writes -1
            ' and no section elements, and ReadArrayXML turns that back into Nothing.
            x.WriteElementString("Number", CStr(N))
            If N >= 0 Then
                For i = 0 To N
                    ' Empty slots are filled, in the caller's array itself, with a default beam
                    ' section before writing, so every index up to Number gets an element.
                    If C(i) Is Nothing Then C(i) = New ConcreteSection(0)
                    ' The loop index becomes the id attribute after conversion to String.
                    C(i).WriteConcreteSectionToXML(x, i, "Concrete_Section")
                Next
            End If
            x.WriteEndElement()
        End Sub

        ''' <summary>
        ''' The section's fields are written as child elements in a fixed order, using CStr. Numbers
        ''' and Booleans therefore follow the current culture's formatting, with Booleans appearing
        ''' as True or False.
        ''' </summary>
        Public Sub WriteConcreteSectionToXML(ByRef x As XmlWriter, ByRef id As String, Optional ByRef GENNAME As String = "Concrete_Section")
            x.WriteStartElement(GENNAME)
            x.WriteAttributeString("id", id)
            x.WriteElementString("Name", Name)
            x.WriteElementString("Section", Section)
            x.WriteElementString("Type", CStr(Type))
            x.WriteElementString("Is_Beam", CStr(IsBeam))
            x.WriteElementString("Is_Column", CStr(IsColumn))
            x.WriteElementString("Section_close_to_edge", CStr(Section_close_to_edge))
            x.WriteElementString("Section_At_top_of_column", CStr(Section_At_top_of_column))
            ' The color is stored as its ARGB integer.
            x.WriteElementString("MyColor", CStr(MyColor.ToArgb))
            x.WriteElementString("ClearanceType", CStr(ClearanceType))
            x.WriteElementString("E", CStr(E))
            x.WriteElementString("Ixx", CStr(Ixx))
            x.WriteElementString("Iyy", CStr(Iyy))
            x.WriteElementString("A", CStr(A))
            x.WriteElementString("Tf", CStr(Tf))
            x.WriteElementString("Tw", CStr(Tw))
            x.WriteElementString("Bf", CStr(Bf))
            x.WriteElementString("Dinside", CStr(Dinside))
            x.WriteElementString("H", CStr(H))
            ' Each of the four side arrays is written as its own named element with the id
            ' "array".
            WriteReinforcementSetsToXML(x, "RStop", "array", RStop)
            WriteReinforcementSetsToXML(x, "RSbot", "array", RSbot)
            WriteReinforcementSetsToXML(x, "RSleft", "array", RSleft)
            WriteReinforcementSetsToXML(x, "RSright", "array", RSright)
            x.WriteElementString("NbarsColumnRequired", CStr(NbarsColumnRequired))
            x.WriteElementString("N_stirrup_legs", CStr(N_stirrup_legs))
            x.WriteElementString("Theta", CStr(Theta))
            x.WriteElementString("Alpha", CStr(Alpha))
            x.WriteElementString("Position", CStr(Position))
            x.WriteElementString("reinf_pos", CStr(reinf_pos))
            x.WriteElementString("ReinforcementIsDefined", CStr(ReinforcementIsDefined))
            x.WriteElementString("UseMultipleLayers", CStr(UseMultipleLayers))
            x.WriteElementString("nLtop", CStr(nLtop))
            x.WriteElementString("nLbot", CStr(nLbot))
            x.WriteElementString("W", CStr(W))
            x.WriteElementString("Fc", CStr(Fc))
            x.WriteElementString("Fcd", CStr(Fcd))
            x.WriteElementString("Fy", CStr(Fy))
            x.WriteElementString("Fyd", CStr(Fyd))
            x.WriteElementString("Fall", CStr(Fall))
            x.WriteElementString("Fmax", CStr(Fmax))
            x.WriteElementString("Mmax", CStr(Mmax))
            x.WriteElementString("omega", CStr(omega))
            ' The shear rebar Rv is written under the name "shear" and the tag "Rv".
            WriteRebarToXML(x, "shear", Rv, "Rv")
            x.WriteElementString("Sv", CStr(Sv))
            x.WriteElementString("Sh", CStr(Sh))
            x.WriteElementString("Sv_crit", CStr(Sv_crit))
            x.WriteElementString("Sh_crit", CStr(Sh_crit))
            x.WriteElementString("IsSpiral", CStr(IsSpiral))
            x.WriteElementString("Shear_Spacing", CStr(Shear_Spacing))
            x.WriteElementString("Shear_Spacing_Critical", CStr(Shear_Spacing_Critical))
            x.WriteElementString("ConcMatIndex", CStr(ConcMatIndex))
            x.WriteElementString("RebarMatIndex", CStr(RebarMatIndex))
            x.WriteElementString("TimberMatIndex", CStr(TimberMatIndex))
            x.WriteElementString("TreatAsSlab", CStr(TreatAsSlab))
            x.WriteElementString("UseUserRebars", CStr(UseUserRebars))
            ' User layers are wrapped in one UserRebars element with the attribute ID="list", and
            ' each layer is numbered from 0 in list order.
            x.WriteStartElement("UserRebars")
            x.WriteAttributeString("ID", "list")
            ' n starts at -1 and is incremented before each write, so the first layer gets index
            ' 0.
            Dim n = -1
            For Each ps In UserRebars
                n += 1
                WriteReinforcementLayerToXML(x, n, ps, "ReinforcementLayer")
            Next
            x.WriteEndElement() 'UserRebars
            x.WriteElementString("Tsection_DefineSideBars", CStr(Tsection_DefineSideBars))
            WriteRebarToXML(x, "Tsection_RBside", Tsection_RBside, "Rebar_steel")
            x.WriteElementString("Tsection_RBspace", CStr(Tsection_RBspace))
            x.WriteElementString("Tsection_HasInnerFlangeReinf", CStr(Tsection_HasInnerFlangeReinf))
            ' Both T-section layers are always written, whether or not their Has or Use flags are
            ' set.
            WriteReinforcementLayerToXML(x, "obj", Tsection_InnerFlange, "Tsection_InnerFlange")
            x.WriteElementString("Tsection_UseWeb2ndLayer", CStr(Tsection_UseWeb2ndLayer))
            WriteReinforcementLayerToXML(x, "obj", Tsection_Web2ndLayer, "Tsection_Web2ndLayer")
            x.WriteElementString("HasSteelBeams", CStr(HasSteelBeams))
            ' Only the count of steel beams is written here. The beams themselves follow the
            ' prestress block further down.
            x.WriteElementString("NoSteelBeams", CStr(SteelBMS.Count))
            x.WriteElementString("SteelSecHasConc", CStr(SteelSecHasConc))
            x.WriteElementString("UseGFRP", CStr(UseGFRP))
            x.WriteElementString("GFRPmatIndex", CStr(GFRPmatIndex))
            ' The prestress parameters are written at this point as a nested block that PRS writes
            ' itself.
            PRS.WriteXML(x, "ALL")

            If SteelBMS.Count > 0 Then
                For i = 0 To SteelBMS.Count - 1
                    ' Each positioned steel beam is written with its list index, after the
                    ' prestress block.
                    WritePositionedSteelBeamToXML(SteelBMS(i), x, i)
                Next
            End If
            ' These last fields come after the steel beams, inside the same Concrete_Section
            ' element.
            x.WriteElementString("UseSingleLayer", CStr(UseSingleLayer))

            x.WriteElementString("UseFiberReinforcement", CStr(UseFiberReinforcement))
            x.WriteElementString("fiberReinfPercent", CStr(fiberReinfPercent))

            x.WriteElementString("Fe3", CStr(Fe3))

            x.WriteEndElement() 'Concrete_Section
        End Sub

        ''' <summary>
        ''' wn holds the child nodes of one array element. Nodes with other names are ignored.
        ''' </summary>
        Public Shared Sub ReadArrayXML(ByRef wn As XmlNodeList, ByRef C() As ConcreteSection)
            Dim N As Integer = -1
            ' C is reset first, so a list with no Number element, or with a negative Number,
            ' leaves C as Nothing.
            C = Nothing
            For Each xNod As XmlNode In wn
                Dim NC As Integer
                Select Case xNod.LocalName
                    Case "Number"
                        NC = CInt(xNod.InnerText)
                        If NC >= 0 Then
                            ' The array is sized from the upper bound, so a Number of 3 gives four
                            ' slots. ReDim without Preserve discards any earlier contents.
                            ReDim C(NC)
                        Else
                            ' A negative Number leaves C as Nothing and moves on to the next node.
                            Continue For
                        End If
                    Case "Concrete_Section"
                        ' Sections fill consecutive slots in document order. Number must come
                        ' before them, and there can be at most Number + 1 of them, because each
                        ' one takes the next slot of the array sized above.
                        N += 1
                        C(N) = New ConcreteSection(0)
                        ' Each slot starts as a default beam section and then reads its own
                        ' element. Any field the reader does not set keeps the constructor's beam
                        ' defaults.
                        C(N).ReadConcreteSectionXML(xNod, 20)
                End Select
            Next
        End Sub

    End Class


End Module
