''' <summary>
''' Models a concrete lining section whose concrete layer of thickness Wc can carry two mesh layers,
''' a lattice beam or a steel rib, an optional sprayed layer of thickness Ws and fiber reinforcement
''' settings. The constructors fill unit-dependent defaults and then derive Styp and the equivalent
''' properties (Eeq, Aeq, Ieq, heq, Weq), where steel is smeared over its spacing and scaled by the
''' steel-to-concrete modulus ratio. In the spacing, height, area, weight and inertia calculations
''' the lattice beam is checked before the rib. getconcreteSection turns the lining into a
''' rectangular ConcreteSection for design, draw2DSection renders it, and the XML and unit methods
''' recompute derived values after changing the stored fields.
''' </summary>
Friend Class reinforcedConcreteLining
    Inherits LiningSection
    ''' <summary>
    ''' Index into the project concrete array; supplies E for the modulus ratio and g for the
    ''' weight.
    ''' </summary>
    Public concId As Integer
    ''' <summary>
    ''' Concrete thickness; it is the section height and the h in the Wc^3/12 inertia term.
    ''' </summary>
    Public Wc As Double
    ''' <summary>
    ''' Height of the drawn strip; calculateStyp recomputes it from Wc or the steel spacing.
    ''' </summary>
    Public Styp As Double
    ''' <summary>
    ''' Passed to the design section as its rebar material index.
    ''' </summary>
    Public steelrebarId As Integer
    Public conventional2layer As Boolean = True
    ''' <summary>
    ''' In getconcreteSection, entry 0 becomes the top bars and entry 1 the bottom bars, and this
    ''' happens only when the list holds exactly two entries.
    ''' </summary>
    Friend WireMesh As New List(Of ReinforcementSet)
    Public steellatticeid As Integer
    Public hasLatticebeam As Boolean = False
    Public LatticeBeam As New liningLatticeBeam
    ''' <summary>
    ''' Index into the steel array for the rib; CalculateA, CalculateAConv and CalculateW replace -1
    ''' with 0 and store that back.
    ''' </summary>
    Public steelribid As Integer
    Public hasrib As Boolean = False
    Public rib As PositionedSteelBeam
    ''' <summary>
    ''' Rib spacing; the rib area and inertia are divided by it to give values per unit width.
    ''' </summary>
    Public Srib As Double
    Public HasSprayin As Boolean
    ''' <summary>
    ''' Sprayed layer thickness; CalculateH takes the larger of this and Wc when HasSprayin is set.
    ''' </summary>
    Public Ws As Double
    ''' <summary>
    ''' Scaled by ModifyUnits and persisted, but not used by the calculations here.
    ''' </summary>
    Public Ls As Double
    '''<summary>
    '''define if the shotrete is reinforced with fibers.
    '''</summary>
    Public UseFiberReinforcement As Boolean = False
    ''' <summary>
    ''' Both are handed unchanged to the design section by getconcreteSection.
    ''' </summary>
    Public fiberReinfPercent As Double = 0.1
    Public Fe3 As Double = 0
    ''' <summary>
    ''' Builds a section with default geometry. Non-imperial projects scale the default lengths by
    ''' ConvLD, while imperial projects use fixed values. The rib and lattice data are loaded even
    ''' though both flags start False, so either one can be switched on later with a shape already
    ''' in place.
    ''' </summary>
    Friend Sub New(name As String)
        Me.type = liningSectionType.reinforcedConcreteLining
        Me.name = name
        If Project3D.GeneralInfo.UnitSystem <> units.imperial Then
            Wc = ft_m * Project3D.GeneralInfo.ConvLD
            Ws = 0.381 * Project3D.GeneralInfo.ConvLD
            hasrib = False
            hasLatticebeam = False
            HasSprayin = False
            WireMesh.Clear()
            Dim WM1 As New ReinforcementSet
            WM1.Space = ft_m * Project3D.GeneralInfo.ConvLD
            WM1.R = RebarFrom(Rebars, "#5")
            WM1.C = 0.03048 * Project3D.GeneralInfo.ConvLD
            WireMesh.Add(WM1)
            Dim WM2 As New ReinforcementSet
            WM2.Space = ft_m * Project3D.GeneralInfo.ConvLD
            WM2.R = RebarFrom(Rebars, "#5")
            WM2.C = 0.24 * Project3D.GeneralInfo.ConvLD
            WireMesh.Add(WM2)
            ' Fills rib.BM from the metric steel member database. A rotation of 90 is stored with
            ' it, and getconcreteSection undoes that rotation.
            GetSteelBeamFromDataBaseNew("HE 120B", rib.BM, ReadMetricSteelMemberDatabase, Project3D.GeneralInfo.UnitSystem, True)
            rib.BM.Type = SectionType.solidCustom
            Srib = 100
            rib.x = 5
            rib.BM.Rotation = 90
            LatticeBeam.name = "CP90#6#10"
            LatticeBeam.S = 100
            LatticeBeam.yc = 5
            ' Loads the section data for the named lattice beam into LatticeBeam.
            LatticeBeam.loadDataLatticeInSection(LatticeBeam.name, 0)
        Else
            Wc = 12
            Ws = 15
            hasrib = False
            hasLatticebeam = False
            HasSprayin = False
            WireMesh.Clear()
            Dim WM1 As New ReinforcementSet
            WM1.Space = 12
            WM1.R = RebarFrom(Rebars, "#5")
            WM1.C = 0.1 * Project3D.GeneralInfo.ConvLD
            WireMesh.Add(WM1)
            Dim WM2 As New ReinforcementSet
            WM2.Space = 12
            WM2.R = RebarFrom(Rebars, "#5")
            WM2.C = 0.8 * Project3D.GeneralInfo.ConvLD
            WireMesh.Add(WM2)
            GetSteelBeamFromDataBaseNew("HP8x36", rib.BM, ReadMetricSteelMemberDatabase, Project3D.GeneralInfo.UnitSystem, True)
            rib.BM.Type = SectionType.solidCustom
            Srib = 36
            rib.x = 2
            rib.BM.Rotation = 90
            LatticeBeam.name = "CP90#6#10"
            LatticeBeam.S = 36
            LatticeBeam.yc = 2
            LatticeBeam.loadDataLatticeInSection(LatticeBeam.name, 0)
        End If
        ' With both steel flags False, Styp becomes 8*Wc; for example, Wc=12 gives Styp=96.
        ' Properties are computed last, after every field they read has been set.
        calculateStyp()
        Me.CalculatePropertieS()
    End Sub
    ''' <summary>
    ''' Initializes the new instanse of reinforcedConcreteLining class
    ''' </summary>
    Friend Sub New()
        Me.type = liningSectionType.reinforcedConcreteLining
        Me.name = name
        If Project3D.GeneralInfo.UnitSystem = units.MetricKNm Then
            Name = "ConSection Wc=30cm #5/10cm"
            Wc = 20
            Ws = 30
            hasrib = False
            hasLatticebeam = False
            HasSprayin = False
            WireMesh.Clear()
            Dim WM1 As New ReinforcementSet
            WM1.Space = 12
            WM1.R = RebarFrom(Rebars, "#5")
            WM1.C = 0.1 * Project3D.GeneralInfo.ConvLD
            WireMesh.Add(WM1)
            Dim WM2 As New ReinforcementSet
            WM2.Space = 12
            WM2.R = RebarFrom(Rebars, "#5")
            WM2.C = 0.8 * Project3D.GeneralInfo.ConvLD
            WireMesh.Add(WM2)
            GetSteelBeamFromDataBaseNew("HE 120B", rib.BM, ReadMetricSteelMemberDatabase, Project3D.GeneralInfo.UnitSystem, True)
            rib.BM.Type = SectionType.solidCustom
            Srib = 100
            rib.x = 5
            rib.BM.Rotation = 90
            LatticeBeam.name = "CP90#6#10"
            LatticeBeam.S = 100
            LatticeBeam.yc = 5
            LatticeBeam.loadDataLatticeInSection(LatticeBeam.name, 0)
        Else
            Name = "ConSection Wc=12',2x #5/36'"
            Wc = 12
            Ws = 15
            hasrib = False
            hasLatticebeam = False
            HasSprayin = False
            WireMesh.Clear()
            Dim WM1 As New ReinforcementSet
            WM1.Space = 12
            WM1.R = RebarFrom(Rebars, "#5")
            WM1.C = 0.1 * Project3D.GeneralInfo.ConvLD
            WireMesh.Add(WM1)
            Dim WM2 As New ReinforcementSet
            WM2.Space = 12
            WM2.R = RebarFrom(Rebars, "#5")
            WM2.C = 0.8 * Project3D.GeneralInfo.ConvLD
            WireMesh.Add(WM2)
            GetSteelBeamFromDataBaseNew("HP8x36", rib.BM, ReadMetricSteelMemberDatabase, Project3D.GeneralInfo.UnitSystem, True)
            rib.BM.Type = SectionType.solidCustom
            Srib = 36
            rib.x = 2
            rib.BM.Rotation = 90
            LatticeBeam.name = "CP90#6#10"
            LatticeBeam.S = 36
            LatticeBeam.yc = 2
            LatticeBeam.loadDataLatticeInSection(LatticeBeam.name, 0)
        End If
        calculateStyp()
        Me.CalculatePropertieS()
    End Sub

    ''' <summary>
    ''' Sets the drawn height to three steel spacings when there is steel, so the three beams drawn
    ''' at -S, 0 and S fit inside it. Without steel it is eight concrete thicknesses. For example,
    ''' LatticeBeam.S=36 gives 108, and Wc=12 with no steel gives 96.
    ''' </summary>
    Public Sub calculateStyp()
        Styp = 8 * Wc
        If hasLatticebeam = True Then
            Styp = 3 * LatticeBeam.S
        ElseIf hasrib = True Then
            Styp = 3 * Srib
        End If
    End Sub

    ''' <summary>
    ''' Returns the width of the design strip: the lattice spacing, otherwise the rib spacing,
    ''' otherwise four thicknesses. For example, Wc=12 with no steel gives 48.
    ''' </summary>
    Public Function calculateSdesign()
        If hasLatticebeam = True Then
            Return LatticeBeam.S
        ElseIf hasrib = True Then
            Return Srib
        Else
            Return 4 * Wc
        End If
    End Function

    ''' <summary>
    ''' Starts from the parameterless constructor's defaults and overwrites each stored field. Mesh
    ''' entries, the lattice beam and the rib are duplicated through their own copy methods, so the
    ''' copy does not share them with this instance.
    ''' </summary>
    Public Overrides Function copyme() As Object
        Dim cp As New reinforcedConcreteLining
        cp.name = name
        cp.concId = Me.concId
        cp.Wc = Me.Wc
        cp.Styp = Me.Styp
        cp.conventional2layer = Me.conventional2layer
        cp.WireMesh.Clear()
        For io As Integer = 0 To Me.WireMesh.Count - 1
            cp.WireMesh.Add(WireMesh.Item(io).clone)
        Next
        cp.steelrebarId = Me.steelrebarId
        cp.hasLatticebeam = Me.hasLatticebeam
        cp.LatticeBeam = LatticeBeam.copyme
        cp.steellatticeid = Me.steellatticeid
        cp.hasrib = Me.hasrib
        cp.rib = InterfaceAdditionalFunctions.copyPositionedSteelBeam(Me.rib)
        cp.Srib = Me.Srib
        cp.steelribid = Me.steelribid
        cp.HasSprayin = Me.HasSprayin
        cp.Ws = Me.Ws
        cp.Ls = Me.Ls
        cp.Fe3 = Me.Fe3
        cp.UseFiberReinforcement = Me.UseFiberReinforcement
        cp.fiberReinfPercent = Me.fiberReinfPercent
        Return cp
    End Function

    ''' <summary>
    ''' Returns the live list, so changes made by the caller affect this section.
    ''' </summary>
    Public Function getWireMesh()
        Return WireMesh
    End Function

    ''' <summary>
    ''' Replaces the whole mesh list. Because the argument is typed Object, the assignment is
    ''' converted at run time and throws if the object is not a List(Of ReinforcementSet).
    ''' </summary>
    Public Sub addReinrforcement(ByRef wireReinforcment As Object)
        WireMesh = wireReinforcment
    End Sub

    ''' <summary>
    ''' Stores the fiber settings only; the equivalent properties are not recomputed here.
    ''' </summary>
    Public Sub setFiberOpts(ByRef fe31 As Double, ByRef useFB As Boolean, ByRef fbPercent As Double)
        Fe3 = fe31
        UseFiberReinforcement = useFB
        fiberReinfPercent = fbPercent
    End Sub
    ''' <summary>
    ''' Write object data to xml data
    ''' </summary>
    ''' <param name="v">The xml code</param>
    ''' <param name="ID">The an optional identifier value as string</param>
    Public Overrides Sub WriteToXML(ByRef v As Xml.XmlWriter, ByRef ID As String)
        v.WriteStartElement("reinforcedConcreteLining")
        v.WriteAttributeString("ID", ID)
        v.WriteElementString("Name", name)
        v.WriteElementString("concId", concId)
        v.WriteElementString("Wc", Wc)
        v.WriteElementString("Styp", Styp)
        v.WriteElementString("steelrebarId", Me.steelrebarId)
        v.WriteElementString("conventional2layer", Me.conventional2layer)
        ' The mesh is copied into an array because the set writer takes an array. With an empty
        ' list the bound is -1, which gives an empty array.
        Dim ReinforcementsetsArray(WireMesh.Count - 1) As ReinforcementSet
        For io As Integer = 0 To WireMesh.Count - 1
            ReinforcementsetsArray(io) = WireMesh.Item(io).clone
        Next
        WriteReinforcementSetsToXML(v, "reinMesh", "array", ReinforcementsetsArray)
        v.WriteElementString("steellatticeid", steellatticeid)
        v.WriteElementString("hasLatticebeam", hasLatticebeam)
        v.WriteElementString("steelribid", steelribid)
        v.WriteElementString("hasrib", hasrib)
        v.WriteElementString("Srib", Srib)
        ' Writes the rib as a "PositionedSteelBeam" element, which is the name ReadFromXML
        ' dispatches on.
        WritePositionedSteelBeamToXML(rib, v, 0)
        v.WriteElementString("HasSprayin", HasSprayin)
        v.WriteElementString("Ws", Ws)
        v.WriteElementString("Ls", Ls)
        v.WriteElementString("UseFiberReinforcement", UseFiberReinforcement)
        v.WriteElementString("fiberReinfPercent", fiberReinfPercent)
        v.WriteElementString("Fe3", Fe3)
        v.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Read object parameters from xml data
    ''' </summary>
    ''' <param name="xl">The readed xmlNode that contains the data</param>
    Public Sub ReadFromXML(ByRef xl As Xml.XmlNodeList)
        For Each x1 As Xml.XmlNode In xl
            Select Case x1.LocalName
                Case Is = "Name"
                    Name = x1.InnerText
                Case Is = "concId"
                    concId = x1.InnerText
                Case Is = "Wc"
                    Wc = x1.InnerText
                Case Is = "Styp"
                    Styp = x1.InnerText
                Case Is = "steelrebarId"
                    steelrebarId = x1.InnerText
                Case Is = "conventional2layer"
                    conventional2layer = x1.InnerText
                Case Is = "reinMesh"
                    ' A two-slot array is handed to the set reader, and the mesh list is then
                    ' rebuilt from every slot up to the array's upper bound.
                    Dim reinMeshes(1) As ReinforcementSet
                    ReadReinforcementSetsFromXML(x1.ChildNodes, reinMeshes)
                    WireMesh.Clear()
                    For meshIndex = 0 To reinMeshes.GetUpperBound(0)
                        WireMesh.Add(reinMeshes(meshIndex))
                    Next
                Case Is = "steellatticeid"
                    steellatticeid = x1.InnerText
                Case Is = "hasLatticebeam"
                    hasLatticebeam = x1.InnerText
                Case Is = "steelribid"
                    steelribid = x1.InnerText
                Case Is = "hasrib"
                    hasrib = x1.InnerText
                Case Is = "Srib"
                    Srib = x1.InnerText
                Case Is = "PositionedSteelBeam"
                    Dim steelBM As New PositionedSteelBeam
                    ReadPositionedSteelBeamToXML(steelBM, x1)
                    rib = steelBM
                Case Is = "HasSprayin"
                    HasSprayin = x1.InnerText
                Case Is = "Ws"
                    Ws = x1.InnerText
                Case Is = "Ls"
                    Ls = x1.InnerText
                Case Is = "UseFiberReinforcement"
                    UseFiberReinforcement = x1.InnerText
                Case Is = "fiberReinfPercent"
                    fiberReinfPercent = x1.InnerText
                Case Is = "Fe3"
                    Fe3 = x1.InnerText
            End Select
        Next
        ' Derived values are recomputed only after every element is read, because Styp and the
        ' properties depend on flags that can arrive in any order.
        calculateStyp()
        Me.CalculatePropertieS()
    End Sub
    ''' <summary>
    ''' Writes the position, the IsInternal flag and the beam section. ReadPositionedSteelBeamToXML
    ''' looks for a "SteelBeamSection" child to restore the beam.
    ''' </summary>
    Public Sub WritePositionedSteelBeamToXML(ByRef SBM As PositionedSteelBeam, ByRef x As Xml.XmlWriter, ByRef id As String)
        x.WriteStartElement("PositionedSteelBeam")
        x.WriteAttributeString("id", id)
        x.WriteElementString("x", SBM.x)
        x.WriteElementString("y", SBM.y)
        x.WriteElementString("IsInternal", SBM.IsInternal)
        WriteSteelBeamToXML(SBM.BM, x, "SteelBeam", "SteelBeamSection")
        x.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Fills the passed beam from the matching child elements and leaves fields without an element
    ''' untouched.
    ''' </summary>
    Public Sub ReadPositionedSteelBeamToXML(ByRef SBM As PositionedSteelBeam, ByRef x1 As Xml.XmlNode)
        For Each x2 As Xml.XmlNode In x1.ChildNodes
            Select Case x2.LocalName
                Case Is = "x" : SBM.x = x2.InnerText
                Case Is = "y" : SBM.y = x2.InnerText
                Case Is = "IsInternal" : SBM.IsInternal = x2.InnerText
                Case Is = "SteelBeamSection"
                    ReadSteelBeamFromXML(SBM.BM, x2)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Multiplies every stored length by U.D. Only the mesh and rib helpers round, so Wc, Styp, Ws,
    ''' Ls and Srib are not rounded. The properties are then rebuilt against infoNew, so they come
    ''' out in the target units.
    ''' </summary>
    Friend Overrides Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean, ByRef infoNew As ProjectInformation)
        Wc *= U.D
        Styp *= U.D
        Ws *= U.D
        Ls *= U.D
        For meshIndex = 0 To WireMesh.Count - 1
            ModifyUnits_ReinforcementSet(WireMesh.Item(meshIndex), U, DoRound)
        Next
        LatticeBeam.ModifyUnits(U, DoRound)
        ModifyUnits_SteelPositioned(rib, U, DoRound)
        Srib *= U.D
        Me.CalculatePropertiesConv(U, infoNew, Project3D.Concrete, Project3D.Steel)
    End Sub

    ''' <summary>
    ''' Converts the bar, then scales the area by U.A and the cover and spacing by U.D. When DoRound
    ''' is set, these are rounded to U.rA and U.rD decimals.
    ''' </summary>
    Public Sub ModifyUnits_ReinforcementSet(ByRef RS As ReinforcementSet, ByRef U As UnitConversion, ByRef DoRound As Boolean)
        ModifyUnits_Rebar(RS.R, U, DoRound)
        RS.Ast *= U.A
        RS.C *= U.D
        RS.Space *= U.D
        If DoRound Then
            RS.Ast = Math.Round(RS.Ast, U.rA)
            RS.C = Math.Round(RS.C, U.rD)
            RS.Space = Math.Round(RS.Space, U.rD)
        End If
    End Sub

    ''' <summary>
    ''' Scales and optionally rounds the beam position before converting the beam section itself.
    ''' </summary>
    Public Sub ModifyUnits_SteelPositioned(ByRef RS As PositionedSteelBeam, ByRef U As UnitConversion, ByRef DoRound As Boolean)
        RS.x *= U.D
        RS.y *= U.D
        If DoRound = True Then
            RS.x = Math.Round(RS.x, U.rD)
            RS.y = Math.Round(RS.y, U.rD)
        End If
        ModifyUnits_SteelBeam(RS.BM, U, DoRound)
    End Sub

    ''' <summary>
    ''' Same as CalculatePropertieS, but reads the target ProjectInformation and applies U.E to the
    ''' modulus. Areas scale by ConvDX^2, inertia by ConvDX^4 and height by ConvDX, which matches
    ''' the length powers of each quantity.
    ''' </summary>
    Public Sub CalculatePropertiesConv(ByRef U As UnitConversion, ByRef infoNew As ProjectInformation, ByRef Concrete() As StructuralMaterial, ByRef Steel() As StructuralMaterial)
        ' the main units are the Strength and the Length
        'project is in Metric Ton meter units
        If infoNew.UnitSystem = units.MetricTonM Or infoNew.UnitD = infoNew.UnitMM Then
            ' In MetricTonM, or when lengths are in millimetres, the modulus is divided by
            ' ConvDX^2; otherwise it is multiplied by ConvE.
            Me.Eeq = Concrete(Me.concId).E * U.E / (infoNew.ConvDX ^ 2)
        Else
            Me.Eeq = Concrete(Me.concId).E * U.E * infoNew.ConvE
        End If
        ' CalculateAConv runs before CalculateIConv, so a steelribid of -1 has already become 0
        ' when CalculateIConv indexes the steel array with it.
        Me.Aeq = CalculateAConv(infoNew, Steel, Concrete) * infoNew.ConvDX ^ 2
        Me.Ieq = CalculateIConv(infoNew, Steel, Concrete) * infoNew.ConvDX ^ 4
        Me.heq = CalculateH() * infoNew.ConvDX
    End Sub

    ''' <summary>
    ''' Recomputes the equivalent properties for the current project units. The constructors and
    ''' ReadFromXML call it, and so do any callers that change the fields.
    ''' </summary>
    Public Overrides Sub CalculatePropertieS()
        'PropertiesGlobal
        If Project3D.GeneralInfo.UnitSystem = units.MetricTonM Or Project3D.GeneralInfo.UnitD = Project3D.GeneralInfo.UnitMM Then
            Me.Eeq = Project3D.Concrete(Me.concId).E / (Project3D.GeneralInfo.ConvDX ^ 2)
        Else
            Me.Eeq = Project3D.Concrete(Me.concId).E * Project3D.GeneralInfo.ConvE
        End If
        ' CalculateA must stay ahead of CalculateI, because only CalculateA turns a steelribid of
        ' -1 into a valid index.
        Me.Aeq = CalculateA(Project3D.Steel, Project3D.Concrete) * Project3D.GeneralInfo.ConvDX ^ 2
        Me.Ieq = CalculateI(Project3D.Steel, Project3D.Concrete) * Project3D.GeneralInfo.ConvDX ^ 4
        Me.heq = CalculateH() * Project3D.GeneralInfo.ConvDX
        Me.Weq = CalculateW(Project3D.Steel, Project3D.Concrete) * Project3D.GeneralInfo.ConvDX ^ 2
    End Sub

    ''' <summary>
    ''' Height is the concrete thickness, raised to Ws when a sprayed layer is thicker. The steel
    ''' depth is used only when that gives 0. For example, Wc=12 and Ws=15 with spray give 15, and
    ''' Wc=0 with a lattice beam gives LatticeBeam.H.
    ''' </summary>
    Public Function CalculateH()
        Dim hf = Wc
        If HasSprayin = True Then
            hf = Math.Max(hf, Ws)
        End If
        If hasLatticebeam = True Then
            If hf = 0 Then hf = LatticeBeam.H
        ElseIf hasrib = True Then
            If hf = 0 Then hf = rib.BM.D
        End If
        Return hf
    End Function

    ''' <summary>
    ''' Area per unit width: a Wc by ConvLD concrete strip plus the steel area divided by its
    ''' spacing, times Es/Ec. For example, A=10, S=36, ConvDX=1 and Es/Ec=8 add 10/36*8, about 2.22.
    ''' The sprayed-layer branches assign the same concrete term again, so spray does not change the
    ''' area.
    ''' </summary>
    Public Function CalculateAConv(ByRef infoNew As ProjectInformation, ByRef Steel() As StructuralMaterial, ByRef Concrete() As StructuralMaterial)
        Dim AA = Wc * (1.0 * infoNew.ConvLD)
        If hasLatticebeam = True Then
            'Area Concrete
            If HasSprayin = True Then
                AA = Wc * (1.0 * infoNew.ConvLD)
            End If
            'Area Steel
            'Lattice is always 1m length
            AA += LatticeBeam.A / (LatticeBeam.S * infoNew.ConvDX) * Steel(LatticeBeam.MatId).E / Concrete(Me.concId).E
        ElseIf hasrib = True Then
            'Area Concrete
            If HasSprayin = True Then
                AA = Wc * (1.0 * infoNew.ConvLD)
            End If
            'Area Steel
            If steelribid = -1 Then steelribid = 0
            AA += rib.BM.A / (Srib * infoNew.ConvDX) * Steel(steelribid).E / Concrete(Me.concId).E
        End If
        Return AA
    End Function

    ''' <summary>
    ''' Same area calculation as CalculateAConv, using the current project conversion factors.
    ''' </summary>
    Public Function CalculateA(ByRef Steel() As StructuralMaterial, ByRef Concrete() As StructuralMaterial)
        Dim AA = Wc * (1.0 * Project3D.GeneralInfo.ConvLD)
        If hasLatticebeam = True Then
            'Area Concrete
            If HasSprayin = True Then
                AA = Wc * (1.0 * Project3D.GeneralInfo.ConvLD)
            End If
            'Area Steel
            'Lattice is always 1m length
            AA += LatticeBeam.A / (LatticeBeam.S * Project3D.GeneralInfo.ConvDX) * Steel(LatticeBeam.MatId).E / Concrete(Me.concId).E
        ElseIf hasrib = True Then
            'Area Concrete
            If HasSprayin = True Then
                AA = Wc * (1.0 * Project3D.GeneralInfo.ConvLD)
            End If
            'Area Steel
            If steelribid = -1 Then steelribid = 0
            AA += rib.BM.A / (Srib * Project3D.GeneralInfo.ConvDX) * Steel(steelribid).E / Concrete(Me.concId).E
        End If
        Return AA
    End Function

    ''' <summary>
    ''' Weight per unit width: concrete area times unit weight g, plus the smeared steel area times
    ''' the steel's own g. The steel here is not scaled by the modulus ratio.
    ''' </summary>
    Public Function CalculateW(ByRef Steel() As StructuralMaterial, ByRef Concrete() As StructuralMaterial)
        Dim WW = Wc * (1.0 * Project3D.GeneralInfo.ConvLD) * Concrete(Me.concId).g
        If hasLatticebeam = True Then
            'Area Concrete
            If HasSprayin = True Then
                WW = WW
            End If
            'Area Steel
            'Lattice is always 1m length
            WW += LatticeBeam.A / (LatticeBeam.S * Project3D.GeneralInfo.ConvDX) * Steel(LatticeBeam.MatId).g
        ElseIf hasrib = True Then
            'Area Concrete
            If HasSprayin = True Then
                WW = WW
            End If
            'Area Steel
            If steelribid = -1 Then steelribid = 0
            WW += rib.BM.A / (Srib * Project3D.GeneralInfo.ConvDX) * Steel(steelribid).g
        End If
        Return WW
    End Function

    ''' <summary>
    ''' Concrete inertia is b*h^3/12 with b=ConvLD; for example, ConvLD=1 and Wc=0.3 give 0.00225.
    ''' The steel Ixx per spacing is added, scaled by Es/Ec. There is no -1 guard here, so this
    ''' relies on the area calculation having run first.
    ''' </summary>
    Public Function CalculateIConv(ByRef infoNew As ProjectInformation, ByRef Steel() As StructuralMaterial, ByRef Concrete() As StructuralMaterial)
        Dim II = 1.0 * infoNew.ConvLD * Wc ^ 3 / 12
        If hasLatticebeam = True Then
            'Area Concrete
            If HasSprayin = True Then
                II = 1.0 * infoNew.ConvLD * Wc ^ 3 / 12
            End If
            'Area Steel
            'Lattice is always 1m length
            II += LatticeBeam.Ixx / (LatticeBeam.S * infoNew.ConvDX) * Steel(LatticeBeam.MatId).E / Concrete(Me.concId).E
        ElseIf hasrib = True Then
            'Area Concrete
            If HasSprayin = True Then
                II = 1.0 * infoNew.ConvLD * Wc ^ 3 / 12
            End If
            'Area Steel
            II += rib.BM.Ixx / (Srib * infoNew.ConvDX) * Steel(steelribid).E / Concrete(Me.concId).E
        End If
        Return II
    End Function

    ''' <summary>
    ''' Same inertia calculation as CalculateIConv, using the current project conversion factors.
    ''' </summary>
    Public Function CalculateI(ByRef Steel() As StructuralMaterial, ByRef Concrete() As StructuralMaterial)
        Dim II = 1.0 * Project3D.GeneralInfo.ConvLD * Wc ^ 3 / 12
        If hasLatticebeam = True Then
            'Area Concrete
            If HasSprayin = True Then
                II = 1.0 * Project3D.GeneralInfo.ConvLD * Wc ^ 3 / 12
            End If
            'Area Steel
            'Lattice is always 1m length
            II += LatticeBeam.Ixx / (LatticeBeam.S * Project3D.GeneralInfo.ConvDX) * Steel(LatticeBeam.MatId).E / Concrete(Me.concId).E
        ElseIf hasrib = True Then
            'Area Concrete
            If HasSprayin = True Then
                II = 1.0 * Project3D.GeneralInfo.ConvLD * Wc ^ 3 / 12
            End If
            'Area Steel
            II += rib.BM.Ixx / (Srib * Project3D.GeneralInfo.ConvDX) * Steel(steelribid).E / Concrete(Me.concId).E
        End If
        Return II
    End Function

    ''' <summary>
    ''' Builds a rectangular design section of width calculateSdesign. When steel is combined with a
    ''' sprayed layer, the height is 0.8*Wc+0.2*Ws, and Tw is set to that same value; for example,
    ''' Wc=12 and Ws=15 give 12.6. Otherwise the height is Wc and Tw equals the width.
    ''' </summary>
    Friend Overrides Function getconcreteSection() As ConcreteSection
        Dim conc As ConcreteSection = New ConcreteSection(0)
        conc.IsBeam = True
        conc.IsColumn = False ''NO ITS ALL BEAM
        If hasrib = True And HasSprayin = True Then
            conc = New ConcreteSection(1)
            conc.Name = name
            conc.Type = ConcreteSectionType.Rectangular
            conc.ConcMatIndex = concId
            conc.RebarMatIndex = steelrebarId
            conc.Bf = calculateSdesign()
            conc.H = 0.8 * Wc + 0.2 * Ws
            conc.Tw = 0.8 * Wc + 0.2 * Ws
            conc.A = conc.Bf * conc.H
        ElseIf hasLatticebeam = True And HasSprayin = True Then
            conc = New ConcreteSection(1)
            conc.Name = name
            conc.Type = ConcreteSectionType.Rectangular
            conc.ConcMatIndex = concId
            conc.RebarMatIndex = steelrebarId
            conc.Bf = calculateSdesign()
            conc.H = 0.8 * Wc + 0.2 * Ws
            conc.Tw = 0.8 * Wc + 0.2 * Ws
            conc.A = conc.Bf * conc.H
        Else
            conc = New ConcreteSection(1)
            conc.Name = name
            conc.Type = ConcreteSectionType.Rectangular
            conc.ConcMatIndex = concId
            conc.RebarMatIndex = steelrebarId
            conc.Bf = calculateSdesign()
            conc.H = Wc
            conc.Tw = conc.Bf
            conc.A = conc.Bf * conc.H
        End If
        conc.UseFiberReinforcement = UseFiberReinforcement
        conc.Fe3 = Fe3
        conc.fiberReinfPercent = fiberReinfPercent
        ' Each face gets a single empty set first, so the arrays exist even when the mesh is not
        ' copied in.
        ReDim conc.RStop(0)
        ReDim conc.RSbot(0)
        ReDim conc.RSleft(0)
        ReDim conc.RSright(0)
        conc.RStop(0) = New ReinforcementSet
        conc.RSbot(0) = New ReinforcementSet
        conc.RSleft(0) = New ReinforcementSet
        conc.RSright(0) = New ReinforcementSet
        ' Bar count is the strip width over the spacing, truncated; for example, Bf=48 and
        ' Space=12 give N=4. The second layer's cover is converted to be measured from the other
        ' face; for example, Wc=12 and C=10 give 2.
        If WireMesh.Count = 2 Then
            conc.RStop(0) = WireMesh.Item(0).clone
            conc.RStop(0).N = Int(conc.Bf / conc.RStop(0).Space)
            conc.RSbot(0) = WireMesh.Item(1).clone
            conc.RSbot(0).C = Wc - WireMesh.Item(1).C
            conc.RSbot(0).N = Int(conc.Bf / conc.RSbot(0).Space)
        End If
        If hasLatticebeam = True Then
        End If
        ' The rib is copied so the stored rib is not changed. It is placed at the origin and given
        ' the project steel modulus and Ft(0) as yield. Its rotation is reduced by 90, so the
        ' stored 90 becomes 0.
        If hasrib = True Then
            Dim ribe As PositionedSteelBeam = InterfaceAdditionalFunctions.copyPositionedSteelBeam(rib)
            ribe.x = 0
            ribe.y = 0
            ribe.BM.E = Project3D.Steel(steelribid).E
            ribe.BM.Fy = Project3D.Steel(steelribid).Ft(0)
            ribe.BM.Rotation -= 90
            conc.SteelBMS.Add(ribe)
            conc.HasSteelBeams = True
        End If
        Return conc
    End Function

    ''' <summary>
    ''' Styp is recomputed first so the drawn height follows the current flags. The hatched band is
    ''' 30/scale wide in model units, so it keeps the same screen width at any scale.
    ''' </summary>
    Public Overrides Sub draw2DSection(ByRef illustration As PictureBox, ByRef graphics As Graphics)
        calculateStyp()
        Dim outPen As New Pen(Brushes.Black, 0.1)
        sectionGraphics.define(illustration, illustration.BackColor, False, 0)
        sectionGraphics.clearBackGround()
        Dim scale As Double = getScale(illustration)
        Dim hBrush As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DottedDiamond, Color.Black, sectionGraphics.backgroundcolor)
        sectionGraphics.drawFillRectangular(outPen, hBrush, 30 / scale, Styp, scale, scale, -Wc / 2 - 30 / scale / 2, 0, False)
        ' With spray, the outline comes from getSprayinNodes and both thicknesses get dimensions;
        ' without spray, a plain Wc by Styp rectangle is drawn.
        If HasSprayin = True Then
            Dim pointsSP = getSprayinNodes()
            sectionGraphics.drawFillPolygon(outPen, Brushes.LightGray, pointsSP, scale, 0, 0)
            Dim dimtext As String = Math.Round(Wc, Project3D.GeneralInfo.RoundDX) & Project3D.GeneralInfo.UnitD
            sectionGraphics.drawHorDim(-Wc / 2, -Styp / 2, Wc / 2, -Styp / 2, dimtext, -20 / scale, scale)
            dimtext = Math.Round(Ws, Project3D.GeneralInfo.RoundDX) & Project3D.GeneralInfo.UnitD
            sectionGraphics.drawHorDim(-Wc / 2, -Styp / 3, Ws - Wc / 2, -Styp / 3, dimtext, 0, scale)
        Else
            sectionGraphics.drawFillRectangular(outPen, Brushes.LightGray, Wc, Styp, scale, scale, 0, 0, True)
            Dim dimtext As String = Math.Round(Wc, Project3D.GeneralInfo.RoundDX) & Project3D.GeneralInfo.UnitD
            sectionGraphics.drawHorDim(-Wc / 2, -Styp / 2, Wc / 2, -Styp / 2, dimtext, -20 / scale, scale)
        End If
        Dim Dashp As New Pen(Brushes.Black)
        Dashp.DashStyle = Drawing2D.DashStyle.DashDot
        Dashp.Width = 2
        ' Dash-dot lines at plus and minus Styp/2 mark the strip edges across 80% of the drawing
        ' width.
        sectionGraphics.drawline(Dashp, -sectionGraphics.width * 0.4 / scale, sectionGraphics.width * 0.4 / scale, -Styp / 2, -Styp / 2, scale, scale)
        sectionGraphics.drawline(Dashp, -sectionGraphics.width * 0.4 / scale, sectionGraphics.width * 0.4 / scale, Styp / 2, Styp / 2, scale, scale)
        ' Bars are drawn only without fiber reinforcement. Each layer starts 0.4 spacing inside
        ' the lower edge and repeats until it passes Styp/2. For example, Styp=96 and dS=12 give
        ' bars from -43.2 to 40.8, which is eight bars.
        If WireMesh.Count > 0 And UseFiberReinforcement = False Then
            For meshIndex = 0 To WireMesh.Count - 1
                Dim dR = WireMesh.Item(meshIndex).R.D
                Dim dS = WireMesh.Item(meshIndex).Space
                Dim rx = -Styp / 2 + 0.4 * dS
                sectionGraphics.drawVertDim(-Wc / 2 + WireMesh.Item(meshIndex).C, rx, -Wc / 2 + WireMesh.Item(meshIndex).C, rx + dS, dS & Project3D.GeneralInfo.UnitD, 0.1 * dS, scale)
                While rx < Styp / 2
                    sectionGraphics.drawFillCircle(outPen, Brushes.Black, dR, scale, -Wc / 2 + WireMesh.Item(meshIndex).C, rx, False)
                    rx += dS
                End While
            Next
        End If
        ' Three lattice beams are drawn at -S, 0 and S to match Styp=3S. The dimension sits on the
        ' outer face, which is the sprayed face when it is thicker.
        If hasLatticebeam = True Then
            Dim Sprx = Wc / 2
            If HasSprayin = True Then Sprx = Math.Max(Wc / 2, Ws - Wc / 2)
            sectionGraphics.drawVertDim(Sprx, -LatticeBeam.S, Sprx, 0, LatticeBeam.S & Project3D.GeneralInfo.UnitD, 10 / scale, scale)
            LatticeBeam.draw2dsection(sectionGraphics, scale, LatticeBeam.S, -Wc / 2)
            LatticeBeam.draw2dsection(sectionGraphics, scale, 0, -Wc / 2)
            LatticeBeam.draw2dsection(sectionGraphics, scale, -LatticeBeam.S, -Wc / 2)
        End If
        ' Ribs are drawn the same way, at -Srib, 0 and Srib.
        If hasrib = True Then
            Dim Sprx = Wc / 2
            If HasSprayin = True Then Sprx = Math.Max(Wc / 2, Ws - Wc / 2)
            Me.sectionGraphics.drawSteelBeam(rib, Brushes.Red, Pens.Black, scale, scale, -Wc / 2, Srib)
            Me.sectionGraphics.drawSteelBeam(rib, Brushes.Red, Pens.Black, scale, scale, -Wc / 2, 0)
            Me.sectionGraphics.drawSteelBeam(rib, Brushes.Red, Pens.Black, scale, scale, -Wc / 2, -Srib)
            sectionGraphics.drawVertDim(Sprx, -Srib, Sprx, 0, Srib & Project3D.GeneralInfo.UnitD, 10 / scale, scale)
        End If
        sectionGraphics.RenderInPicture(graphics)
        ' The pens and brush are disposed only after rendering, because the drawing calls use them
        ' until then.
        outPen.Dispose()
        hBrush.Dispose()
        Dashp.Dispose()
    End Sub

    ''' <summary>
    ''' Fits the rib depth into 80% of the smaller of the picture's width and height.
    ''' </summary>
    Public Overrides Sub draw2DSectionRib(ByRef illustration As PictureBox, ByRef graphics As Graphics)
        Dim outPen As New Pen(Brushes.Black, 0.1)
        sectionGraphics.define(illustration, illustration.BackColor, False, 0)
        sectionGraphics.clearBackGround()
        Dim scale As Double = Math.Min(0.8 * illustration.Width / rib.BM.D,
                                       0.8 * illustration.Height / rib.BM.D)
        Me.sectionGraphics.drawSteelBeam(rib, Brushes.Red, Pens.Black, scale, scale, 0, 0)
        sectionGraphics.RenderInPicture(graphics)
    End Sub

    ''' <summary>
    ''' Builds the sprayed-layer outline over three segments, each Styp/3 tall and split into halves
    ''' of Ds=Styp/6. In each half a cubic runs from Wc to Ws with zero slope at both ends, so the
    ''' thickness peaks at Ws at the segment middles. For example, Wc=12, Ws=15 and Styp=96 give
    ''' Ds=16, with peaks at -32, 0 and 32 where x=9.
    ''' </summary>
    Public Function getSprayinNodes()
        Dim Ds = Styp / 6
        Dim a = 2 * (Ws - Wc) / (Ds ^ 3)
        Dim b = -3 * Ds * a / 2
        Dim points As New List(Of PointF)
        Dim xx As New List(Of Double)
        Dim yy As New List(Of Double)
        For segment = 0 To 2
            Dim yc = -Styp / 2 + 1 / 3 * Styp * segment
            ' The first half steps t from Ds down to 0.9 Ds, so x moves from Wc toward Ws as y
            ' rises.
            For stepDown = 0 To 9
                Dim ty As Double = yc + stepDown * Ds / 10
                Dim tx = a * (Ds - Ds * stepDown / 10) ^ 3 + b * (Ds - Ds * stepDown / 10) ^ 2 + Ws
                xx.Add(ty)
                yy.Add(tx)
                points.Add(New PointF(tx - Wc / 2, ty))
            Next
            ' The second half steps t from 0 to 0.9 Ds, so x falls back from Ws toward Wc.
            For stepUp = 0 To 9
                Dim ty As Double = yc + Ds + stepUp * Ds / 10
                Dim tx = a * (Ds * stepUp / 10) ^ 3 + b * (Ds * stepUp / 10) ^ 2 + Ws
                points.Add(New PointF(tx - Wc / 2, ty))
                xx.Add(ty)
                yy.Add(tx)
            Next
        Next
        ' Closes the polygon along the top edge and back down the inner face at -Wc/2.
        points.Add(New PointF(Wc / 2, Styp / 2))
        points.Add(New PointF(-Wc / 2, Styp / 2))

        points.Add(New PointF(-Wc / 2, -Styp / 2))
        Dim pa(points.Count - 1) As PointF
        For pointIndex = 0 To points.Count - 1
            pa(pointIndex) = points.Item(pointIndex)
        Next
        Return pa
    End Function

    ''' <summary>
    ''' Uses the smaller of two fits: 40% of the width over the larger thickness, and 80% of the
    ''' height over Styp. For example, a 400 by 300 picture with Ws=15 and Styp=96 gives min(10.67,
    ''' 2.5), which is 2.5.
    ''' </summary>
    Public Function getScale(ByRef illustrationobject As PictureBox)
        Return CSng(Math.Min(0.4 * illustrationobject.Width / Math.Max(Wc, Ws),
                        0.8 * illustrationobject.Height / Styp))

    End Function
End Class
