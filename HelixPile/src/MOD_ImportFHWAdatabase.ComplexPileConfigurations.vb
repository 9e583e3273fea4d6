Imports System.Data.OleDb

Partial Module MOD_ImportFHWAdatabase

#Region "Complex pile Configurations"


    Private Function CreateStepTaperPileFromFHWA(foundation As MOD_ImportFHWAdatabase.FHWAFoundation) As List(Of ConcreteSection)
        Dim pileSections As New List(Of ConcreteSection)

        Try
            ' For comprehensive step taper implementation, we need to create multiple 
            ' concrete sections with different diameters and thicknesses, combined with steel tubes

            ' Extract the FHWA step taper parameters (diameter converted from m to cm)
            Dim topDiameterCm As Double = If(foundation.StepTaperDiameter.HasValue, foundation.StepTaperDiameter.Value, 0.4064) * 100.0
            Dim topThicknessCm As Double = If(foundation.StepTaperGauge.HasValue, foundation.StepTaperGauge.Value, 2.5)
            ' Only "Y" in either case counts as filled; a missing value gives False.
            Dim concreteFilledYN As Boolean = If(foundation.StepTaperConcreteFilledYN?.ToUpper() = "Y", True, False)
            Dim stepTaperModulus As Double = If(foundation.StepTaperModulus.HasValue, foundation.StepTaperModulus.Value, 200000.0)

            ' Convert pile length to meters for calculations
            Dim pileLengthM As Double = If(foundation.Length.HasValue, foundation.Length.Value / 1000.0, 0.0)
            If pileLengthM <= 0 Then
                ' Abs makes the order of ground and tip elevation irrelevant; the difference is
                ' divided by 1000, like Length.
                pileLengthM = Math.Abs((If(foundation.GroundElevation.HasValue, foundation.GroundElevation.Value, 0.0) -
                                If(foundation.TipElevation.HasValue, foundation.TipElevation.Value, 0.0)) / 1000.0)
            End If

            ' Calculate number of 12-foot (3.66m) sections needed
            Dim numSections As Integer = CInt(pileLengthM / 3.66)
            ' Guarantees at least one section even when length and elevations are missing and
            ' pileLengthM is 0.
            numSections = Math.Max(numSections, 1)

            ' Log the details
            Console.WriteLine($"Creating {numSections} step taper sections for {foundation.PileDesignation}")
            Console.WriteLine($"  Total Length: {pileLengthM:F2} m")
            Console.WriteLine($"  FHWA Top Diameter: {topDiameterCm:F1} cm")
            Console.WriteLine($"  FHWA Thickness: {topThicknessCm:F1} cm")
            Console.WriteLine($"  Concrete Filled: {concreteFilledYN}")

            ' Create a concrete section for each step
            For i As Integer = 1 To numSections
                ' Create a new concrete section
                Dim iConc As Integer = 0

                ' Every step section is constructed with index 0, whatever the loop count.
                Dim concreteSection As New ConcreteSection(iConc)

                ' Create a new steel beam (CHS shape)
                Dim steelBeam As New SteelBeam
                steelBeam.Fy = Steel(0).Fb
                steelBeam.E = Steel(0).E


                ' Calculate section properties for this step
                Dim stepDiameter As Double = topDiameterCm + (i - 1) * 2.5 ' Increase by 2.5cm per step
                Dim stepThickness As Double = topThicknessCm ' Keep thickness the same

                ' Create CHS profile name
                steelBeam.Name = "CHS" & Math.Round(stepDiameter, 1) & "x" & Math.Round(stepThickness, 1)

                ' Set steel tube dimensions
                steelBeam.tP = stepThickness

                ' Calculate section properties
                CalculateSteelbeamPipe(steelBeam, stepDiameter, stepThickness)

                ' Configure concrete section
                concreteSection.SteelSecHasConc = concreteFilledYN

                ' Set the concrete diameter (interior diameter for concrete-filled sections)
                concreteSection.H = stepDiameter - (2 * stepThickness)

                ' Add the steel beam to the concrete section
                Dim positionedSteelBeam As New PositionedSteelBeam
                positionedSteelBeam.BM = steelBeam
                concreteSection.SteelBMS = New List(Of PositionedSteelBeam)
                concreteSection.SteelBMS.Add(positionedSteelBeam)

                ' Set concrete material
                concreteSection.ConcMatIndex = 0 ' Default concrete material

                ' Set the type and name
                concreteSection.Type = ConcreteSection.SectionType.CAISSON
                concreteSection.Name = $"Section {i} CHS{Math.Round(stepDiameter, 1)}x{Math.Round(stepThickness, 1)}"

                ' Add to collection
                pileSections.Add(concreteSection)

                Console.WriteLine($"  Section {i}: Diameter = {stepDiameter:F1} cm, Thickness = {stepThickness:F1} cm")
            Next

        Catch ex As Exception
            Console.WriteLine($"Error creating step taper pile for {foundation.PileDesignation}: {ex.Message}")
        End Try

        ' On an exception the sections built before the failure are still returned, so the list
        ' may be shorter than numSections or empty.
        Return pileSections
    End Function


    Private Function CreateAugerCastSectionEnhanced(foundation As FHWAFoundation, ByRef iConc As Integer, targetUnitSystem As Integer, ByRef P3 As Project3D_Deep) As ConcreteSection
        Try
            Dim section As ConcreteSection = Nothing
            section = CreateDrilledShaftSection(P3, foundation, targetUnitSystem, iConc, -1.0)

            If section IsNot Nothing Then
                ' Modify for auger cast characteristics
                section.Name = section.Name.Replace(Mod_Math.GREEK_PHI, "AC-")
                ' Integer division with a floor of 4 bars, e.g. 10 bars become 5 and 6 bars become
                ' 4.
                section.RStop(0).N = Math.Max(4, CLng(section.RStop(0).N) \ 2) ' Typically fewer longitudinal bars
                section.RStop(0).C = 0.05 ' Smaller cover for auger cast
                ' The bar size is left as the drilled-shaft value when the Rebars table has 6 or
                ' fewer entries.
                If Rebars.Length > 6 Then section.RStop(0).R = Rebars(6) ' Smaller diameter bars
                Console.WriteLine($"Created auger cast section: {section.Name}")
            End If

            ' Nothing is returned both when the drilled-shaft section could not be built and on
            ' error, so callers must check for it.
            Return section

        Catch ex As Exception
            Console.WriteLine($"Error creating auger cast section: {ex.Message}")
            Return Nothing
        End Try
    End Function

    Private Function SetTimberMaterialProperties(ByRef iConc As Integer, ByRef P3 As Project3D_Deep) As Integer
        Try
            ' First, look for existing timber material in the system
            For i As Integer = 0 To P3.Timber.GetUpperBound(0)
                ' The match is case-insensitive and the first hit wins; the "Timber-DF" name
                ' written below matches too, so later calls reuse that entry instead of adding
                ' another.
                If P3.Timber(i).Name.ToLower().Contains("timber") OrElse
            P3.Timber(i).Name.ToLower().Contains("wood") Then
                    Return i
                End If
            Next
            ' When the slot after iConc already exists, no entry is added and that slot's
            ' properties are overwritten below.
            iConc += 1

            ' If not found, create a new timber material
            If iConc > P3.Timber.GetUpperBound(0) Then
                Dim LastC = P3.Timber.GetUpperBound(0) + 1
                ReDim Preserve P3.Timber(LastC)
                ' The new entry starts as a copy of the previous last material, so any field not
                ' set below keeps that material's value.
                Copy_Material(P3.Timber(LastC - 1), P3.Timber(LastC))
                iConc = LastC  ' Point iConc at the new material
            End If

            ' Set timber properties (typical values for Douglas Fir)
            P3.Timber(iConc).Name = "Timber-DF" ' Douglas Fir (common timber species)
            P3.Timber(iConc).Fc = 22.9 ' Compression strength (22.9 MPa)

            P3.Timber(iConc).Fb = 35 ' Bending strength (35 MPa)
            P3.Timber(iConc).Fv = 2.6 ' Shear strength (2.6 MPa)
            P3.Timber(iConc).E = 10350 ' Elastic modulus (10,350 MPa)
            P3.Timber(iConc).FcTP = 10 ' Tip compression
            P3.Timber(iConc).v = 0.35 ' Poisson's ratio
            P3.Timber(iConc).g = 5.5 'unit weight

            Return iConc
        Catch ex As Exception
            Console.WriteLine($"Error setting timber material: {ex.Message}")
            ' The returned index may point at a material whose timber properties were never
            ' written.
            Return Math.Max(iConc, 0) ' Return safe default index
        End Try
    End Function

    ''' <summary>
    ''' remarks must not be Nothing, since ToLower is called on it; text matching no branch leaves
    ''' Stages(0) unchanged.
    ''' </summary>
    Private Sub ApplyFHWAConstructionEffects(ByRef ds As DesignSection, remarks As String)
        ' Apply FHWA construction method specific effects based on actual remarks text
        Dim lowerRemarks As String = remarks.ToLower()

        ' Analyze remarks for specific FHWA construction effects
        If lowerRemarks.Contains("not base grouted") Then
            ' Standard construction - no special effects
            ds.Stages(0).HelicalSettings.ConsiderDisturbanceEffects = True
            ds.Stages(0).HelicalSettings.ConsiderCustomTipResponse = False
            ds.Stages(0).HelicalSettings.mTipBaseResistance = 1.0
            ds.Stages(0).HelicalSettings.mTipElasticResponse = 1.0

        ElseIf lowerRemarks.Contains("base grouted") Then
            ' FHWA BASE GROUTED: Minimal disturbance, cleaner installation
            ds.Stages(0).HelicalSettings.ConsiderDisturbanceEffects = False
            ds.Stages(0).HelicalSettings.ConsiderCustomTipResponse = True
            ds.Stages(0).HelicalSettings.mTipBaseResistance = 3.3  ' Very stiff (like CFA)
            ds.Stages(0).HelicalSettings.mTipElasticResponse = 4.0  ' Linear elastic
            ds.Name &= " (base grouted)"

        ElseIf lowerRemarks.Contains("void") And lowerRemarks.Contains("base") Then
            ' FHWA VOID AT BASE: Support loss at tip
            ds.Stages(0).HelicalSettings.BearingCapacityFormulation = Soils.BearingCapacityFormulation.VoidBase
            ds.Stages(0).HelicalSettings.ConsiderCustomTipResponse = True
            ds.Stages(0).HelicalSettings.mTipBaseResistance = 0.0001  ' Essentially no support
            ds.Stages(0).HelicalSettings.mTipElasticResponse = 1.0
            ds.Name &= " (voided base)"
        End If
    End Sub

    Private Sub SetFHWAPileGeometryFixed(ByRef pile As Pile, foundation As FHWAFoundation)
        ' Don't overwrite DaldaDex conversion when FHWA doesn't specify values

        If foundation.Length.HasValue AndAlso foundation.EmbeddedLength.HasValue AndAlso
       foundation.Length < foundation.EmbeddedLength AndAlso foundation.Length > 0 Then
            ' Bad swap lenght and embedded length on SQL
            Dim temp = foundation.Length.Value
            ' Swaps only when both values exist and Length is positive but shorter than
            ' EmbeddedLength, so the conversion below reads the larger value as total length.
            foundation.Length = foundation.EmbeddedLength.Value
            foundation.EmbeddedLength = temp
        End If

        ' Only set Lfix if FHWA provides the value
        If foundation.Length.HasValue Then
            ' Convert FHWA length from mm to m using the same method as elevations
            Dim fhwaLength = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(foundation.Length, "tbl_DeepFoundation", "dbl_TotalLength")
            If fhwaLength.HasValue AndAlso fhwaLength.Value > 0 Then
                pile.MyPile.Lfix = fhwaLength.Value
                Console.WriteLine($"Converted pile length: {foundation.Length} mm -> {fhwaLength.Value} m")
            End If
        End If

        If foundation.PermanentCasedLength.HasValue Then
            Dim fhwaCasing = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(foundation.PermanentCasedLength, "tbl_DeepFoundation", "dbl_PermanentCasedLength")
            If fhwaCasing.HasValue AndAlso fhwaCasing.Value > 0 Then
                pile.MyPile.Lfree = fhwaCasing.Value
                ' Lfix becomes the length below the casing, e.g. 20 m total with 3 m casing gives
                ' Lfix = 17 m; a casing as long as the pile drives Lfix to zero or less, which the
                ' bounds below turn into 15 m.
                pile.MyPile.Lfix -= pile.MyPile.Lfree
                Console.WriteLine($"Converted casing length: {foundation.PermanentCasedLength} mm -> {fhwaCasing.Value} m")
            End If
        Else
            pile.MyPile.Lfree = 0.1
        End If

        ' Set reasonable bounds
        If pile.MyPile.Lfix <= 0 Then pile.MyPile.Lfix = 15  ' Default reasonable length
        If pile.MyPile.Lfix < 1.0 Then pile.MyPile.Lfix = 1.0  ' Minimum reasonable length
    End Sub

    Private Sub SetFHWAPilePositionFixed(ByRef pile As Pile, foundation As FHWAFoundation, projectData As FHWAProjectData)
        ' Apply unit conversions to coordinates and elevations

        ' Set elevation if available (convert from mm if needed)
        If foundation.GroundElevation.HasValue Then
            Dim fhwaElevation = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(foundation.GroundElevation, "tbl_DeepFoundation", "dbl_GroundElevation")
            If fhwaElevation.HasValue Then
                pile.MyPile.Z = fhwaElevation.Value
                Console.WriteLine($"Converted ground elevation: {foundation.GroundElevation} mm -> {fhwaElevation.Value} m")
            End If
        ElseIf projectData.ProjectInfo.ReferenceElevation.HasValue Then
            Dim projElevation = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(projectData.ProjectInfo.ReferenceElevation, "tbl_Project", "dbl_GroundElevation")
            ' If this conversion gives no value, Z keeps whatever it held before.
            If projElevation.HasValue Then
                pile.MyPile.Z = projElevation.Value
            End If

        Else
            pile.MyPile.Z = 0
        End If

        ' Handle XY coordinates using longitude/latitude
        If foundation.Latitude.HasValue AndAlso foundation.Longitude.HasValue Then
            ' Apply coordinate scaling using the existing FHWAUnitConverter
            ' The converter handles: tbl_DeepFoundation (dbl_Northing, dbl_Easting, dbl_Top_Elevation)
            ' Convert from decimal degrees to coordinate units
            Dim easting As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(foundation.Longitude * 100000, "tbl_DeepFoundation", "dbl_Easting")
            Dim northing As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(foundation.Latitude * 100000, "tbl_DeepFoundation", "dbl_Northing")

            If easting.HasValue Then pile.MyPile.X = easting.Value
            If northing.HasValue Then pile.MyPile.Y = northing.Value
        Else
            ' Fallback: position from the foundation key
            pile.MyPile.X = foundation.FoundationKey * 10
            pile.MyPile.Y = 0
        End If
    End Sub

    Private Sub SetFHWAPileInstallationMethod(ByRef pile As Pile, foundation As FHWAFoundation)
        ' FHWA installation method mapping
        ' Variable Name: ConstructionMethod (CM fixed length char 5)
        ' Code examples: ID, VD, DS, CFA, SP, CMP

        Select Case foundation.ConstructionMethod?.ToUpper()
            ' DISPLACEMENT/DRIVEN PILES
            Case "ID"  ' Impact Driven (displacement pile)
                pile.MyPile.PileInstallMethod = RestrainedFamily.InstallationMethod.DrilledShaft

                ' Refine by pile type
                Select Case foundation.PileType?.ToUpper()
                    Case "FC"  ' Full Cased - typically driven piles (steel pipe, concrete-filled)
                        pile.MyPile.PileInstallMethod = RestrainedFamily.InstallationMethod.DrilledShaftPipeLined

                    Case "RC"  ' Removed Cased - driven piles with casing removed during concrete placement
                        ' Otherwise an "RC" pile under "ID" keeps the DrilledShaft method set
                        ' above.
                        If foundation.PileDesignation = "CIDH" Then
                            pile.MyPile.PileInstallMethod = RestrainedFamily.InstallationMethod.DrivenPile
                        End If
                End Select

            Case "VD"  ' Vibratory Driven (displacement pile)
                pile.MyPile.PileInstallMethod = RestrainedFamily.InstallationMethod.DrilledShaft

            Case "DS"  ' Driscrew (displacement pile)
                pile.MyPile.PileInstallMethod = RestrainedFamily.InstallationMethod.DrivenPile

                ' AUGER PILES  
            Case "CFA"  ' Continuous Flight Auger (augercast pile)
                pile.MyPile.PileInstallMethod = RestrainedFamily.InstallationMethod.AugerCastPile

                ' EXCAVATION PILES
            Case "SP"   ' Excavation (soil type to determine open/drilled shaft)
                pile.MyPile.PileInstallMethod = RestrainedFamily.InstallationMethod.DrilledShaft

            Case "CMP"  ' CIP Mandrel Placed
                pile.MyPile.PileInstallMethod = RestrainedFamily.InstallationMethod.DrilledShaft

            Case Else
                ' Fallback: Use pile type patterns for common foundation types
                Select Case foundation.PileType?.ToUpper()
                    Case "SH", "SPC", "SPO", "T", "CC", "MO" ' wood pile   
                        pile.MyPile.PileInstallMethod = RestrainedFamily.InstallationMethod.DrilledShaft
                    Case "BC", "RC"  ' Concrete and Steel Pipe - displacement piles 
                        pile.MyPile.PileInstallMethod = RestrainedFamily.InstallationMethod.DrivenPile
                    Case "MI"  ' Micropile
                        pile.MyPile.PileInstallMethod = RestrainedFamily.InstallationMethod.Micropile
                    Case "AC"  ' Auger Cast
                        pile.MyPile.PileInstallMethod = RestrainedFamily.InstallationMethod.AugerCastPile
                    Case "FC"  ' Pipe = Full Cased - typically driven piles (steel pipe, concrete-filled) 
                        pile.MyPile.PileInstallMethod = RestrainedFamily.InstallationMethod.DrilledShaftPipeLined
                    Case Else
                        pile.MyPile.PileInstallMethod = RestrainedFamily.InstallationMethod.DrivenPile ' Default fallback
                End Select
        End Select

        ' Handle special drilled shaft cases
        Select Case foundation.PileType?.ToUpper()
            Case "SPC"  ' Concrete Plugged - tip plugged condition
                pile.MyPile.PileTipPlugCondition = 1


            ' Pile type "CMP" forces DrilledShaft and leaves the tip plug condition untouched.
            Case "CMP"  ' CIP Mandrel Placed - grout filled pipe
                pile.MyPile.PileInstallMethod = RestrainedFamily.InstallationMethod.DrilledShaft

            Case "SPO"
                pile.MyPile.PileTipPlugCondition = 0 ' open end, base soils enter the pile

            Case Else
                pile.MyPile.PileTipPlugCondition = 1 ' plugged condition soils are excluded from entering the pile
        End Select

        ' All FHWA piles are permanent by definition
        pile.MyPile.IsPermanent = True

    End Sub

    Private Sub SetFHWAConstructionDetails(ByRef pile As Pile, foundation As FHWAFoundation)
        ' Set construction date if available
        If foundation.InstallDate.HasValue Then
            pile.MyPile.InstallationDate = CStr(foundation.InstallDate.Value)
        End If

        ' Set contractor if available
        If Not String.IsNullOrEmpty(foundation.InstallationSubcontractor) Then
            pile.MyPile.Contractor = foundation.InstallationSubcontractor
        End If

        ' Add FHWA-specific notes
        If Not String.IsNullOrEmpty(foundation.Remarks) Then
            ' Replaces any existing notes rather than appending to them.
            pile.MyPile.Notes = foundation.Remarks
        End If
    End Sub


#End Region

End Module
