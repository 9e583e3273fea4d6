' Builds pile cross-sections from FHWA foundation records: concrete-filled steel monotubes, square
' polyconcrete piles, hollow concrete cylinders, and octagonal or default sections derived from
' the drilled-shaft builder. Each builder reads values by string key from SectionProperties,
' passes them through FHWAUnitConverter.ConvertFHWAFieldToDaldaDex, and scales or clamps them into
' centimetres, keeping a default whenever a value is missing or not positive.
' CreateMonotubeSections decides between one uniform section and a top/tip pair, and
' CreateSingleMonotubeSection builds each one as a circular steel pipe with concrete fill. The
' material helpers share the ByRef iConc counter and a project Concrete array. They reuse an entry
' whose Fc is within 1 MPa of the wanted strength; otherwise they write the slot after iConc,
' growing the array by one copied entry when iConc passes its end.
Imports DeepEx2
Imports MOD_MATH_MATRIXSOLV
Imports Microsoft.Office.Interop
Imports csmath
Imports DeepEx
Imports System.Data.OleDb
Imports HelixPile.MOD_3D_Project

Partial Module MOD_ImportFHWAdatabase

#Region "Concrete Modification"



#Region "Monotube Create"

    ''' <summary>
    ''' Returns a list holding two sections (top, then tip) for a tapered pile, or one section
    ''' otherwise. The list can be empty, because a section is added only when
    ''' CreateSingleMonotubeSection does not return Nothing. Any exception raised while reading the
    ''' properties is caught, and a single fixed-size default section is appended instead.
    ''' </summary>
    Private Function CreateMonotubeSections(ByVal foundation As FHWAFoundation, ByVal targetUnitSystem As Integer, ByRef iConc As Integer, ByRef P3 As Project3D_Deep) As List(Of ConcreteSection)
        Dim monotubeSections As New List(Of ConcreteSection)

        Try
            ' Monotube piles need outer diameter and wall thickness data
            Dim topDiameter As Double = 35.56 ' Default: 14 inches = 356mm = 35.56cm
            ' Diameters are kept in centimetres throughout this method; the mm values in the log
            ' messages are these values multiplied by 10.
            Dim tipDiameter As Double = 20.32 ' Default: 8 inches = 203mm = 20.32cm (for tapered)
            Dim wallThickness As Double = 0.376 ' Default wall thickness in cm
            ' Each flag records that its diameter came from the data rather than from the default,
            ' and the tapered branch below requires both flags. A value later replaced by the
            ' clamps still leaves its flag set.
            Dim hasTopDiameter As Boolean = False
            Dim hasTipDiameter As Boolean = False

            ' Extract monotube-specific properties from SectionProperties dictionary
            If foundation.SectionProperties IsNot Nothing Then
                ' Every property key and value is written to the console before parsing, so the
                ' log shows what the record actually contained.
                Console.WriteLine($"Monotube pile {foundation.PileDesignation} section properties count: {foundation.SectionProperties.Count}")
                For Each kvp In foundation.SectionProperties
                    Console.WriteLine($"  Property: {kvp.Key} = {kvp.Value}")
                Next


                ' FHWA uses top and tip diameters - respect these physical properties
                If foundation.SectionProperties.ContainsKey("TopDiameter") Then
                    Dim topDiaValue = foundation.SectionProperties("TopDiameter")
                    ' The DBNull check keeps CDbl from throwing on an empty database field;
                    ' without it, that exception would send the whole method to the catch block's
                    ' default section.
                    If topDiaValue IsNot Nothing AndAlso Not IsDBNull(topDiaValue) Then
                        Dim convertedTopDiameter = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                        CDbl(topDiaValue), "tbl_DescriptionMonotube", "dbl_TopDiameter")

                        If convertedTopDiameter.HasValue AndAlso convertedTopDiameter.Value > 0 Then
                            ' The converter's result is treated as metres. For example, 0.3556 m
                            ' becomes 35.56 cm and is rounded to one decimal, giving 35.6 cm.
                            topDiameter = Math.Round(convertedTopDiameter.Value * 100, 1) ' Convert m to cm
                            hasTopDiameter = True
                            Console.WriteLine($"Converted monotube top diameter: {topDiaValue} mm -> {topDiameter} cm")
                        End If

                    End If
                End If
                If foundation.SectionProperties.ContainsKey("TipDiameter") Then
                    Dim tipDiaValue = foundation.SectionProperties("TipDiameter")
                    If tipDiaValue IsNot Nothing AndAlso Not IsDBNull(tipDiaValue) Then
                        Dim convertedTipDiameter = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                            CDbl(tipDiaValue), "tbl_DescriptionMonotube", "dbl_TipDiameter")

                        ' A conversion that returns no value, or a value of zero or less, leaves
                        ' the 20.32 cm default in place and hasTipDiameter False.
                        If convertedTipDiameter.HasValue AndAlso convertedTipDiameter.Value > 0 Then
                            tipDiameter = Math.Round(convertedTipDiameter.Value * 100, 1) ' Convert m to cm
                            hasTipDiameter = True
                            Console.WriteLine($"Converted monotube tip diameter: {tipDiaValue} mm -> {tipDiameter} cm")
                        End If

                    End If
                End If

                ' Handle wall thickness
                If foundation.SectionProperties.ContainsKey("Gauge") Then
                    Dim gaugeValue = foundation.SectionProperties("Gauge")
                    If gaugeValue IsNot Nothing AndAlso Not IsDBNull(gaugeValue) Then
                        Dim convertedGauge = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                        CDbl(gaugeValue), "tbl_DescriptionMonotube", "dbl_Gauge")

                        ' The converted gauge only gates this branch; the thickness formula below
                        ' uses the raw gauge number.
                        If convertedGauge.HasValue AndAlso convertedGauge.Value > 0 Then
                            ' Applies an exponential gauge law in inches, then multiplies by 2.54
                            ' to get centimetres. For gauge 7: 0.8909^7 ≈ 0.4454, times 0.2391
                            ' gives 0.1065 in, times 2.54 gives about 0.27 cm, which passes the
                            ' later range checks.
                            wallThickness = 0.2391 * (0.8909 ^ CDbl(gaugeValue)) * 2.54

                            ' Gauge 0 already gives only about 0.61 cm, so this cap is reached
                            ' only when the gauge is below about −7.8.
                            If wallThickness > 1.5 Then
                                wallThickness = 0.70866
                            End If
                            Console.WriteLine($"Converted monotube wall thickness: {gaugeValue} mm -> {wallThickness} cm")
                        End If
                    End If
                End If

            Else
                Console.WriteLine($"Warning: No section properties found for monotube pile {foundation.PileDesignation}")
            End If

            ' Makes topDiameter the larger value before the clamps and the section naming. If only
            ' TipDiameter was supplied and it exceeds the 35.56 cm default, it ends up as the top
            ' diameter.
            If topDiameter < tipDiameter Then
                SwapValues(topDiameter, tipDiameter)
            End If

            ' Apply reasonable defaults if conversion failed or values are invalid
            If topDiameter < 15.0 Then topDiameter = 35.56
            If topDiameter > 60.0 Then topDiameter = 50.0
            If tipDiameter < 15.0 Then tipDiameter = 20.32
            If tipDiameter > 60.0 Then tipDiameter = 40.0
            If wallThickness < 0.2 Then wallThickness = 0.376
            If wallThickness > 3.0 Then wallThickness = 0.376

            ' Determine if pile is tapered and create appropriate sections
            If hasTopDiameter AndAlso hasTipDiameter AndAlso Math.Abs(tipDiameter - topDiameter) > 2.0 Then
                ' Monotube pile with different top and tip diameters - Create multiple monotube sections for tapering
                Console.WriteLine($"Creating tapered monotube pile {foundation.PileDesignation}: Top = {topDiameter * 10} mm, Tip = {tipDiameter * 10} mm, Wall = {wallThickness * 10} mm")


                ' Create top section (larger diameter)
                Dim topSection = CreateSingleMonotubeSection(foundation, topDiameter, wallThickness, iConc, $"Monotube-Top-{topDiameter * 10:F0}x{wallThickness * 10:F1}mm", P3)
                ' The name encodes the dimensions in mm. A 35.6 cm diameter with a 0.2705 cm wall
                ' gives "Monotube-Top-356x2.7mm". Both the top and tip sections share the wall
                ' thickness, and each call may add or reuse a concrete entry through iConc.
                If topSection IsNot Nothing Then monotubeSections.Add(topSection)

                ' Create tip section (smaller diameter)
                Dim tipSection = CreateSingleMonotubeSection(foundation, tipDiameter, wallThickness, iConc, $"Monotube-Tip-{tipDiameter * 10:F0}x{wallThickness * 10:F1}mm", P3)
                ' The tip section is added after the top section, so index 0 is always the wider
                ' end when both are created.
                If tipSection IsNot Nothing Then monotubeSections.Add(tipSection)

                ' The reported count can be below two if either CreateSingleMonotubeSection call
                ' returned Nothing.
                Console.WriteLine($"Created {monotubeSections.Count} monotube sections for tapered pile {foundation.PileDesignation}")
            Else
                ' Uniform diameter monotube pile - Create single section
                Console.WriteLine($"Creating uniform monotube pile {foundation.PileDesignation}: Diameter = {topDiameter * 10} mm, Wall = {wallThickness * 10} mm")


                ' The uniform case always uses topDiameter. A record with only a 25 cm TipDiameter
                ' therefore gets the 35.56 cm default, while a 40 cm tip is swapped into
                ' topDiameter and used.
                Dim uniformSection = CreateSingleMonotubeSection(foundation, topDiameter, wallThickness, iConc, $"Monotube-{topDiameter * 10:F0}x{wallThickness * 10:F1}mm", P3)
                If uniformSection IsNot Nothing Then monotubeSections.Add(uniformSection)
            End If

        Catch ex As Exception
            Console.WriteLine($"Error creating monotube sections for {foundation.PileDesignation}: {ex.Message}")
            ' Create default monotube section as fallback using the main function 
            Dim defaultSection = CreateSingleMonotubeSection(foundation, 35.56, 0.70866, iConc, "Monotube-Default-356x7mm", P3)
            If defaultSection IsNot Nothing Then monotubeSections.Add(defaultSection)

        End Try

        ' Callers must handle an empty list.
        Return monotubeSections
    End Function
    ''' <summary>
    ''' Builds a circular steel pipe section from an outer diameter and wall thickness in
    ''' centimetres, then marks it as concrete-filled. P3.Steel(0) supplies Fy (copied from its Fb)
    ''' and E. A Modulus property can override E. Any exception, including an empty Steel array, is
    ''' logged and the method returns Nothing.
    ''' </summary>
    Private Function CreateSingleMonotubeSection(ByVal foundation As FHWAFoundation, ByVal diameter As Double, ByVal wallThickness As Double, ByRef iConc As Integer, ByVal sectionName As String, ByRef P3 As Project3D_Deep) As ConcreteSection
        Try
            Dim monotubeSection As New ConcreteSection(0)
            Dim pipeBeam As New SteelBeam
            pipeBeam.Fy = P3.Steel(0).Fb
            pipeBeam.E = P3.Steel(0).E

            pipeBeam.Type = SteelSectionType.BS_CHS
            ' A Modulus value that converts to a positive number replaces the steel E taken from
            ' P3.Steel(0); otherwise that default E stays.
            If foundation.SectionProperties IsNot Nothing AndAlso foundation.SectionProperties.ContainsKey("Modulus") Then
                Dim convertedmodulus = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                        CDbl(foundation.SectionProperties("Modulus")), "tbl_DescriptionMonotube", "dbl_Modulus")

                If convertedmodulus.HasValue AndAlso convertedmodulus.Value > 0 Then
                    pipeBeam.E = convertedmodulus.Value
                    Console.WriteLine($"Converted monotube modulus: {foundation.SectionProperties("Modulus")} -> {convertedmodulus.Value} MPa")
                End If
            End If

            pipeBeam.Name = sectionName

            ' Set wall thickness and calculate section properties for monotube tube
            ' InterfaceAdditionalFunctions.CalculateSteelbeamPipe expects diameter and thickness in cm
            pipeBeam.tP = wallThickness
            InterfaceAdditionalFunctions.CalculateSteelbeamPipe(pipeBeam, diameter, wallThickness)


            ' Add the positioned steel beam to the monotube section
            Dim posBeam As New PositionedSteelBeam
            posBeam.BM = pipeBeam
            ' A new list replaces whatever SteelBMS held, so the section carries exactly one pipe,
            ' left at the PositionedSteelBeam's default placement.
            monotubeSection.SteelBMS = New List(Of PositionedSteelBeam)
            monotubeSection.SteelBMS.Add(posBeam)

            monotubeSection.Type = FoundationSectionType.FDS_PIPE
            ' H is set to the pipe's inside diameter, D − 2·tP. For example, D = 35.6 and tP =
            ' 0.2705 give about 35.06 cm.
            monotubeSection.H = pipeBeam.D - 2 * pipeBeam.tP
            monotubeSection.SteelSecHasConc = True ' Monotubes are concrete-filled
            ' This call can append a new entry to P3.Concrete and advance iConc, so this line must
            ' run after the pipe geometry is complete.
            monotubeSection.ConcMatIndex = SetMonotubeConcreteMaterial(iConc, P3)
            monotubeSection.Name = pipeBeam.Name

            Console.WriteLine($"Created monotube section: {monotubeSection.Name} with outer diameter {diameter} cm, wall thickness {wallThickness} cm, concrete filled")
            Return monotubeSection

        Catch ex As Exception
            Console.WriteLine($"Error creating single monotube section: {ex.Message}")
            Return Nothing
        End Try
    End Function

    ' Helper function for monotube concrete material
    Private Function SetMonotubeConcreteMaterial(ByRef iConc As Integer, ByRef P3 As Project3D_Deep) As Integer
        ' Returns the index of a 30 MPa fill concrete. It reuses the first existing entry whose Fc
        ' lies strictly within 1 MPa (30.4 matches, 31.0 does not). Otherwise it advances iConc.
        ' If iConc passes the array end, the array grows by one entry copied from the previous
        ' last entry; if iConc is still inside the array, the entry already at that slot is
        ' overwritten. On error it returns iConc, but never less than 0.
        Try
            ' Create a concrete material suitable for monotube fill
            Dim concreteStrength = 30.0 ' Default strength for monotube fill

            ' Check if this material already exists
            For i = 0 To P3.Concrete.GetUpperBound(0)
                If Math.Abs(P3.Concrete(i).Fc - concreteStrength) < 1.0 Then
                    Return i ' Use existing material
                End If
            Next

            ' Create new concrete material for monotube using existing array
            iConc += 1
            If iConc > P3.Concrete.GetUpperBound(0) Then
                ReDim Preserve P3.Concrete(P3.Concrete.GetUpperBound(0) + 1)
                ' Copying the former last entry fills every field of the new slot; the specific
                ' fields are then overwritten below.
                MOD_Materials.Copy_Material(P3.Concrete(P3.Concrete.GetUpperBound(0) - 1), P3.Concrete(P3.Concrete.GetUpperBound(0)))

                iConc = P3.Concrete.GetUpperBound(0)
            End If

            P3.Concrete(iConc).Name = $"MT-C{concreteStrength:F0}"
            P3.Concrete(iConc).Fc = concreteStrength
            ' E = 4700·√fc. For 30 MPa, √30 ≈ 5.477, so E ≈ 25 743 MPa.
            P3.Concrete(iConc).E = 4700 * Math.Sqrt(concreteStrength)
            P3.Concrete(iConc).FcTP = 10.0
            P3.Concrete(iConc).g = 24.0
            P3.Concrete(iConc).v = 0.2
            P3.Concrete(iConc).eru = 0.003

            Console.WriteLine($"Created monotube concrete material: {P3.Concrete(iConc).Name} with fc = {concreteStrength} MPa, E = {P3.Concrete(iConc).E} MPa")
            Return iConc

        Catch ex As Exception
            Console.WriteLine($"Error setting monotube concrete material: {ex.Message}")
            ' The fallback index still points into the array whenever iConc was valid before the
            ' call.
            Return Math.Max(iConc, 0)
        End Try
    End Function
#End Region

    ' Create default concrete section when no geometry data is available
    Private Function CreateDefaultConcreteSection(ByVal foundation As FHWAFoundation, ByVal targetUnitSystem As Integer, ByRef iConc As Integer, ByRef P3 As Project3D_Deep) As ConcreteSection
        ' The default section is built entirely by CreateDrilledShaftSection, with −1.0 as its
        ' final argument, just as the octagonal builder does.
        Return CreateDrilledShaftSection(P3, foundation, targetUnitSystem, iConc, -1.0)
    End Function

    ' Create square concrete section (footings)
    Private Function CreateSquareConcreteSection(ByVal foundation As FHWAFoundation, ByVal targetUnitSystem As Integer, ByRef iConc As Integer) As ConcreteSection
        ' Builds a solid square section with 4 top and 4 bottom bars by default. The side length
        ' comes from SideLength, then EquivalentDiameter, then CoreDiameter; each later key is
        ' tried only when no earlier one gave a positive value. Any exception returns Nothing.
        Try
            Dim squareSection As New ConcreteSection(0)

            Dim sideLength As Double = 35.6 ' Default: 14 inches = 356mm = 35.6cm
            Dim hasValidPhysicalProperty As Boolean = False

            ' Extract physical geometry from polyconcrete table fields
            If foundation.SectionProperties IsNot Nothing Then
                ' Priority 1: Side length (actual physical property)
                If foundation.SectionProperties.ContainsKey("SideLength") Then
                    Dim convertedSideLength = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(foundation.SectionProperties("SideLength")), "tbl_DescriptionPolyconcrete", "dbl_SideLength")
                    If convertedSideLength.HasValue AndAlso convertedSideLength.Value > 0 Then
                        ' Converted values above 1.5 are taken as already in centimetres, and
                        ' values up to 1.5 as metres. So 0.356 and 35.6 both become 35.6 cm.
                        If convertedSideLength.Value > 1.5 Then
                            sideLength = convertedSideLength.Value
                            hasValidPhysicalProperty = True
                        Else
                            sideLength = convertedSideLength.Value * 100 ' Convert m to cm
                            hasValidPhysicalProperty = True
                        End If
                        Console.WriteLine($"Converted polyconcrete side length: {foundation.SectionProperties("SideLength")} mm -> {sideLength} cm")
                    End If
                End If

                ' Priority 2: Equivalent diameter (as fallback physical dimension)
                If Not hasValidPhysicalProperty AndAlso foundation.SectionProperties.ContainsKey("EquivalentDiameter") Then
                    ' EquivalentDiameter and CoreDiameter are always treated as metres and
                    ' multiplied by 100, without the 1.5 test used for SideLength.
                    Dim equivalentDiameter = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(foundation.SectionProperties("EquivalentDiameter")), "tbl_DescriptionPolyconcrete", "dbl_EquivalentDiameter")
                    If equivalentDiameter.HasValue AndAlso equivalentDiameter.Value > 0 Then
                        sideLength = equivalentDiameter.Value * 100 ' Use as side length
                        hasValidPhysicalProperty = True
                        Console.WriteLine($"Used equivalent diameter as side length: {foundation.SectionProperties("EquivalentDiameter")} mm -> {sideLength} cm")
                    End If
                End If
                ' Alternatively CoreDiameter
                If Not hasValidPhysicalProperty AndAlso foundation.SectionProperties.ContainsKey("CoreDiameter") Then
                    Dim coreDiameter = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(foundation.SectionProperties("CoreDiameter")), "tbl_DescriptionPolyconcrete", "dbl_CoreDiameter")
                    If coreDiameter.HasValue AndAlso coreDiameter.Value > 0 Then
                        sideLength = coreDiameter.Value * 100 ' Use as side length
                        hasValidPhysicalProperty = True
                        Console.WriteLine($"Converted polyconcrete side length: {foundation.SectionProperties("CoreDiameter")} mm -> {sideLength} cm")
                    End If
                End If


            End If

            ' Assign square section properties
            squareSection.H = sideLength
            ' H, Bf and Tw all receive the side length, which makes the rectangle square.
            squareSection.Type = FoundationSectionType.FDS_RECT
            squareSection.Bf = sideLength '& width in cm
            squareSection.Tw = sideLength '& width in cm

            ' The name is in millimetres: a 35.6 cm side gives "SQ356mm".
            squareSection.Name = $"SQ{sideLength * 10:F0}mm"

            ' Add basic reinforcement for analysis
            squareSection.RStop(0).N = 4 'Top 4 bars
            squareSection.RStop(0).C = 7.5 'Cover 7.5 cm
            squareSection.RStop(0).R = Rebars(8) 'Default #8 rebar

            squareSection.RSbot(0).N = 4 'bot 4 bars
            squareSection.RSbot(0).C = 7.5  'Cover 7.5 cm
            squareSection.RSbot(0).R = Rebars(8) 'Default #8 rebar
            ' The stirrup spacing of 20 is in the same centimetre units as the cover.
            squareSection.Sv = 20 'Default spacing
            squareSection.Rv = Rebars(2)  'Default #3 rebar

            ' Assign concrete material
            squareSection.ConcMatIndex = SetFHWAPolyconcreteMarerialFixed(foundation, iConc)
            ' Additional reinforcement from physical properties
            If foundation.SectionProperties IsNot Nothing Then
                ' Calculate number of bars from total reinforcement area
                If foundation.SectionProperties.ContainsKey("ReinforcementTotalXArea") Then
                    Dim convertedRebarArea = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(foundation.SectionProperties("ReinforcementTotalXArea")), "tbl_DescriptionPolyconcrete", "dbl_ReinforcementTotalXArea")
                    If convertedRebarArea.HasValue AndAlso convertedRebarArea.Value > 0 Then
                        ' Calculate individual bar properties from total area
                        Dim singleBarArea As Double = squareSection.RStop(0).R.Ast
                        If singleBarArea > 0 Then
                            ' The bar count is the ratio of total area to one bar's Ast, rounded
                            ' by CInt and clamped to 4–20. A ratio of 9.4 gives 9 bars (4 top, 5
                            ' bottom), a ratio of 2 gives 4 bars, and a ratio of 30 gives 20 bars.
                            Dim numberOfBars As Integer = Math.Max(4, Math.Min(20, CInt(convertedRebarArea.Value / singleBarArea)))
                            ' Integer division puts the odd bar, if any, in the bottom layer.
                            squareSection.RStop(0).N = numberOfBars \ 2 ' Split evenly between top and bottom
                            squareSection.RSbot(0).N = numberOfBars - squareSection.RStop(0).N
                            Console.WriteLine($"Set reinforcement from total area: {numberOfBars} total bars")
                        End If
                    End If
                End If
                ' Reinforcement yield strength from table
                If foundation.SectionProperties.ContainsKey("ReinforcementYieldStrength") Then
                    ' The yield strength is only logged; the bar data on the section are left
                    ' unchanged.
                    Dim convertedYieldStrength = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(foundation.SectionProperties("ReinforcementYieldStrength")), "tbl_DescriptionPolyconcrete", "dbl_ReinforcementYieldStrength")
                    If convertedYieldStrength.HasValue AndAlso convertedYieldStrength.Value > 0 Then
                        Console.WriteLine($"Polyconcrete rebar yield strength: {convertedYieldStrength.Value} MPa")
                    End If
                End If
            End If

            ' The gross area is computed only after the geometry and reinforcement are final, and
            ' the layer areas are then set from that state.
            squareSection.A = squareSection.ReturnGrossConcreteArea(0)


            ' Calculate reinforcement layer areas for proper behavior
            squareSection.SetReinforcementLayerAreas()
            Return squareSection

        Catch ex As Exception
            Console.WriteLine($"Error creating square concrete section: {ex.Message}")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns a concrete index for polyconcrete piles, working on Project3D's Concrete array
    ''' rather than a passed project. Strength defaults to 28 MPa unless ConcreteStrength converts
    ''' to a positive value. A match within 1 MPa is returned unchanged, and its E is not updated
    ''' from ConcreteModulus. A new entry follows the same grow-or-overwrite rule as the monotube
    ''' helper.
    ''' </summary>
    Private Function SetFHWAPolyconcreteMarerialFixed(ByVal foundation As FHWAFoundation, ByRef iConc As Integer) As Integer
        Try
            ' Extract concrete strength from FHWA data if available
            Dim concreteStrength As Double = 28 ' Default value for polyconcrete
            If foundation.SectionProperties IsNot Nothing AndAlso foundation.SectionProperties.ContainsKey("ConcreteStrength") Then
                Dim convertedStrength = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(foundation.SectionProperties("ConcreteStrength")), "tbl_DescriptionPolyconcrete", "dbl_ConcreteStrength")

                If convertedStrength.HasValue AndAlso convertedStrength.Value > 0 Then
                    concreteStrength = convertedStrength.Value ' Already in MPa after unit conversion
                End If
            End If

            ' Check if this material already exists - Use Project3D class for material management
            For i = 0 To Project3D.Concrete.GetUpperBound(0)
                If Math.Abs(Concrete(i).Fc - concreteStrength) < 1.0 Then
                    Return i ' Use existing material
                End If
            Next

            ' Create new concrete material for polyconcrete piles using existing array
            iConc += 1
            If iConc > Project3D.Concrete.GetUpperBound(0) Then
                ReDim Preserve Project3D.Concrete(Project3D.Concrete.GetUpperBound(0) + 1)
                MOD_Materials.Copy_Material(Concrete(Project3D.Concrete.GetUpperBound(0) - 1), Concrete(Project3D.Concrete.GetUpperBound(0)))
                iConc = Project3D.Concrete.GetUpperBound(0)
            End If

            ' The name carries the rounded strength, so 28 MPa gives "PC28".
            Project3D.Concrete(iConc).Name = $"PC{concreteStrength:F0}"
            Project3D.Concrete(iConc).Fc = concreteStrength

            ' Extract concrete modulus from FHWA data if available
            If foundation.SectionProperties IsNot Nothing AndAlso foundation.SectionProperties.ContainsKey("ConcreteModulus") Then
                Dim convertedModulus = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(foundation.SectionProperties("ConcreteModulus")), "tbl_DescriptionPolyconcrete", "dbl_ConcreteModulus")

                If convertedModulus.HasValue AndAlso convertedModulus.Value > 0 Then
                    Project3D.Concrete(iConc).E = convertedModulus.Value ' Already in MPa after unit conversion
                Else
                    ' With no usable modulus, E = 4700·√fc. For 28 MPa this is about 24 870 MPa.
                    Project3D.Concrete(iConc).E = 4700 * Math.Sqrt(concreteStrength) ' Fallback calculation
                End If
            Else
                Project3D.Concrete(iConc).E = 4700 * Math.Sqrt(concreteStrength) ' Standard formula
            End If

            ' Report prestress pressure if available
            If foundation.SectionProperties IsNot Nothing AndAlso foundation.SectionProperties.ContainsKey("PrestressPressure") Then
                Dim convertedPressure = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(foundation.SectionProperties("PrestressPressure")), "tbl_DescriptionPolyconcrete", "dbl_PrestressPressure")

                If convertedPressure.HasValue AndAlso convertedPressure.Value > 0 Then
                    ' The prestress pressure is reported only and is not stored on the material.
                    Console.WriteLine($"Polyconcrete prestress pressure: {convertedPressure.Value} kPa")
                End If
            End If
            Project3D.Concrete(iConc).FcTP = 10.0
            Project3D.Concrete(iConc).g = 24.0
            Project3D.Concrete(iConc).v = 0.2
            Project3D.Concrete(iConc).eru = 0.003

            Return iConc

        Catch ex As Exception
            Console.WriteLine($"Error setting polyconcrete material: {ex.Message}")
            ' On error this returns iConc, never less than 0, so the caller's ConcMatIndex stays
            ' non-negative.
            Return Math.Max(iConc, 0)
        End Try
    End Function

#Region "Rehber Geometry"
    ' Create octagonal concrete section
    Private Function CreateOctagonalConcreteSection(ByVal foundation As FHWAFoundation, ByVal targetUnitSystem As Integer, ByRef iConc As Integer, ByRef P3 As Project3D_Deep) As ConcreteSection
        ' Starts from the drilled-shaft section and changes only its type and area. If that
        ' builder returns Nothing, the property access throws, the empty catch swallows the
        ' exception, and Nothing is returned.
        Dim octagonalSection As ConcreteSection = CreateDrilledShaftSection(P3, foundation, targetUnitSystem, iConc, -1.0)
        Try
            octagonalSection.Type = FoundationSectionType.FDS_OCTAGONAL
            ' The area is recomputed after the type change, so A comes from
            ' ReturnGrossConcreteArea with the octagonal type already set.
            octagonalSection.A = octagonalSection.ReturnGrossConcreteArea(0)
        Catch ex As Exception

        End Try
        Return octagonalSection
    End Function

    ' Create hollow cylinder concrete section
    Private Function CreateHollowCylinderConcreteSection(ByVal foundation As FHWAFoundation, ByVal targetUnitSystem As Integer, ByRef iConc As Integer, ByRef P3 As Project3D_Deep) As ConcreteSection
        ' Builds a hollow circular section with a default outer diameter of 90 cm and a default
        ' wall of 9 cm. The outer diameter is read first because the inner-diameter route derives
        ' the wall from it. A positive WallThickness wins; otherwise InnerDiameter gives wall =
        ' (OD − ID)/2. Any exception returns Nothing.
        Try
            Dim hollowSection As New ConcreteSection(0)

            Dim outerDiameter As Double = 90 ' Default outer diameter in cm
            Dim wallThickness As Double = 9 ' Default: 3.5 inches = 89mm = 9cm
            ' Extract physical properties from hollow cylinder table fields
            If foundation.SectionProperties IsNot Nothing Then
                ' Primary method: Use OuterDiameter and WallThickness (physical properties)
                If foundation.SectionProperties.ContainsKey("OuterDiameter") Then
                    Dim convertedOuterDiameter = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(foundation.SectionProperties("OuterDiameter")), "tbl_DescriptionCylinderConcrete", "dbl_OuterDiameter")
                    If convertedOuterDiameter.HasValue AndAlso convertedOuterDiameter.Value > 0 Then
                        outerDiameter = convertedOuterDiameter.Value * 100 ' Convert m to cm
                    End If
                End If

                ' Wall thickness, or (outer diameter - inner diameter) / 2
                If foundation.SectionProperties.ContainsKey("WallThickness") Then
                    Dim convertedWallThickness = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                    CDbl(foundation.SectionProperties("WallThickness")), "tbl_DescriptionCylinderConcrete", "dbl_WallThickness")
                    If convertedWallThickness.HasValue AndAlso convertedWallThickness.Value > 0 Then
                        wallThickness = convertedWallThickness.Value * 100 ' Convert m to cm
                    ElseIf foundation.SectionProperties.ContainsKey("InnerDiameter") Then
                        Dim convertedInnerDiameter = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                            CDbl(foundation.SectionProperties("InnerDiameter")), "tbl_DescriptionCylinderConcrete", "dbl_InnerDiameter")
                        If convertedInnerDiameter.HasValue AndAlso convertedInnerDiameter.Value > 0 Then
                            ' For example, OD 0.9 m and ID 0.72 m give 0.5·(90 − 72) = 9 cm.
                            wallThickness = 0.5 * (outerDiameter - convertedInnerDiameter.Value * 100)
                        End If
                    End If
                ElseIf foundation.SectionProperties.ContainsKey("InnerDiameter") Then
                    Dim convertedInnerDiameter = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                             CDbl(foundation.SectionProperties("InnerDiameter")), "tbl_DescriptionCylinderConcrete", "dbl_InnerDiameter")
                    If convertedInnerDiameter.HasValue AndAlso convertedInnerDiameter.Value > 0 Then
                        wallThickness = 0.5 * (outerDiameter - convertedInnerDiameter.Value * 100)
                    End If
                End If

            End If

            ' Assign hollow circular section properties based on physical geometry
            hollowSection.H = outerDiameter
            ' The inside diameter never falls below 10% of the outer diameter. A 90 cm section
            ' with a 50 cm wall would give −10 cm, so it becomes 9 cm.
            hollowSection.Dinside = Math.Max(outerDiameter - 2 * wallThickness, 0.1 * outerDiameter)
            hollowSection.Type = FoundationSectionType.FDS_CYLN_HOLLOW

            ' The name is GREEK_PHI followed by the outer diameter in mm, so 90 cm gives "900mm"
            ' after the symbol.
            hollowSection.Name = $"{GREEK_PHI}{outerDiameter * 10:F0}mm"

            ' Add reinforcement pattern - moderate for hollow sections
            hollowSection.RStop(0).N = 8
            ' Only the RStop(0) layer is filled here; no bottom layer is set for this section.
            hollowSection.RStop(0).C = 9 ' 3.5 inch cover
            hollowSection.RStop(0).R = Rebars(8) 'Default #8 rebar
            hollowSection.Sv = 15 ' 15 cm spacing
            hollowSection.Rv = Rebars(2)  'Default #3 rebar

            ' Assign concrete material based on FHWA strength data
            hollowSection.ConcMatIndex = SetFHWAConcreteMaterialFixed(foundation, iConc, P3)

            ' Additional reinforcement from physical table fields
            If foundation.SectionProperties IsNot Nothing Then
                ' Calculate number of bars from total reinforcement area
                If foundation.SectionProperties.ContainsKey("ReinforcementTotalXArea") Then
                    ' The rebar fields here are converted with the drilled-shaft table's
                    ' descriptors rather than the cylinder table's.
                    Dim convertedRebarArea = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                        CDbl(foundation.SectionProperties("ReinforcementTotalXArea")), "tbl_DescriptionDrilledShaft", "dbl_ReinforcementTotalXArea")
                    If convertedRebarArea.HasValue AndAlso convertedRebarArea.Value > 0 Then
                        ' Calculate individual bar properties from total area
                        Dim singleBarArea As Double = hollowSection.RStop(0).R.Ast
                        If singleBarArea > 0 Then
                            ' The same 4–20 clamp as the square section applies, but the whole
                            ' count goes into RStop(0). A ratio of 12.6 gives 13 bars.
                            Dim numberOfBars As Integer = Math.Max(4, Math.Min(20, CInt(convertedRebarArea.Value / singleBarArea)))
                            hollowSection.RStop(0).N = numberOfBars
                        End If
                    End If
                End If

                ' Reinforcement yield strength from table
                If foundation.SectionProperties.ContainsKey("ReinforcementYieldStrength") Then
                    Dim convertedYieldStrength = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                     CDbl(foundation.SectionProperties("ReinforcementYieldStrength")), "tbl_DescriptionDrilledShaft", "dbl_ReinforcementYieldStrength")
                    If convertedYieldStrength.HasValue AndAlso convertedYieldStrength.Value > 0 Then
                        Console.WriteLine($"Rebar yield strength: {convertedYieldStrength.Value} MPa")
                    End If
                End If
            End If
            ' The area is computed from the final outer and inside diameters, and the layer areas
            ' follow from the final bar count.
            hollowSection.A = hollowSection.ReturnGrossConcreteArea(0)
            ' Calculate reinforcement layer areas for proper behavior
            hollowSection.SetReinforcementLayerAreas()
            Return hollowSection

        Catch ex As Exception
            Console.WriteLine($"Error creating drilled shaft section: {ex.Message}")
            Return Nothing
        End Try
    End Function

#End Region
#End Region


End Module
