Imports Microsoft.VisualBasic.FileIO

Imports DevExpress.XtraEditors
Imports HelixPile.MOD_Struts
Imports DeepEx


Partial Module MOD_ImportFHWAdatabase


    ''' <summary>
    ''' Each field is converted only when its key is present. A null result leaves the beam's
    ''' existing value in place. Any exception is logged and swallowed, so the beam may come back
    ''' partly updated.
    ''' </summary>
    Private Sub SetHPilePropertiesFromFHWAFixed(ByRef myBeam As SteelBeam, sectionProps As Dictionary(Of String, Object))
        Try
            ' Use the proper unit conversion to get correct H-pile dimensions
            If sectionProps.ContainsKey("DepthSection") Then
                Dim depth = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                CDbl(sectionProps("DepthSection")),
                "tbl_DescriptionHPile", "dbl_DepthSection")
                If depth.HasValue Then myBeam.D = depth.Value
            End If

            If sectionProps.ContainsKey("FlangeWidth") Then
                Dim width = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                CDbl(sectionProps("FlangeWidth")),
                "tbl_DescriptionHPile", "dbl_FlangeWidth")
                If width.HasValue Then myBeam.bf = width.Value
            End If

            If sectionProps.ContainsKey("FlangeDepth") Then
                Dim flangeThickness = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                CDbl(sectionProps("FlangeDepth")),
                "tbl_DescriptionHPile", "dbl_FlangeDepth")
                If flangeThickness.HasValue Then myBeam.tf = flangeThickness.Value
            End If

            If sectionProps.ContainsKey("WebThickness") Then
                Dim webThickness = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                CDbl(sectionProps("WebThickness")),
                "tbl_DescriptionHPile", "dbl_WebThickness")
                If webThickness.HasValue Then myBeam.tw = webThickness.Value
            End If

            If sectionProps.ContainsKey("CrossSectionArea") Then
                Dim area = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                CDbl(sectionProps("CrossSectionArea")),
                "tbl_DescriptionHPile", "dbl_CrossSectionArea")
                If area.HasValue Then myBeam.A = area.Value
            End If

            ' Material properties conversion (MPa to kPa)
            If sectionProps.ContainsKey("SteelYieldStrength") Then
                Dim fy = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                CDbl(sectionProps("SteelYieldStrength")),
                "tbl_DescriptionHPile", "dbl_SteelYieldStrength")
                ' Zero or negative strengths are ignored. Only a positive converted value replaces
                ' Fy, scaled by 1000 (e.g. 345 becomes 345000).
                If fy.HasValue AndAlso fy.Value > 0 Then
                    myBeam.Fy = fy.Value * 1000  ' CONVERT MPa TO kPa
                End If
            End If

            If sectionProps.ContainsKey("SteelModulus") Then
                Dim modulus = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                CDbl(sectionProps("SteelModulus")),
                "tbl_DescriptionHPile", "dbl_SteelModulus")
                ' As with Fy, only a positive modulus replaces E. It is scaled by 1000, so 200000
                ' becomes 200000000.
                If modulus.HasValue AndAlso modulus.Value > 0 Then
                    myBeam.E = modulus.Value * 1000  ' CONVERT MPa TO kPa
                End If
            End If

            ' Estimate missing properties using proper H-beam relationships
            If myBeam.tf = 0 And myBeam.D > 0 And myBeam.bf > 0 Then
                ' Typical HP shapes: tw ≈ 60% of tf
                myBeam.tf = DingoImporter.GetFlangeThickness(myBeam)
                ' A web thickness already converted above is kept; otherwise, for example, tf = 1.5
                ' gives tw = 0.9.
                If myBeam.tw = 0 Then myBeam.tw = myBeam.tf * 0.6
            End If
            ' This runs after the estimate so that an estimated tf is reused. If tf is still 0, tw
            ' stays 0.
            If myBeam.tw = 0 Then
                myBeam.tw = myBeam.tf
            End If

            ' Calculate additional properties
            SetHsteelBeamProperties(myBeam)

        Catch ex As Exception
            Console.WriteLine($"Error setting H-pile properties: {ex.Message}")
        End Try
    End Sub
    ''' <summary>
    ''' Creates a steel pipe section for CUAHSS FHWA pile types.
    ''' Separated from foundation-level code to integrate with DeepEx's automatic 
    ''' pile generation system, which creates sections once per type and then 
    ''' generates individual piles based on that section.
    ''' </summary>
#Region "ForFHWAPilesnoSAP"
    ''' <summary>
    ''' Falls back to a 30 cm x 1.5 cm pipe when data is missing. Returns Nothing on any exception,
    ''' including CStr on a DBNull fill flag.
    ''' </summary>
    Private Function CreateSteelPipeSection(foundation As FHWAFoundation, targetUnitSystem As Integer) As ConcreteSection
        Try
            ' Create new section
            Dim pipeSection As New ConcreteSection(0)

            ' Create steel beam for pipe
            Dim myBeam As New SteelBeam() With {
            .Fy = Steel(0).Fb,  ' Yield strength in kPa
            .E = Math.Min(Steel(0).E, 200100),      ' Young's modulus  
            .Type = SteelType.PIPE
        }

            ' Set default pipe dimensions (will be overridden by FHWA data)
            Dim outerDiameter As Double = 30.0  ' cm
            Dim wallThickness As Double = 1.5   ' cm
            Dim hasWallThickness As Boolean = False
            Dim hasConcrete As Boolean = False

            ' Extract section properties from FHWA data
            If foundation.SectionProperties IsNot Nothing Then
                ' Get pipe diameter
                If foundation.SectionProperties.ContainsKey("OuterDiameter") Then
                    Dim diameterValue = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(foundation.SectionProperties("OuterDiameter")),
                    "tbl_DescriptionSteelPipe", "dbl_OuterDiameter")
                    If diameterValue.HasValue AndAlso diameterValue.Value > 0 Then
                        ' The converter yields metres. For example, 0.3239 m becomes 32.39 cm.
                        outerDiameter = diameterValue.Value * 100  ' Convert m to cm
                    End If
                End If

                ' Get wall thickness
                If foundation.SectionProperties.ContainsKey("WallThickness") Then
                    Dim thicknessValue = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(foundation.SectionProperties("WallThickness")),
                    "tbl_DescriptionSteelPipe", "dbl_WallThickness")
                    If thicknessValue.HasValue AndAlso thicknessValue.Value > 0 Then
                        wallThickness = thicknessValue.Value * 100  ' Convert m to cm
                        hasWallThickness = True
                    End If
                    ' This rounds whenever the key exists, even if conversion failed and the
                    ' default is still in use.
                    wallThickness = Math.Round(wallThickness, 4)

                End If

                ' Check for concrete fill
                If foundation.SectionProperties.ContainsKey("ConcreteFilledYN") Then
                    Dim concreteFilled = CStr(foundation.SectionProperties("ConcreteFilledYN")).ToUpper()
                    ' After upper-casing, only "Y" or "YES" mark the pipe as filled. Any other
                    ' text leaves it unfilled.
                    hasConcrete = (concreteFilled = "Y" Or concreteFilled = "YES")
                End If

                ' Get material properties if available
                If foundation.SectionProperties.ContainsKey("SteelYieldStrength") Then
                    Dim steelYield = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
            CDbl(foundation.SectionProperties("SteelYieldStrength")),
            "tbl_DescriptionSteelPipe",
            "dbl_SteelYieldStrength")
                    ' Check for null before comparison
                    If steelYield.HasValue AndAlso steelYield.Value > 0 Then
                        myBeam.Fy = steelYield.Value  ' kPa
                    End If
                End If

                If foundation.SectionProperties.ContainsKey("SteelModulus") Then
                    Dim steelModulus = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
            CDbl(foundation.SectionProperties("SteelModulus")),
            "tbl_DescriptionSteelPipe",
            "dbl_SteelModulus")
                    ' Check for null before comparison
                    If steelModulus.HasValue AndAlso steelModulus.Value > 0 Then
                        myBeam.E = steelModulus.Value  ' kPa
                        ' Data values are capped at the same 200100 ceiling as the default from
                        ' Steel(0).
                        myBeam.E = Math.Min(myBeam.E, 200100)
                    End If
                End If
            End If

            ' Calculate wall thickness from area if needed
            If Not hasWallThickness AndAlso foundation.SectionProperties?.ContainsKey("CrossSectionArea") Then
                Dim areaValue = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
            CDbl(foundation.SectionProperties("CrossSectionArea")),
            "tbl_DescriptionSteelPipe",
            "dbl_CrossSectionArea")
                If areaValue.HasValue AndAlso areaValue.Value > 0 Then
                    wallThickness = GetPipeThickness(outerDiameter, CDbl(areaValue.Value) * 10000)  ' Convert m2 to cm2
                End If
            End If

            ' Validate and set properties
            If wallThickness <= 0 Then wallThickness = 1.0  ' cm minimum

            ' Create steel beam properties
            myBeam.Name = $"CHS{outerDiameter * 10:F0}x{wallThickness * 10:F0}"
            ' The name is in millimetres. For example, 30 cm x 1.5 cm gives "CHS300x15".
            myBeam.tP = wallThickness
            ' tP is set before this call, and this call is the only step here that can set
            ' myBeam.D.
            InterfaceAdditionalFunctions.CalculateSteelbeamPipe(myBeam, outerDiameter, wallThickness)

            ' Configure pipe section
            pipeSection.SteelSecHasConc = hasConcrete

            ' Add steel element
            Dim newBm As New PositionedSteelBeam With {.BM = myBeam}
            pipeSection.SteelBMS = New List(Of PositionedSteelBeam) From {newBm}
            pipeSection.Type = ConcreteType.PILESTEELPIPE

            If hasConcrete Then
                ' This must stay after CalculateSteelbeamPipe because it reads myBeam.D. The core
                ' size is D minus both walls, so D 30 and tP 1.5 give 27.
                pipeSection.H = myBeam.D - 2 * myBeam.tP
                pipeSection.SteelSecHasConc = True
                pipeSection.Type = ConcreteType.PILESTEELPIPE
                pipeSection.SteelSecHasConc = True

                ' Get concrete strength if available
                If foundation.SectionProperties?.ContainsKey("ConcreteStrength") Then
                    Dim concreteStrength = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                CDbl(foundation.SectionProperties("ConcreteStrength")),
                "tbl_DescriptionSteelPipe",
                "dbl_ConcreteStrength")
                End If
            End If


            ' Assign name to the section
            pipeSection.Name = myBeam.Name

            ' Return the newly created section
            Return pipeSection

        Catch ex As Exception
            Console.WriteLine($"Error creating steel pipe section: {ex.Message}")
            Return Nothing
        End Try
    End Function

#End Region

#Region "DrilledshaftsectionFBE"
    ''' <summary>
    ''' Default diameter is 90 cm. Any UserDiameterCM above 0 overrides both the default and the
    ''' data, and -1 means none was given. iConc is passed by reference to the material setup.
    ''' Returns Nothing on any exception.
    ''' </summary>
    Private Function CreateDrilledShaftSection(ByRef P3 As Project3D_Deep, foundation As FHWAFoundation, targetUnitSystem As Integer, ByRef iConc As Integer, Optional UserDiameterCM As Double = -1) As ConcreteSection
        Try
            ' Initialize new section
            Dim drillSection As New ConcreteSection(0)

            ' Default dimensions
            Dim diameter As Double = 90.0  ' cm

            ' Extract diameter from FHWA data
            If foundation.SectionProperties IsNot Nothing AndAlso
           foundation.SectionProperties.ContainsKey("DiameterMain") Then
                Dim diameterValue = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                CDbl(foundation.SectionProperties("DiameterMain")),
                "tbl_DescriptionDrilledShaft",
                "dbl_DiameterMain")
                If diameterValue.HasValue AndAlso diameterValue.Value > 0 Then
                    diameter = diameterValue.Value * 100  ' Convert m to cm
                End If
            End If

            ' Override with user-specified diameter if provided
            If UserDiameterCM > 0 Then
                diameter = UserDiameterCM
            End If

            ' Configure drilled shaft section
            drillSection.H = diameter
            drillSection.Type = ConcreteType.PILEREINF
            ' The name is in millimetres, with GREEK_PHI as a prefix (90 cm gives "900mm").
            ' CreateAugerCastSection replaces that exact prefix, so both must change together.
            drillSection.Name = $"{GREEK_PHI}{diameter * 10:F0}mm"

            ' --- ADD BASE MAIN REINFORCEMENT (Required for FEM and structural validity) ---
            drillSection.RStop(0).N = 8
            drillSection.RStop(0).C = 9
            drillSection.RStop(0).R = Rebars(8)  ' Moderate base reinforcement
            drillSection.Sv = 15
            drillSection.Rv = Rebars(2)
            ' --- ADD CONCRETE MATERIAL ---
            ' Extract concrete strength and set material properties
            drillSection.ConcMatIndex = SetFHWAConcreteMaterialFixed(foundation, iConc, P3)

            ' --- IF DATA AVAILABLE, UPDATE REINFORCEMENT FROM FHWA ---
            ' Get reinforcement yield strength if available (but don't overwrite basic reinforcement layout)
            If foundation.SectionProperties IsNot Nothing Then
                ' Extract reinforcement total AREA from FHWA
                If foundation.SectionProperties.ContainsKey("ReinforcementTotalXArea") Then
                    Dim fhwaRebarArea = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(foundation.SectionProperties("ReinforcementTotalXArea")),
                    "tbl_DescriptionDrilledShaft",
                    "dbl_ReinforcementTotalXArea")

                    If fhwaRebarArea.HasValue AndAlso fhwaRebarArea.Value > 0 Then
                        ' Convert FHWA total area to number of bars
                        Dim singleBarArea As Double = drillSection.RStop(0).R.Ast
                        If singleBarArea > 0 Then
                            ' CInt rounds halves to even, so a ratio of 7.5 gives 8 and 6.5 gives
                            ' 6. The result is then clamped to 4..20. A ratio too large for
                            ' Integer throws before the clamp, and the section becomes Nothing.
                            Dim barCount As Integer = CInt(fhwaRebarArea.Value / singleBarArea)
                            drillSection.RStop(0).N = Math.Max(4, Math.Min(20, barCount))
                        End If
                    End If
                End If
            End If

            ' Get reinforcement yield strength if available
            If foundation.SectionProperties IsNot Nothing AndAlso
           foundation.SectionProperties.ContainsKey("ReinforcementYieldStrength") Then
                Dim rebarFy = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                CDbl(foundation.SectionProperties("ReinforcementYieldStrength")),
                "tbl_DescriptionDrilledShaft",
                "dbl_ReinforcementYieldStrength")

                ' Only log for information - the main bar count comes from total area conversion above
                If rebarFy.HasValue AndAlso rebarFy.Value > 0 Then
                    ' The yield strength is only written to the console. It changes nothing in the
                    ' section.
                    Console.WriteLine($"Rebar yield strength: {rebarFy.Value} MPa")
                End If
            End If

            ' --- CALCULATE CONCRETE AREA ---
            drillSection.A = drillSection.ReturnGrossConcreteArea(0)

            ' --- CALCULATE REINFORCEMENT AREAS ---
            drillSection.SetReinforcementLayerAreas()

            ' Section already named above with diameter

            ' Return the newly created section
            Return drillSection

        Catch ex As Exception
            Console.WriteLine($"Error creating drilled shaft section: {ex.Message}")
            Return Nothing
        End Try
    End Function
#End Region

#Region "Auger Cast"

    ''' <summary>
    ''' Builds a drilled shaft with no user diameter and then adapts it. If the shaft build fails,
    ''' this returns Nothing.
    ''' </summary>
    Private Function CreateAugerCastSection(foundation As FHWAFoundation, targetUnitSystem As Integer,
                                        ByRef iConc As Integer, ByRef P3 As Project3D_Deep) As ConcreteSection
        Dim augerSection As ConcreteSection = CreateDrilledShaftSection(P3, foundation, targetUnitSystem, iConc)
        If augerSection IsNot Nothing Then
            ' For example, the drilled-shaft name with 900mm becomes "AC-900mm".
            augerSection.Name = augerSection.Name.Replace(GREEK_PHI, "AC-")

            ' Auger cast typically uses lighter reinforcement
            augerSection.RStop(0).N = Math.Max(4, augerSection.RStop(0).N \ 2)

        End If
        Return augerSection
    End Function

#End Region
#Region "TimberSectionFBE"

    ''' <summary>
    ''' Returns one section for a uniform pile or two (top, then tip) for a tapered pile. Errors are
    ''' logged, and a 30 cm fallback section is added in their place.
    ''' </summary>
    Private Function CreateTimberSections(foundation As FHWAFoundation, targetUnitSystem As Integer) As List(Of ConcreteSection)
        Dim sections As New List(Of ConcreteSection)
        Try
            ' Initialize diameter variables with defaults
            Dim topDiameter As Double = 30.0 ' cm
            Dim tipDiameter As Double = 30.0 ' cm

            ' Flags to track if we have specific diameters from the database
            Dim hasSpecificTopDiameter As Boolean = False
            Dim hasSpecificTipDiameter As Boolean = False

            ' Debug - print all available section properties
            If foundation.SectionProperties IsNot Nothing Then
                Console.WriteLine($"Timber pile {foundation.PileDesignation} section properties count: {foundation.SectionProperties.Count}")
                For Each prop In foundation.SectionProperties
                    Console.WriteLine($"  Property: {prop.Key} = {prop.Value}")
                Next
            End If

            ' Find top and tip diameters with direct database access
            If foundation.SectionProperties IsNot Nothing Then
                If foundation.SectionProperties.ContainsKey("TopDiameter") Then
                    Dim topDiam As Object = foundation.SectionProperties("TopDiameter")
                    ' DBNull is checked first because CDbl on DBNull throws.
                    If topDiam IsNot Nothing AndAlso Not IsDBNull(topDiam) Then
                        Dim topDiamValue = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(topDiam),
                    "tbl_DescriptionTimber",
                    "dbl_TopDiameter")
                        If topDiamValue.HasValue AndAlso topDiamValue.Value > 0 Then
                            ' Converts metres to centimetres at one decimal. For example, 0.3048 m
                            ' becomes 30.5 cm.
                            topDiameter = Math.Round(topDiamValue.Value * 100, 1)  ' Convert m to cm and round to 1 decimal
                            hasSpecificTopDiameter = True
                            Console.WriteLine($"Converted timber top diameter: {topDiam} mm -> {topDiameter} cm")
                        End If
                    End If
                End If

                If foundation.SectionProperties.ContainsKey("TipDiameter") Then
                    Dim tipDiam As Object = foundation.SectionProperties("TipDiameter")
                    If tipDiam IsNot Nothing AndAlso Not IsDBNull(tipDiam) Then
                        Dim tipDiamValue = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(tipDiam),
                    "tbl_DescriptionTimber",
                    "dbl_TipDiameter")
                        If tipDiamValue.HasValue AndAlso tipDiamValue.Value > 0 Then
                            tipDiameter = Math.Round(tipDiamValue.Value * 100, 1)  ' Convert m to cm and round to 1 decimal
                            hasSpecificTipDiameter = True
                            Console.WriteLine($"Converted timber tip diameter: {tipDiam} mm -> {tipDiameter} cm")
                        End If
                    End If
                End If
            Else
                Console.WriteLine($"Warning: No section properties found for timber pile {foundation.PileDesignation}")
            End If

            ' Ensure reasonable diameters (timber piles typically 30-60cm)
            If topDiameter < 15 Then topDiameter = 30
            If topDiameter > 80 Then topDiameter = 60
            If tipDiameter < 15 Then tipDiameter = 30
            If tipDiameter > 80 Then tipDiameter = 60

            ' Only create two sections if we have different top and tip diameters
            Dim significantDifference As Boolean = False
            ' A taper needs both diameters from the data. A default on either side always yields a
            ' uniform pile.
            If hasSpecificTopDiameter AndAlso hasSpecificTipDiameter Then
                ' The comparison uses the clamped values. For example, 35.6 and 20.3 give a taper,
                ' while 30.0 and 31.5 do not.
                significantDifference = (Math.Abs(tipDiameter - topDiameter) > 2.0) ' More than 2cm difference
            End If

            If hasSpecificTopDiameter AndAlso hasSpecificTipDiameter AndAlso significantDifference Then
                ' Create tapered pile with A-series and B-series sections
                Console.WriteLine($"Creating tapered timber pile {foundation.PileDesignation}: Top = {topDiameter * 10} mm, Tip = {tipDiameter * 10} mm")

                ' Create top section (A-series)
                Dim topSection As ConcreteSection = CreateSingleTimberSection(foundation, topDiameter,
                                                                         $"Timber-Top-{topDiameter * 10:F0}mm")
                ' Top is added before tip, so index 0 is the top section. If either build fails,
                ' the list holds only one section.
                If topSection IsNot Nothing Then
                    sections.Add(topSection)
                End If

                ' Create tip section (B-series)
                Dim tipSection As ConcreteSection = CreateSingleTimberSection(foundation, tipDiameter,
                                                                          $"Timber-Tip-{tipDiameter * 10:F0}mm")
                If tipSection IsNot Nothing Then
                    sections.Add(tipSection)
                End If

                Console.WriteLine($"Created {sections.Count} timber sections for tapered pile {foundation.PileDesignation}")
            Else
                ' Create single uniform pile
                Console.WriteLine($"Creating uniform timber pile {foundation.PileDesignation}: Diameter = {topDiameter * 10} mm")

                ' Use the top diameter (or the first available diameter) for uniform piles
                Dim uniformSection As ConcreteSection = CreateSingleTimberSection(foundation, topDiameter,
                                                                             $"Timber-{topDiameter * 10:F0}mm")
                If uniformSection IsNot Nothing Then
                    sections.Add(uniformSection)
                End If
            End If

            Return sections

        Catch ex As Exception
            Console.WriteLine($"Error creating timber sections for {foundation.PileDesignation}: {ex.Message}")

            ' Emergency fallback - create a single section with default dimensions (30 cm)
            Dim emergencySection As ConcreteSection = CreateSingleTimberSection(foundation, 30.0, "Timber-Default-300mm")
            If emergencySection IsNot Nothing Then
                sections.Add(emergencySection)
            End If

            Return sections
        End Try
    End Function
    ''' <summary>
    ''' Creates a single timber section with the specified diameter
    ''' </summary>
    Private Function CreateSingleTimberSection(foundation As FHWAFoundation, diameter As Double, sectionName As String) As ConcreteSection
        Try
            ' Initialize new section
            Dim timberSection As New ConcreteSection(0)

            ' Configure as timber section with specified diameter
            timberSection.H = diameter
            ' ConcMatIndex and TimberMatIndex are both fixed at 0. Every timber section therefore
            ' points to the same material slot.
            timberSection.Type = ConcreteType.PILETIMBER
            timberSection.Name = sectionName
            timberSection.ConcMatIndex = 0

            ' Set minimal reinforcement for timber (not typically used)
            timberSection.RStop(0).N = 0
            timberSection.RSbot(0).N = 0
            timberSection.Sv = 0
            timberSection.Rv = Rebars(0)

            ' Calculate gross area for design
            timberSection.A = (diameter ^ 2) * Math.PI / 4

            ' Set timber material properties before we lose access to the foundation data
            timberSection.TimberMatIndex = 0
            ' This overwrites Project3D.Timber(0), so the material left there is the one from the
            ' last foundation passed in.
            ModifyTimberForTimber(timberSection.TimberMatIndex, foundation)

            Console.WriteLine($"Created timber section: {timberSection.Name} with diameter {diameter} m")
            Return timberSection

        Catch ex As Exception
            Console.WriteLine($"Error creating single timber section: {ex.Message}")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Configures the timber material properties based on FHWA data
    ''' </summary>
    Private Sub ModifyTimberForTimber(concIndex As Integer, foundation As FHWAFoundation)
        Try
            ' Default timber properties
            ' This is important - override any default values that might not be appropriate
            Project3D.Timber(concIndex).Name = "Timber-DF"
            Project3D.Timber(concIndex).Fc = 23.0  ' Default 23 MPa
            Project3D.Timber(concIndex).Fb = 35.0  ' Default is higher in bending
            Project3D.Timber(concIndex).Fv = 2.6   ' Default horizontal shear
            Project3D.Timber(concIndex).E = 12000.0  ' Default modulus is 12000 MPa
            ' Ft is set only when its array already exists. Otherwise it is left untouched.
            If Project3D.Timber(concIndex).Ft IsNot Nothing Then
                Project3D.Timber(concIndex).Ft(0) = 40.0  ' Default tension value
            End If
            Project3D.Timber(concIndex).FcTP = 100.0  ' Default tip bearing
            Project3D.Timber(concIndex).v = 0.35     ' Default Poisson's ratio
            Project3D.Timber(concIndex).g = 5.5      ' Default unit weight kN/m³

            ' Set strain limits to standard values
            Project3D.Timber(concIndex).eru = 0.01

            ' Extract values from FHWA data if available
            If foundation.SectionProperties IsNot Nothing Then
                ' Strength (ultimate compressive strength)
                If foundation.SectionProperties.ContainsKey("Strength") Then
                    Dim strengthValue = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(foundation.SectionProperties("Strength")),
                    "tbl_DescriptionTimber",
                    "dbl_Strength")
                    ' Zero, negative or unconvertible values leave the default Fc of 23.
                    If strengthValue.HasValue AndAlso strengthValue.Value > 0 Then
                        Project3D.Timber(concIndex).Fc = strengthValue.Value
                    End If
                End If

                ' Modulus (Young's modulus)
                If foundation.SectionProperties.ContainsKey("Modulus") Then
                    Dim modulusValue = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(foundation.SectionProperties("Modulus")),
                    "tbl_DescriptionTimber",
                    "dbl_Modulus")
                    If modulusValue.HasValue AndAlso modulusValue.Value > 0 Then
                        Project3D.Timber(concIndex).E = modulusValue.Value
                    End If
                End If

                ' Unit weight
                If foundation.SectionProperties.ContainsKey("UnitWeight") Then
                    Dim unitWeightValue = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(foundation.SectionProperties("UnitWeight")),
                    "tbl_DescriptionTimber",
                    "dbl_UnitWeight")
                    If unitWeightValue.HasValue AndAlso unitWeightValue.Value > 0 Then
                        Project3D.Timber(concIndex).g = unitWeightValue.Value
                        Console.WriteLine($"Converted timber unit weight: {foundation.SectionProperties("UnitWeight")} → {unitWeightValue.Value} kN/m³")
                    End If
                End If
            End If

            ' Set bending and shear strengths based on compressive strength
            ' These are typically proportional to the compressive strength
            Project3D.Timber(concIndex).Fb = Project3D.Timber(concIndex).Fc
            ' This must follow the Fb assignment. For example, Fc 23 gives Fb 23 and Fv 5.75.
            Project3D.Timber(concIndex).Fv = 0.25 * Project3D.Timber(concIndex).Fb

            Console.WriteLine($"Final timber material properties: fc={Project3D.Timber(concIndex).Fc / 1000} MPa, " &
                             $"E={Project3D.Timber(concIndex).E / 1000000} GPa, " &
                             $"γ={Project3D.Timber(concIndex).g} kN/m³")
        Catch ex As Exception
            Console.WriteLine($"Error setting timber material properties: {ex.Message}")
        End Try

    End Sub
#End Region

End Module
