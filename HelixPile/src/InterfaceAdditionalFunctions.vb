''' <summary>
''' Helper routines that copy steel-beam data field by field, build section objects from a
''' concrete-section record, compute steel perimeters and pipe properties, and write or read
''' positioned steel beams and reinforcement layers as XML. The two copy subs and
''' copyPositionedSteelBeam repeat the same field list, so a property added to the steel beam has to
''' be added in all three places to be carried across. Each XML writer has a matching reader keyed
''' on the same element names. Both readers hand the nested steel beam or rebar to routines in
''' MOD_SteelBeams and MOD_Concrete. CalculateSteelbeamPipe derives area, inertia, radii and moduli
''' from a diameter and wall thickness, using the project's rounding settings.
''' </summary>
Friend Module InterfaceAdditionalFunctions

    ''' <summary>
    ''' Assigns each listed property of steelbeamCopy onto NEWSTEELbeam in turn: identity and
    ''' description, compactness flags, stiffness, geometry, material strengths, then standard and
    ''' fabrication flags. Any SteelBeam property not named here keeps NEWSTEELbeam's previous
    ''' value.
    ''' </summary>
    Friend Sub copySteelBeams(ByVal NEWSTEELbeam As MOD_SteelBeams.SteelBeam, ByVal steelbeamCopy As MOD_SteelBeams.SteelBeam)
        NEWSTEELbeam.DES = steelbeamCopy.DES
        NEWSTEELbeam.Name = steelbeamCopy.Name
        NEWSTEELbeam.Section = steelbeamCopy.Section
        NEWSTEELbeam.Type = steelbeamCopy.Type
        NEWSTEELbeam.IsCustom = steelbeamCopy.IsCustom
        NEWSTEELbeam.IsComposite = steelbeamCopy.IsComposite
        NEWSTEELbeam.WebIsCompact = steelbeamCopy.WebIsCompact
        NEWSTEELbeam.WebIsCompactB = steelbeamCopy.WebIsCompactB
        NEWSTEELbeam.FlangeIsCompact = steelbeamCopy.FlangeIsCompact
        NEWSTEELbeam.FlangeIsCompactB = steelbeamCopy.FlangeIsCompactB
        NEWSTEELbeam.MyColor = steelbeamCopy.MyColor
        NEWSTEELbeam.Rotation = steelbeamCopy.Rotation
        NEWSTEELbeam.IsFlat = steelbeamCopy.IsFlat
        NEWSTEELbeam.E = steelbeamCopy.E
        NEWSTEELbeam.Ixx = steelbeamCopy.Ixx
        NEWSTEELbeam.Iyy = steelbeamCopy.Iyy
        NEWSTEELbeam.Sxx = steelbeamCopy.Sxx
        NEWSTEELbeam.Syy = steelbeamCopy.Syy
        NEWSTEELbeam.A = steelbeamCopy.A
        NEWSTEELbeam.D = steelbeamCopy.D
        NEWSTEELbeam.tP = steelbeamCopy.tP
        NEWSTEELbeam.bf = steelbeamCopy.bf
        NEWSTEELbeam.tf = steelbeamCopy.tf
        NEWSTEELbeam.tw = steelbeamCopy.tw
        NEWSTEELbeam.T = steelbeamCopy.T
        NEWSTEELbeam.k = steelbeamCopy.k
        NEWSTEELbeam.Fy = steelbeamCopy.Fy
        NEWSTEELbeam.Fall = steelbeamCopy.Fall
        NEWSTEELbeam.Fmax = steelbeamCopy.Fmax

        ' Radii of gyration, torsion and warping constants, and plastic moduli form a second
        ' group. For pipes, CalculateSteelbeamPipe is what fills rX, rY, Zxx and Zyy.
        NEWSTEELbeam.rX = steelbeamCopy.rX
        NEWSTEELbeam.rY = steelbeamCopy.rY
        NEWSTEELbeam.rT = steelbeamCopy.rT
        NEWSTEELbeam.J = steelbeamCopy.J
        NEWSTEELbeam.W = steelbeamCopy.W
        NEWSTEELbeam.Cw = steelbeamCopy.Cw
        NEWSTEELbeam.Zxx = steelbeamCopy.Zxx
        NEWSTEELbeam.Zyy = steelbeamCopy.Zyy

        NEWSTEELbeam.Standard = steelbeamCopy.Standard
        NEWSTEELbeam.UserDefinedProperties = steelbeamCopy.UserDefinedProperties
        NEWSTEELbeam.IsWelded = steelbeamCopy.IsWelded
        NEWSTEELbeam.IsColdFormed = steelbeamCopy.IsColdFormed

    End Sub


    ''' <summary>
    ''' Uses the same field list as copySteelBeams, but writes into the BM member of a positioned
    ''' beam. The position fields x, y and IsInternal are not assigned, so the beam section changes
    ''' while its placement stays as it was.
    ''' </summary>
    Friend Sub copySteelBeam(ByRef NEWSTEELbeam As MOD_ConcreteSections.PositionedSteelBeam, ByRef steelbeamCopy As MOD_SteelBeams.SteelBeam)
        NEWSTEELbeam.BM.DES = steelbeamCopy.DES
        NEWSTEELbeam.BM.Name = steelbeamCopy.Name
        NEWSTEELbeam.BM.Section = steelbeamCopy.Section
        NEWSTEELbeam.BM.Type = steelbeamCopy.Type
        NEWSTEELbeam.BM.IsCustom = steelbeamCopy.IsCustom
        NEWSTEELbeam.BM.IsComposite = steelbeamCopy.IsComposite
        NEWSTEELbeam.BM.WebIsCompact = steelbeamCopy.WebIsCompact
        NEWSTEELbeam.BM.WebIsCompactB = steelbeamCopy.WebIsCompactB
        NEWSTEELbeam.BM.FlangeIsCompact = steelbeamCopy.FlangeIsCompact
        NEWSTEELbeam.BM.FlangeIsCompactB = steelbeamCopy.FlangeIsCompactB
        NEWSTEELbeam.BM.MyColor = steelbeamCopy.MyColor
        NEWSTEELbeam.BM.Rotation = steelbeamCopy.Rotation
        NEWSTEELbeam.BM.IsFlat = steelbeamCopy.IsFlat
        NEWSTEELbeam.BM.E = steelbeamCopy.E
        NEWSTEELbeam.BM.Ixx = steelbeamCopy.Ixx
        NEWSTEELbeam.BM.Iyy = steelbeamCopy.Iyy
        NEWSTEELbeam.BM.Sxx = steelbeamCopy.Sxx
        NEWSTEELbeam.BM.Syy = steelbeamCopy.Syy
        NEWSTEELbeam.BM.A = steelbeamCopy.A
        NEWSTEELbeam.BM.D = steelbeamCopy.D
        NEWSTEELbeam.BM.tP = steelbeamCopy.tP
        NEWSTEELbeam.BM.bf = steelbeamCopy.bf
        NEWSTEELbeam.BM.tf = steelbeamCopy.tf
        NEWSTEELbeam.BM.tw = steelbeamCopy.tw
        NEWSTEELbeam.BM.T = steelbeamCopy.T
        NEWSTEELbeam.BM.k = steelbeamCopy.k
        NEWSTEELbeam.BM.Fy = steelbeamCopy.Fy
        NEWSTEELbeam.BM.Fall = steelbeamCopy.Fall
        NEWSTEELbeam.BM.Fmax = steelbeamCopy.Fmax

        NEWSTEELbeam.BM.rX = steelbeamCopy.rX
        NEWSTEELbeam.BM.rY = steelbeamCopy.rY
        NEWSTEELbeam.BM.rT = steelbeamCopy.rT
        NEWSTEELbeam.BM.J = steelbeamCopy.J
        NEWSTEELbeam.BM.W = steelbeamCopy.W
        NEWSTEELbeam.BM.Cw = steelbeamCopy.Cw
        NEWSTEELbeam.BM.Zxx = steelbeamCopy.Zxx
        NEWSTEELbeam.BM.Zyy = steelbeamCopy.Zyy

        NEWSTEELbeam.BM.Standard = steelbeamCopy.Standard
        NEWSTEELbeam.BM.UserDefinedProperties = steelbeamCopy.UserDefinedProperties
        NEWSTEELbeam.BM.IsWelded = steelbeamCopy.IsWelded
        NEWSTEELbeam.BM.IsColdFormed = steelbeamCopy.IsColdFormed
    End Sub

    ''' <summary>
    ''' Builds a new PositionedSteelBeam and copies position, the IsInternal flag and the full
    ''' steel-beam field list into its BM member; nothing is written to the argument. The function
    ''' has no As clause, so it returns Object and callers must cast the result or use it
    ''' late-bound.
    ''' </summary>
    Public Function copyPositionedSteelBeam(ByVal steelbeam As MOD_ConcreteSections.PositionedSteelBeam)
        Dim newBeam As New MOD_ConcreteSections.PositionedSteelBeam
        newBeam.x = steelbeam.x
        newBeam.y = steelbeam.y
        newBeam.IsInternal = steelbeam.IsInternal

        newBeam.BM.DES = steelbeam.BM.DES
        newBeam.BM.Name = steelbeam.BM.Name
        newBeam.BM.Section = steelbeam.BM.Section
        newBeam.BM.Type = steelbeam.BM.Type
        newBeam.BM.IsCustom = steelbeam.BM.IsCustom
        newBeam.BM.IsComposite = steelbeam.BM.IsComposite
        newBeam.BM.WebIsCompact = steelbeam.BM.WebIsCompact
        newBeam.BM.WebIsCompactB = steelbeam.BM.WebIsCompactB
        newBeam.BM.FlangeIsCompact = steelbeam.BM.FlangeIsCompact
        newBeam.BM.FlangeIsCompactB = steelbeam.BM.FlangeIsCompactB
        newBeam.BM.MyColor = steelbeam.BM.MyColor
        newBeam.BM.Rotation = steelbeam.BM.Rotation
        newBeam.BM.IsFlat = steelbeam.BM.IsFlat
        newBeam.BM.E = steelbeam.BM.E
        newBeam.BM.Ixx = steelbeam.BM.Ixx
        newBeam.BM.Iyy = steelbeam.BM.Iyy
        newBeam.BM.Sxx = steelbeam.BM.Sxx
        newBeam.BM.Syy = steelbeam.BM.Syy
        newBeam.BM.A = steelbeam.BM.A
        newBeam.BM.D = steelbeam.BM.D
        newBeam.BM.tP = steelbeam.BM.tP
        newBeam.BM.bf = steelbeam.BM.bf
        newBeam.BM.tf = steelbeam.BM.tf
        newBeam.BM.tw = steelbeam.BM.tw
        newBeam.BM.T = steelbeam.BM.T
        newBeam.BM.k = steelbeam.BM.k
        newBeam.BM.Fy = steelbeam.BM.Fy
        newBeam.BM.Fall = steelbeam.BM.Fall
        newBeam.BM.Fmax = steelbeam.BM.Fmax
        newBeam.BM.rX = steelbeam.BM.rX
        newBeam.BM.rY = steelbeam.BM.rY
        newBeam.BM.rT = steelbeam.BM.rT
        newBeam.BM.J = steelbeam.BM.J
        newBeam.BM.W = steelbeam.BM.W
        newBeam.BM.Cw = steelbeam.BM.Cw
        newBeam.BM.Zxx = steelbeam.BM.Zxx
        newBeam.BM.Zyy = steelbeam.BM.Zyy

        newBeam.BM.Standard = steelbeam.BM.Standard
        newBeam.BM.IsWelded = steelbeam.BM.IsWelded
        newBeam.BM.IsColdFormed = steelbeam.BM.IsColdFormed
        newBeam.BM.UserDefinedProperties = steelbeam.BM.UserDefinedProperties
        Return newBeam
    End Function

    ''' <summary>
    ''' Approximates the outer perimeter from D and bf according to the section type. Any type not
    ''' handled below returns 0. The value is held as a Single and returned as Object because the
    ''' function has no As clause.
    ''' </summary>
    Public Function steelBeamPerimeter(ByVal sb As MOD_SteelBeams.SteelBeam)
        Dim perimeter As Single = 0
        If sb.Type = MOD_SteelBeams.SecType.Pipe Then
            ' Pipe: the circumference of diameter D, so D = 200 gives about 628.3.
            perimeter = sb.D * Math.PI
        ElseIf sb.Type = MOD_SteelBeams.SecType.IWelded Or sb.Type = MOD_SteelBeams.SecType.IRolled Then
            perimeter = 2 * (sb.D + sb.bf)
        ElseIf sb.Type = MOD_SteelBeams.SecType.UPEst Then
            perimeter = 2 * (sb.D + sb.bf)
        ElseIf sb.Type = MOD_SteelBeams.SecType.UPE Then
            ' UPE adds the inner flange faces to the rectangle: with D = 100, bf = 50 and tw = 6
            ' the result is 200 + 200 + 4·(25 − 3) = 488.
            perimeter = 2 * sb.D + 4 * sb.bf + 4 * (sb.bf / 2 - sb.tw / 2)
        End If
        Return perimeter
    End Function

    ''' <summary>
    ''' Maps the record's Type to a section class; the variable-thickness circular pipe maps to
    ''' SteelVarSec and timber maps to TimberCirSec. Every branch builds the object from the
    ''' record's Name, passes the record to ParametrizationFromConcreteSection, and only then calls
    ''' the argument-free ParametrizationConcreteSection.
    ''' </summary>
    Public Function addConcreteSectiontoNonhelical(ByVal concretesection As MOD_ConcreteSections.ConcreteSection)
        If concretesection.Type = MOD_ConcreteSections.SecType.CircularConcrete Then
            Dim x As New ConcreteCirSec(concretesection.Name)
            x.ParametrizationFromConcreteSection(concretesection)
            x.ParametrizationConcreteSection()
            Return x
        ElseIf concretesection.Type = MOD_ConcreteSections.SecType.RectangularConcrete Then
            Dim x As New ConcreteRecSec(concretesection.Name)
            x.ParametrizationFromConcreteSection(concretesection)
            x.ParametrizationConcreteSection()
            Return x
        ElseIf concretesection.Type = MOD_ConcreteSections.SecType.CircularhollowConcrete Then
            Dim x As New ConcreteCirHoSec(concretesection.Name)
            x.ParametrizationFromConcreteSection(concretesection)
            x.ParametrizationConcreteSection()
            Return x
        ElseIf concretesection.Type = MOD_ConcreteSections.SecType.OctagonalConcrete Then
            Dim x As New ConcreteOctaSec(concretesection.Name)
            x.ParametrizationFromConcreteSection(concretesection)
            x.ParametrizationConcreteSection()
            Return x
        ElseIf concretesection.Type = MOD_ConcreteSections.SecType.VariableThicknessCircularPipe Then
            Dim x As New SteelVarSec(concretesection.Name)
            x.ParametrizationFromConcreteSection(concretesection)
            x.ParametrizationConcreteSection()
            Return x
        ElseIf concretesection.Type = MOD_ConcreteSections.SecType.Timber Then
            Dim x As New TimberCirSec(concretesection.Name)
            x.ParametrizationFromConcreteSection(concretesection)
            x.ParametrizationConcreteSection()
            Return x
        End If
        ' Reached only when no branch matched, so callers must be ready to receive Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes a PositionedSteelBeam element with an id attribute and x, y and IsInternal children,
    ''' then writes the beam itself through WriteSteelBeamToXML. ReadPositionedSteelBeamXML matches
    ''' a child named SteelBeamSection, so that last argument and the reader's case label must stay
    ''' identical.
    ''' </summary>
    Public Sub WritePositionedSteelBeamXML(ByRef SBM As MOD_ConcreteSections.PositionedSteelBeam, ByRef x As Xml.XmlWriter, ByRef id As String)
        x.WriteStartElement("PositionedSteelBeam")
        x.WriteAttributeString("id", id)
        x.WriteElementString("x", SBM.x)
        x.WriteElementString("y", SBM.y)
        x.WriteElementString("IsInternal", SBM.IsInternal)
        MOD_SteelBeams.WriteSteelBeamToXML(SBM.BM, x, "SteelBeam", "SteelBeamSection")
        x.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Walks the child nodes of x1 and fills SBM by local name. Children with other names are
    ''' skipped, and a missing child leaves that field unchanged. InnerText is converted implicitly
    ''' to each field's type, and because there is no error handler, text that fails to convert
    ''' raises an exception out of the loop.
    ''' </summary>
    Public Sub ReadPositionedSteelBeamXML(ByRef SBM As MOD_ConcreteSections.PositionedSteelBeam, ByRef x1 As Xml.XmlNode)
        For Each x2 As Xml.XmlNode In x1.ChildNodes
            Select Case x2.LocalName
                Case "x" : SBM.x = x2.InnerText
                Case "y" : SBM.y = x2.InnerText
                Case "IsInternal" : SBM.IsInternal = x2.InnerText
                Case "SteelBeamSection" : MOD_SteelBeams.ReadSteelBeamFromXML(SBM.BM, x2)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Some element names differ from the field names: cCLEAR is written as cClear, RA as Radius,
    ''' and X1 to Y2 in lower case. ReadReinforcementLayerXML uses the same spellings. The rebar
    ''' goes last, with id "1" under Rebar_steel, which is the name the reader matches.
    ''' </summary>
    Public Sub WriteReinforcementLayerXML(ByRef x As Xml.XmlWriter, ByRef id As String, ByRef RL As MOD_ConcreteSections.ReinforcementLayer)
        x.WriteStartElement("ReinforcementLayer")
        x.WriteAttributeString("id", id)

        x.WriteElementString("ang1", RL.ang1)
        x.WriteElementString("ang2", RL.ang2)
        x.WriteElementString("c", RL.c)
        x.WriteElementString("cClear", RL.cCLEAR)
        x.WriteElementString("cIsToOuter", RL.cIsToOuter)
        x.WriteElementString("IsCircular", RL.IsCircular)
        x.WriteElementString("nBars", RL.nBars)
        x.WriteElementString("Radius", RL.RA)
        x.WriteElementString("x1", RL.X1)
        x.WriteElementString("x2", RL.X2)
        x.WriteElementString("y1", RL.Y1)
        x.WriteElementString("y2", RL.Y2)
        x.WriteElementString("Placement", RL.Placement)
        MOD_Concrete.WriteRebarToXML(x, "1", RL.R, "Rebar_steel")
        x.WriteEndElement()

    End Sub

    ''' <summary>
    ''' On Error Resume Next makes a failed conversion skip only that one assignment, so a malformed
    ''' element leaves its field as it was and the remaining elements still load.
    ''' </summary>
    Public Sub ReadReinforcementLayerXML(ByRef xL As Xml.XmlNode, ByRef RL As MOD_ConcreteSections.ReinforcementLayer)
        On Error Resume Next
        ' Placement is reset first, so XML with no Placement element yields 0 instead of whatever
        ' RL already held.
        RL.Placement = 0
        For Each x2 As Xml.XmlNode In xL.ChildNodes
            Select Case x2.LocalName
                Case "ang1" : RL.ang1 = x2.InnerText
                Case "ang2" : RL.ang2 = x2.InnerText
                Case "c" : RL.c = x2.InnerText
                Case "cClear" : RL.cCLEAR = x2.InnerText
                Case "cIsToOuter" : RL.cIsToOuter = x2.InnerText
                Case "IsCircular" : RL.IsCircular = x2.InnerText
                Case "nBars" : RL.nBars = x2.InnerText
                Case "Radius" : RL.RA = x2.InnerText
                Case "x1" : RL.X1 = x2.InnerText
                Case "x2" : RL.X2 = x2.InnerText
                Case "y1" : RL.Y1 = x2.InnerText
                Case "y2" : RL.Y2 = x2.InnerText
                Case "Rebar_steel" : MOD_Concrete.ReadRebarXML(x2, RL.R)
                Case "Placement" : RL.Placement = x2.InnerText
            End Select
        Next
        ' A zero clear cover falls back to c: a layer read with c = 50 and no cClear element ends
        ' with cCLEAR = 50. A nonzero cCLEAR, whether read here or set earlier, is kept.
        If RL.cCLEAR = 0 Then RL.cCLEAR = RL.c
    End Sub

    ''' <summary>
    ''' Turns steelbeam into a circular pipe of outer diameter D and wall th, working from the inner
    ''' diameter D − 2·th; E, Fy and the other material fields are not touched. With D = 100 and th
    ''' = 10 (inner diameter 80), before rounding: A ≈ 2827.43, I ≈ 2898119, r ≈ 32.02, S ≈ 57962
    ''' and Z ≈ 81333.3.
    ''' </summary>
    Public Sub CalculateSteelbeamPipe(ByRef steelbeam As MOD_SteelBeams.SteelBeam, ByVal D As Double, ByVal th As Double)
        ' Name and DES embed D and th as text, for example "Steel Pipe D=100,tp=10".
        steelbeam.Name = "Steel Pipe D=" & D & ",tp=" & th
        steelbeam.DES = "Steel Pipe D=" & D & ",tp=" & th
        steelbeam.Type = MOD_SteelBeams.SecType.Pipe
        steelbeam.D = D
        steelbeam.tP = th
        Dim Ac As Double
        Ac = Math.PI / 4 * (steelbeam.D ^ 2 - (steelbeam.D - 2 * steelbeam.tP) ^ 2)
        ' Decimal places come from the project's GeneralInfo: RoundA for area, RoundIX for inertia
        ' and elastic modulus, and RoundDX for radius and plastic modulus.
        steelbeam.A = Math.Round(Ac, MOD_3D_Project.Project3D.GeneralInfo.RoundA)
        Ac = Math.PI * (steelbeam.D ^ 4 - (steelbeam.D - 2 * steelbeam.tP) ^ 4) / 64
        steelbeam.Ixx = Math.Round(Ac, MOD_3D_Project.Project3D.GeneralInfo.RoundIX)
        steelbeam.Iyy = Math.Round(Ac, MOD_3D_Project.Project3D.GeneralInfo.RoundIX)
        ' The radius is taken from the already-rounded Ixx and A, and one value serves both axes
        ' because the tube is symmetric. With th = 0, both Ixx and A are zero and the result is
        ' NaN.
        Ac = Math.Round(Math.Sqrt(steelbeam.Ixx / steelbeam.A), MOD_3D_Project.Project3D.GeneralInfo.RoundDX)
        steelbeam.rX = Ac
        steelbeam.rY = Ac
        Ac = Math.PI * (steelbeam.D ^ 4 - (steelbeam.D - 2 * steelbeam.tP) ^ 4) / (32 * steelbeam.D)
        steelbeam.Sxx = Math.Round(Ac, MOD_3D_Project.Project3D.GeneralInfo.RoundIX)
        steelbeam.Syy = Math.Round(Ac, MOD_3D_Project.Project3D.GeneralInfo.RoundIX)
        ' Plastic modulus of a tube, (D³ − d³)/6: with D = 100 and d = 80, 1000000 − 512000 =
        ' 488000, and dividing by 6 gives about 81333.3.
        Ac = ((steelbeam.D ^ 3 - (steelbeam.D - 2 * steelbeam.tP) ^ 3) / 6)
        steelbeam.Zxx = Math.Round(Ac, MOD_3D_Project.Project3D.GeneralInfo.RoundDX)
        steelbeam.Zyy = Math.Round(Ac, MOD_3D_Project.Project3D.GeneralInfo.RoundDX)

    End Sub
End Module
