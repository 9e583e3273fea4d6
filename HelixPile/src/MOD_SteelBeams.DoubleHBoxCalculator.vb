Partial Module MOD_SteelBeams
    ''' <summary>
    ''' The structure is passed ByRef so the writes reach the caller's variable; ByVal would only
    ''' fill a copy. D, tf, bf and tw must be set before the call, and T is overwritten here.
    ''' </summary>
    Public Sub SetHsteelBeamProperties(ByRef s As SteelBeam)
        ' This is a method to set the properties of the steel section based on the name of the section.
        'For, example if you create an instance of the steel type and call it "s" then as properties,
        'example s.name = "W6x9"
        'For I beams
        ' The rest of the properties are set based on the name of the steel section.
        s.T = s.D - 2.0 * s.tf
        ' Two full flanges plus the web between them. For example, D = 10, tf = 0.5, bf = 6 and tw
        ' = 0.3 give T = 9 and A = 6 + 2.7 = 8.7.
        s.A = s.tf * s.bf * 2.0 + s.T * s.tw
        ' Removes the region beside the web, of combined width bf - tw and height T, from the bf
        ' by D envelope.
        s.Ixx = RectIxx(s.bf, s.D) - RectIxx(s.bf - s.tw, s.T)
        s.Iyy = 2.0 * RectIxx(s.tf, s.bf) + RectIxx(s.T, s.tw)
        ' Divides by the distance to the extreme fibre. D = 0 gives Infinity or NaN in Double
        ' arithmetic, not an exception.
        s.Sxx = s.Ixx / (0.5 * s.D)
        s.Syy = s.Iyy / (0.5 * s.bf)
        s.Zxx = RectZxx(s.bf, s.D) - RectZxx(s.bf - s.tw, s.T)
        s.Zyy = 2.0 * RectZxx(s.tf, s.bf) + RectZxx(s.T, s.tw)

        'Torsion constants
        s.J = (2.0 * s.bf * s.tf ^ 3 + s.T * s.tw ^ 3) / 3.0
        ' A of zero gives Infinity or NaN, and a negative ratio gives NaN, with no exception
        ' raised.
        s.rX = Math.Sqrt(s.Ixx / s.A)
        s.rY = Math.Sqrt(s.Iyy / s.A)
        s.rT = Math.Sqrt(s.J / s.A)
        s.Cw = s.Iyy * (s.D - s.tf) ^ 2 / 4.0

    End Sub

    Public Class DoubleHBoxCalculator
        ''' <summary>
        ''' Calculates box section properties from a double H section formed by welding two H sections back-to-back
        ''' </summary>
        ''' <param name="baseSection">The H section to be duplicated and used as the basis for the box section</param>
        ''' <param name="hasWeldedConnection">Indicates whether the two H sections are welded together</param>
        ''' <returns>A new SteelBeam representing the box section</returns>
        Public Shared Function CalculateDoubleHBoxSection(baseSection As SteelBeam, Optional hasWeldedConnection As Boolean = True) As SteelBeam

            ' Initialize the new box section with base properties
            Dim boxSection As SteelBeam = New SteelBeam With {
            .E = baseSection.E,
            .Fy = baseSection.Fy,
            .Standard = baseSection.Standard,
            .MyColor = baseSection.MyColor,
            .IsCustom = True,
            .IsComposite = False,
            .Type = baseSection.Type,
            .IsWelded = hasWeldedConnection,
            .DES = "2" & baseSection.DES & "BOX",
            .Name = "Box from 2-" & baseSection.Name,
            .Section = "BOX"
        }

            ' Calculate basic geometric properties
            CalculateBoxGeometry(boxSection, baseSection)

            ' Calculate section properties
            CalculateBoxSectionProperties(boxSection, baseSection)

            ' Calculate strength-related properties
            CalculateBoxStrengthProperties(boxSection, baseSection)

            ' The result is a new value, and the base section is left untouched.
            Return boxSection
        End Function

        ''' <summary>
        ''' Calculates the basic geometric dimensions for the box section
        ''' </summary>
        Private Shared Sub CalculateBoxGeometry(ByRef boxSection As SteelBeam, baseSection As SteelBeam)
            ' The box section has the same total height as the H section
            boxSection.D = baseSection.D
            ' Width is doubled (two webs)
            boxSection.bf = 2 * baseSection.bf
            ' Flange thickness remains the same
            boxSection.tf = baseSection.tf
            ' Web thickness remains the same
            boxSection.tw = baseSection.tw
            ' Average thickness (approximation)
            boxSection.T = baseSection.T
            ' Fillet radius
            boxSection.k = baseSection.k

            ' Area is doubled
            boxSection.A = 2 * baseSection.A
            ' Weight per unit length is doubled
            boxSection.W = 2 * baseSection.W
        End Sub

        ''' <summary>
        ''' Calculates section properties (moments of inertia, section moduli)
        ''' </summary>
        Private Shared Sub CalculateBoxSectionProperties(ByRef boxSection As SteelBeam, baseSection As SteelBeam)
            ' Store local copies of dimensions for readability
            Dim d As Double = boxSection.D
            ' w is the box width already doubled in CalculateBoxGeometry, so this sub must run
            ' after the geometry step.
            Dim w As Double = boxSection.bf
            Dim tf As Double = boxSection.tf

            ' Calculate web height (inner depth)
            Dim h As Double = d - 2 * tf
            ' Calculate web width (inner width)
            Dim wt As Double = w - 2 * tf

            ' Calculate outer box moment of inertia about X-axis
            Dim Ix_Outer As Double = (w * d ^ 3) / 12

            ' Calculate inner void
            Dim Ix_Inner As Double = (wt * h ^ 3) / 12

            ' Final Ix accounts for the voided box
            boxSection.Ixx = Ix_Outer - Ix_Inner

            ' For Iy, calculate the moment of inertia about the y-axis
            ' For two webs and two flanges back to back
            Dim distance_from_axis As Double = (baseSection.bf - baseSection.tw / 2)

            Dim Iy_Outer As Double = (d * w ^ 3) / 12
            Dim Iy_Inner As Double = (h * wt ^ 3) / 12

            ' Net Iy for the welded double-H box
            boxSection.Iyy = Iy_Outer - Iy_Inner

            ' Add distance-based inertia of the webs
            For i = 0 To 1
                ' The two webs sit symmetrically at plus and minus the distance. The sign vanishes
                ' when squared, so each pass adds the same amount. With bf = 6 and tw = 0.3, the
                ' distance is 5.85.
                Dim d_dist As Double = If(i = 0, -distance_from_axis, distance_from_axis)
                ' Include both bending (I_local) and translational (A·d²) components
                Dim I_local As Double = baseSection.T * baseSection.tw ^ 3 / 12
                ' Area of one web strip between the fillets.
                Dim A_local As Double = baseSection.T * baseSection.tw
                boxSection.Iyy += I_local + A_local * d_dist ^ 2
            Next

            ' Calculate section moduli
            boxSection.Sxx = boxSection.Ixx / (d / 2)
            ' The extreme fibre about Y is half the doubled box width.
            boxSection.Syy = boxSection.Iyy / (w / 2)

            ' Calculate radii of gyration
            boxSection.rX = Math.Sqrt(boxSection.Ixx / boxSection.A)
            boxSection.rY = Math.Sqrt(boxSection.Iyy / boxSection.A)
            ' This is the polar radius, equal to Sqrt((Ixx + Iyy) / A), and it is not derived from
            ' J.
            boxSection.rT = Math.Sqrt(boxSection.rX ^ 2 + boxSection.rY ^ 2)

            ' Calculate torsional properties
            CalculateBoxTorsionalProperties(boxSection, baseSection)

            ' Zxx and Zyy set here are read by CalculateBoxStrengthProperties, which the caller
            ' runs after this sub.
            CalculateBoxPlasticModuli(boxSection, baseSection)

        End Sub

        ''' <summary>
        ''' Calculates torsional properties for the box section
        ''' </summary>
        Private Shared Sub CalculateBoxTorsionalProperties(ByRef boxSection As SteelBeam, baseSection As SteelBeam)
            ' Approximate torsional constant (J)
            ' For a thin-walled closed section, J = 4A²t/p
            ' Where A is the enclosed area, t is the thickness, and p is the perimeter

            Dim d As Double = boxSection.D
            Dim w As Double = boxSection.bf
            Dim tf As Double = boxSection.tf

            ' Inner dimensions of the box
            Dim h As Double = d - 2 * tf
            ' The enclosed area and perimeter below use centreline sizes d - tf and w - tf. For
            ' example, d = 10, w = 12 and tf = 0.5 give 9.5 by 11.5, an area of 109.25, a
            ' perimeter of 42 and J of about 568.
            Dim wt As Double = w - 2 * tf

            ' Enclosed area of the box (using centerline distances)
            Dim A_enclosed As Double = (h + tf) * (wt + tf)

            ' Perimeter of the box (using centerline distances)
            Dim perimeter As Double = 2 * ((h + tf) + (wt + tf))

            ' Approximate J for the box
            boxSection.J = 4 * A_enclosed ^ 2 * tf / perimeter

            ' Warping constant for closed sections is minimal
            boxSection.Cw = 0
        End Sub

        ''' <summary>
        ''' Calculates plastic section moduli
        ''' </summary>
        Private Shared Sub CalculateBoxPlasticModuli(ByRef boxSection As SteelBeam, baseSection As SteelBeam)
            ' Plastic section modulus about x-axis (Zxx)
            ' This is calculated as the moment of the area above the neutral axis
            ' For a box section, we can approximate as the area times the distance to centroid

            Dim d As Double = boxSection.D
            Dim w As Double = boxSection.bf
            Dim tf As Double = boxSection.tf

            ' Area above neutral axis (half the section)
            Dim Ax_half As Double = w * d / 2 - (w - 2 * tf) * (d / 2 - tf)
            Ax_half += baseSection.tw * d / 4
            Dim yShift As Double = d / 4
            ' Each half's centroid is taken as d/4 from the axis, so Zxx equals Ax_half times d/2.
            boxSection.Zxx = 2 * Ax_half * yShift

            ' Plastic section modulus about y-axis (Zyy)
            Dim Ay_half As Double = d * w / 2 - (d - 2 * tf) * (w / 2 - tf)
            Ay_half += baseSection.T * baseSection.tw
            Dim xShift As Double = w / 4
            ' Same scheme about Y, with the lever arm taken as a quarter of the box width.
            boxSection.Zyy = 2 * Ay_half * xShift

        End Sub

        ''' <summary>
        ''' Calculates strength properties based on compactness and buckling criteria
        ''' </summary>
        Private Shared Sub CalculateBoxStrengthProperties(ByRef boxSection As SteelBeam, baseSection As SteelBeam)
            ' Calculate plastic moments
            boxSection.Mpls_xx = boxSection.Zxx * boxSection.Fy
            ' The units follow those of Z and Fy. Zero Fy gives zero moments.
            boxSection.Mpls_yy = boxSection.Zyy * boxSection.Fy

            ' Calculate elastic moments (approximate in absence of buckling limits)
            boxSection.Mel_xx = boxSection.Sxx * boxSection.Fy
            ' Needs Sxx and Syy, so section properties must be computed before this step.
            boxSection.Mel_yy = boxSection.Syy * boxSection.Fy

            ' Set compactness flags based on width-to-thickness ratios
            CheckBoxCompactness(boxSection)
        End Sub

        ''' <summary>
        ''' Determines compactness of box section elements
        ''' </summary>
        Private Shared Sub CheckBoxCompactness(ByRef boxSection As SteelBeam)
            ' Web compactness check
            Dim web_ratio As Double = (boxSection.D - 2 * boxSection.tf) / boxSection.tf
            ' For example, E = 29000 and Fy = 50 give a limit of about 26.97 and a noncompact
            ' bound of about 37.76. If Fy is zero, the limit is Infinity and the web is always
            ' rated compact.
            Dim web_limit As Double = 1.12 * Math.Sqrt(boxSection.E / boxSection.Fy)

            If web_ratio <= web_limit Then
                ' The codes are 0 for compact, 1 for noncompact and 2 for slender. The B field
                ' always receives the same code here.
                boxSection.WebIsCompact = 0 ' Compact
                boxSection.WebIsCompactB = 0
            ElseIf web_ratio <= 1.4 * web_limit Then
                boxSection.WebIsCompact = 1 ' Noncompact
                boxSection.WebIsCompactB = 1
            Else
                boxSection.WebIsCompact = 2 ' Slender
                boxSection.WebIsCompactB = 2
            End If

            ' Flange compactness check
            Dim flange_ratio As Double = (boxSection.bf - 2 * boxSection.tf) / boxSection.tf
            ' Uses the same limit as the web. The ratio is taken on the doubled box width.
            Dim flange_limit As Double = 1.12 * Math.Sqrt(boxSection.E / boxSection.Fy)

            If flange_ratio <= flange_limit Then
                boxSection.FlangeIsCompact = 0 ' Compact
                boxSection.FlangeIsCompactB = 0
            ElseIf flange_ratio <= 1.4 * flange_limit Then
                boxSection.FlangeIsCompact = 1 ' Noncompact
                boxSection.FlangeIsCompactB = 1
            Else
                boxSection.FlangeIsCompact = 2 ' Slender
                boxSection.FlangeIsCompactB = 2
            End If
        End Sub

        ''' <summary>
        ''' Validates input parameters and returns any issues found
        ''' </summary>
        Public Shared Function ValidateInputs(baseSection As SteelBeam) As String
            Dim validationErrors As List(Of String) = New List(Of String)

            ' Zero fails these checks. A NaN dimension passes them, because every comparison with
            ' NaN is False.
            If baseSection.bf <= 0 OrElse baseSection.D <= 0 Then
                validationErrors.Add("Base section dimensions must be positive")
            End If

            If baseSection.tf <= 0 OrElse baseSection.tw <= 0 Then
                validationErrors.Add("Base section thicknesses must be positive")
            End If

            If baseSection.A <= 0 Then
                validationErrors.Add("Base section area must be positive")
            End If

            ' Check for potential warping issues with wide flanges separated by small webs
            If baseSection.bf < baseSection.D / 4 Then
                ' Warnings share the list with errors, so a non-empty return may hold only this
                ' warning.
                validationErrors.Add("Warning: Flange width is very small compared to depth - check if suitable for box construction")
            End If

            If validationErrors.Count > 0 Then
                Return String.Join(vbCrLf, validationErrors)
            End If

            Return String.Empty
        End Function

        ''' <summary>
        ''' Helper method to determine the internal dimensions of the box
        ''' </summary>
        Public Shared Function GetInternalBoxDimensions(baseSection As SteelBeam) As (height As Double, width As Double)
            ' Height is the same as base section depth minus twice the flange thickness
            Dim height As Double = baseSection.D - 2 * baseSection.tf

            ' Width is twice the base section width minus twice the flange thickness
            Dim width As Double = 2 * baseSection.bf - 2 * baseSection.tf

            ' These match h and wt used in the property calculations. For example, D = 10, bf = 6
            ' and tf = 0.5 give a height of 9 and a width of 11.
            Return (height, width)
        End Function
    End Class

    ''' <summary>
    ''' This is a value type, so assignment and ByVal passing copy every field. That is why the box
    ''' helpers take it ByRef and why the caller's base section is never changed by the calculator.
    ''' </summary>
    Public Structure SteelBeam
        '********************************************************************************
        '** Setting class of shape STEEL
        '********************************************************************************
        '   * This class is made to define the steel shape of the bridge pier
        '   * Usually this shape is WT, WF(I shaped) or L
        '   *
        '   * I will write here comments to help this code to be understandable
        '   * for all people that will want to use this script
        Public DES As String  ' The designation or code name of the section in database
        Public Name As String
        ''' <summary>
        ''' The box calculator sets this to "BOX".
        ''' </summary>
        Public Section As String    ' Typically the section type like L, C, W, BOX
        Public Type As Integer
        Public IsCustom As Boolean  ' Whether the section is formed by bolted or welded plates
        Public IsComposite As Boolean
        ''' <summary>
        ''' Holds the 0, 1 or 2 code set by CheckBoxCompactness.
        ''' </summary>
        Public WebIsCompact As Integer
        Public WebIsCompactB As Integer
        Public FlangeIsCompact As Integer
        Public FlangeIsCompactB As Integer
        Public MyColor As System.Drawing.Color 'Color is the color it RGB format as (R,G,B) triplet
        Public Rotation As Double  ' Sometime the section has to be rotated to change the way it is connected
        Public IsFlat As Boolean   ' Only for plates, true if they are flat.
        Public E As Double  ' Tension/Compression modulus of elasticity
        Public Ixx As Double ' Moment of Inertia in of X-X axies
        Public Iyy As Double ' Moment of Inertia in of Y-Y axies
        Public Sxx As Double ' Elastic Section modulus in of X-X axies
        Public Syy As Double ' Elastic Section modulus in of Y-Y axies
        Public A As Double   ' Cross Sectional Area of Steel
        Public D As Double    ' Depth of Steel Section
        Public tP As Double    ' Thickness of Plate (if formed by plates)
        Public bf As Double    ' Breadth of flange of Steel Section
        Public tf As Double    ' Thickness of flange
        Public tw As Double  ' Thickness of web of steel section
        Public T As Double   ' Dist. between the fillets of the web and flange - AISC Manual
        Public k As Double   ' Distance the flange-web toe of fillet of rolled beams - AISC Manual
        Public Fy As Double  ' Yield Stress of Steel
        Public Fall As Double ' Allowable Stress of Steel
        Public Fmax As Double ' Determined Stress of Steel
        Public rX As Double  ' r=sqrt(Ixx/A) Radius of gyration for Ixx
        Public rY As Double  'r=sqrt(Iyy/A) Radius of gyration for Iyy
        Public rT As Double  'Torsional radius of gyration'used to calculate the torsional stress
        Public J As Double    ' Saint Venant's Torsional Constant
        Public W As Double    ' Weight/Unit length of the Steel Section
        Public Cw As Double   ' Warping constant of Element
        Public Zxx As Double  ' Plastic Modulus of Section about X-X axis
        Public Zyy As Double  ' Plastic Modulus of Section about Y-Y axis
        Public Standard As Integer    ' AISC Standard 0, BS4 1, EurpNORM 2)
        Public UserDefinedProperties As Boolean
        Public IsWelded As Boolean
        Public IsColdFormed As Boolean
        Public Isr_xx As Double
        Public Isr_yy As Double
        Public Ic_xx As Double
        Public Ic_yy As Double
        Public Asr As Double
        Public Ac As Double
        Public fc As Double
        Public Ec As Double
        Public Mpls_xx As Double
        Public Mpls_yy As Double
        Public Mel_xx As Double
        Public Mel_yy As Double
        Public Erebar As Double
        Public FyRebar As Double
        Public IsEncased As Boolean
    End Structure

    Public Structure Beam_Check
        Public S As MOD_Struts.Strut
        Public AnA As Double
        Public AnB As Double
        Public UseAngleA As Boolean
        Public IncludeWeight As Boolean
        Public Lx As Double
        Public Ly As Double
        Public Lb As Double
        Public Ltotal As Double
        Public Cb As Double
        Public CmX As Double
        Public CmY As Double
        Public Kx As Double
        Public Ky As Double
        Public StressCheck As Double ' Ok<1 Else Not so good
        Public Fa As Double  ' Allowable Axial Stress
        Public Fbx As Double ' Allowable Bending Stress in X axis
        Public Fby As Double ' Allowable Bending Stress in Y axis
        Public Pa As Double  ' Allowable Axial Load
        Public MaX As Double ' Allowable Bending Moment in X axis
        Public MaY As Double ' Allowable Bending Moment in Y axis
        Public SteelCode As String
        Public SteelIndex As Integer  'AASHTO/AISC  -AASHTO for bridge design, AISC for buildings
        Public VcapXX As Double  'Shear Force capacity in X axies (always less than Y)
        Public VcapYY As Double  ' Shear Force capacity in Y axies
        Public StressCheckV As Double  'Shear Force check
        Public TypeAASHTO As Integer 'check ASD means 1 and LFRD means O'
        Public IsEQK As Boolean 'flag absolutely important : If the stresses have to be taken
        'in account  in case of hazards. This is important because redundancy reduces the allowable stress ratio
        'if an analysis with hazards is done.
        Public HasOverstress As Boolean
        Public Overstress As Double
    End Structure
End Module
