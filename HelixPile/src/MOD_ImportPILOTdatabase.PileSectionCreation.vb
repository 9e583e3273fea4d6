Partial Module MOD_ImportPILOTdatabase


    ' === STEEL PIPE SECTIONS === '
    ' Creates simple steel pipe sections for steel pipe piles
    Private Function CreateSteelPipeSection(ByVal foundation As PILOTLoadTestRecord, ByVal targetUnitSystem As Integer) As ConcreteSection
        Try
            ' Create steel pipe section
            Dim section As New ConcreteSection(0)

            ' Create a SteelBeam object and configure it
            Dim pipeBeam As New SteelBeam()
            pipeBeam.Fy = Steel(0).Fb
            pipeBeam.E = Math.Min(Steel(0).E, 200100)
            pipeBeam.Type = BeamType.Pipe

            ' Diameter from the section description or default (typical 12" pipes)
            ' Wall thickness from the pile cross-sectional area
            Dim diameter As Double = 12.0 ' Default 12 inches (typical pipe pile)
            Dim wallThickness As Double = 0.5 ' Default 0.5 inch wall thickness
            Dim fillConcrete As Boolean = False

            If foundation.Section IsNot Nothing Then

                Debug.Print("Steel beam or pipe info:=" & foundation.Section)


                ' Checks run in ascending size and each match overwrites the last, so the largest
                ' listed size found in the text wins; a description holding both "10" and "16"
                ' gives 16. Text with none of these keeps 12.
                If foundation.Section.Contains("10") Then diameter = 10
                If foundation.Section.Contains("12") Then diameter = 12
                If foundation.Section.Contains("16") Then diameter = 16
                If foundation.Section.Contains("18") Then diameter = 18

                ' These override the Steel(0) values only when a description exists; without one,
                ' E stays capped at 200100 and Fy stays at Steel(0).Fb.
                pipeBeam.E = 29000 ' Approximately 2.9 x 10^4 Ksi for steel.
                pipeBeam.Fy = 42  ' Ksi yield strength
            End If

            ' Extract wall thickness from cross-sectional area if available
            If foundation.PileCrossSectionalArea IsNot Nothing Then
                ' If parsing fails GetPipeThickness is not called and the thickness keeps its 0.5
                ' in default.
                Dim pileArea As Double = -1
                If Double.TryParse(foundation.PileCrossSectionalArea, pileArea) Then
                    ' A result of zero or less is replaced with 1.0 in just below.
                    wallThickness = GetPipeThickness(diameter, pileArea)
                End If
            End If

            ' In case the thickness could not be determined, use a reasonable default
            If wallThickness <= 0 Then wallThickness = 1.0


            ' Create descriptive name with both diameter and thickness
            pipeBeam.Name = $"PP{diameter:F3}x{wallThickness:F3}"
            ' With a 12 in pipe and a 0.5 in wall the name above reads PP12.000x0.500.
            pipeBeam.tP = wallThickness

            ' Calculate pipe properties
            CalculateSteelbeamPipe(pipeBeam, diameter, wallThickness)

            ' Configure section properties
            section.SteelSecHasConc = fillConcrete  ' Typically no concrete fill

            ' Add steel beam to section
            Dim positionedBeam As New PositionedSteelBeam()
            positionedBeam.BM = pipeBeam
            section.SteelBMS = New List(Of PositionedSteelBeam)
            section.SteelBMS.Add(positionedBeam)

            section.Type = ConcreteSectionType.Pipe_HSS
            If fillConcrete Then
                section.H = pipeBeam.D - 2 * pipeBeam.tP
                section.SteelSecHasConc = True
                section.Type = ConcreteSectionType.Pipe_HSS
                section.SteelSecHasConc = True
            End If

            ' NAME THE SECTION SAME AS THE PIPE BEAM.
            section.Name = pipeBeam.Name

            Return section

        Catch ex As Exception

            ' Any failure returns Nothing instead of throwing; AddConcreteSectionsToSections drops
            ' Nothing entries.
            Console.WriteLine($"Error creating steel pipe section: {ex.Message}")
            Return Nothing

        End Try

    End Function

    ' === TIMBER PILES === '
    Private Function CreateTimberSections(ByVal foundation As PILOTLoadTestRecord, ByVal targetUnitSystem As Integer, ByRef P3 As Project3D_Deep) As List(Of ConcreteSection)
        ' Created outside the Try so the catch can still add its fallback section to it.
        Dim L As New List(Of ConcreteSection)
        Try
            ' Timber piles are tapered, use typical diameters (12" base)
            Dim topDiameter As Double = 12.0
            Dim tipDiameter As Double = 8.5

            ' Extract from section description if available
            If foundation.Section IsNot Nothing Then
                ' As with pipes, the last matching check wins, and "55" and "60" both give 18;
                ' with no match the top stays 12.
                If foundation.Section.Contains("45") Then topDiameter = 14
                If foundation.Section.Contains("50") Then topDiameter = 16
                If foundation.Section.Contains("55") Then topDiameter = 18
                If foundation.Section.Contains("60") Then topDiameter = 18
            End If
            ' This local iConc is separate from the ByRef material counter used by the concrete
            ' routines.
            Dim iConc As Integer = 0
            Dim fillConcrete As Boolean = False
            If iConc <> 0 AndAlso fillConcrete AndAlso Math.Abs(tipDiameter - topDiameter) > 2.0 Then

                ' Create the top-end section
                Dim TimberSectionTop As ConcreteSection = CreateSingleTimberSection(foundation, topDiameter, $"Timber-Top-{topDiameter:F2}inches", P3)
                If TimberSectionTop IsNot Nothing Then
                    L.Add(TimberSectionTop)
                End If

                ' Create the tip-end section
                Dim TimberSectionTip As ConcreteSection = CreateSingleTimberSection(foundation, tipDiameter, $"Timber-Tip-{tipDiameter:F2}inches", P3)
                If TimberSectionTip IsNot Nothing Then
                    L.Add(TimberSectionTip)
                End If

            Else
                ' One section representing the entire pile length
                Dim TimberSectionCombined As ConcreteSection = CreateSingleTimberSection(foundation, topDiameter, $"Timber-Top-{topDiameter:F2}inches", P3)
                If TimberSectionCombined IsNot Nothing Then
                    L.Add(TimberSectionCombined)
                End If
            End If


            Return L
        Catch ex As Exception
            ' Default timber section
            Dim TimberSectionCombined As ConcreteSection = CreateSingleTimberSection(foundation, 12, $"Timber-Top-{12:F2}inches", P3)
            If TimberSectionCombined IsNot Nothing Then
                L.Add(TimberSectionCombined)
            End If
            Return L
        End Try
    End Function

    Private Function CreateSingleTimberSection(ByVal foundation As PILOTLoadTestRecord, ByVal diameter As Double, ByVal sectionName As String, ByRef P3 As Project3D_Deep) As ConcreteSection
        Try
            ' Create timber section with diameter and name
            Dim section As New ConcreteSection(0)

            section.H = diameter
            section.Type = ConcreteSectionType.Timber ' Timber is type 10
            section.Name = sectionName
            section.ConcMatIndex = 0 ' Timber section, not concrete
            section.RStop(0).N = 0 ' Timber does not have rebars in the cross section.
            section.RSbot(0).N = 0 ' Timber does not have rebars in the cross section.
            section.Sv = 0 ' No spiral reinforcement for timber sections.
            section.Rv = Rebars(0) ' No vertical rebars for timber sections.
            ' A 12 in diameter gives 12² × π / 4 ≈ 113.1 in².
            section.A = diameter ^ 2 * Math.PI / 4 ' Area for round cross-section in inches^2.
            section.TimberMatIndex = 0 ' maybe map timber species to a material index
            ' Every timber section uses TimberMatIndex 0, so each call rewrites the same
            ' P3.Timber(0) entry and all timber sections in a project share one material.
            ModifyTimberForTimber(section.TimberMatIndex, foundation, P3) ' MODIFY MATERIAL FOR TIMBER PILES
            Console.WriteLine($"Created timber section: {section.Name} with diameter {diameter} m")

            Return section

        Catch ex As Exception
            Console.WriteLine($"Error creating single timber section: {ex.Message}")
            Return Nothing
        End Try
    End Function

    ' MODIFICATION OF TIMBER PILES
    Private Sub ModifyTimberForTimber(ByVal concIndex As Integer, ByVal foundation As PILOTLoadTestRecord, ByRef P3 As Project3D_Deep)
        Try

            ' It should not change without very good reason because test results depend upon it.

            ' Lock in proven working values - DO NOT CHANGE BY SCRIPT
            P3.Timber(concIndex).Name = "Timber-DF"
            P3.Timber(concIndex).Fc = 3.0 ' Ksi
            P3.Timber(concIndex).Fb = 40.0 ' Ksi
            P3.Timber(concIndex).Fv = 0.3 'ksi
            P3.Timber(concIndex).E = 4000.0 ' Ksi
            ' Ft may be unallocated; without this check the assignment would throw, and the catch
            ' would skip FcTP, v, g, eru and the final Fb/Fv adjustment.
            If P3.Timber(concIndex).Ft IsNot Nothing Then
                P3.Timber(concIndex).Ft(0) = 8.0
            End If
            P3.Timber(concIndex).FcTP = 100.0
            P3.Timber(concIndex).v = 0.35
            P3.Timber(concIndex).g = 0.58
            P3.Timber(concIndex).eru = 0.01


            ' This material is already copied into project3D_Deep class. Then we modify it a bit here.
            P3.Timber(concIndex).Fb = P3.Timber(concIndex).Fc
            P3.Timber(concIndex).Fv = 0.25 * P3.Timber(concIndex).Fb

            Console.WriteLine($"Final timber material properties: fc={P3.Timber(concIndex).Fc} Ksi, E={P3.Timber(concIndex).E} ksi, γ={P3.Timber(concIndex).g} kcf³")

        Catch ex As Exception
            Console.WriteLine($"Error setting timber material properties: {ex.Message}")
        End Try
    End Sub

    Private Function CreateSquareConcreteSection(ByVal foundation As PILOTLoadTestRecord, ByVal targetUnitSystem As Integer, ByRef iConc As Integer, ByRef P3 As Project3D_Deep) As ConcreteSection
        Try
            ' Create square concrete section
            Dim section As New ConcreteSection(0)

            ' The size is fixed at 14 in whatever the record says, so the name is always
            ' SQ14.00inches.
            Dim Siz As Double = 14.0
            section.H = Siz
            section.Type = ConcreteSectionType.Rectangle
            ' Bf and Tw equal to H make the rectangle square.
            section.Bf = Siz
            section.Tw = Siz

            section.Name = $"SQ{Siz:F2}inches"

            ' Reinforcement
            section.RStop(0).N = 4
            section.RStop(0).C = 7.5
            section.RStop(0).R = Rebars(8) ' Start with #8 main bars
            section.RSbot(0).N = 4
            section.RSbot(0).C = 7.5
            section.RSbot(0).R = Rebars(8) ' Start with #8 main bars
            section.Sv = 6
            section.Rv = Rebars(2) ' Start with #2 spirals

            section.ConcMatIndex = SetPilotPolyconcreteMarerialFixed(foundation, iConc, P3)
            Dim dt As Double
            section.A = section.ReturnGrossConcreteArea(dt)
            section.SetReinforcementLayerAreas()

            Return section

        Catch ex As Exception

            Console.WriteLine($"Error creating square concrete section: {ex.Message}")
            Return Nothing

        End Try

    End Function

    Private Function SetPilotPolyconcreteMarerialFixed(ByVal foundation As PILOTLoadTestRecord, ByRef iConc As Integer, ByRef P3 As Project3D_Deep) As Integer
        Try

            ' This value is used as the concrete Fc in ksi, both for the match below and for a new
            ' material.
            Dim concreteThickness As Double = 5.0

            ' Use an existing material with close strength if there is one
            For I01 As Integer = 0 To P3.Concrete.GetUpperBound(0)
                ' The first material within 1 ksi of 5.0 (above 4.0 and below 6.0) is returned,
                ' and nothing is changed or created.
                If Math.Abs(P3.Concrete(I01).Fc - concreteThickness) < 1 Then
                    Return I01
                End If
            Next
            ' Otherwise create a new material
            iConc = iConc + 1
            If iConc > P3.Concrete.GetUpperBound(0) Then
                Dim L90 As Integer = P3.Concrete.GetUpperBound(0) + 1
                ReDim Preserve P3.Concrete(L90)
                MOD_Materials.Copy_Material(P3.Concrete(L90 - 1), P3.Concrete(L90))
                iConc = L90
            End If

            ' Set material properties - polymer concrete for fixed version
            P3.Concrete(iConc).Name = $"PC{concreteThickness:F3}"
            P3.Concrete(iConc).Fc = concreteThickness  ' ksi, concrete compressive strength
            ' 57000 × √5.0 ≈ 127,460.
            P3.Concrete(iConc).E = 57000.0 * Math.Sqrt(concreteThickness) ' elastic modulus
            P3.Concrete(iConc).FcTP = 10.0
            P3.Concrete(iConc).g = 0.15
            P3.Concrete(iConc).v = 0.2
            P3.Concrete(iConc).eru = 0.003

            Return iConc

        Catch ex As Exception
            Console.WriteLine($"Error setting polyconcrete material: {ex.Message}")
            ' On error the index is still returned, floored at 0, so the section may point at a
            ' slot whose properties were only partly set.
            Return Math.Max(iConc, 0)
        End Try
    End Function

    ' === CONCRETE-FILLED MONOTUBE SECTIONS === '
    ' Monotubes taper. They use a concrete core surrounded by a steel tube.
    Private Function CreateMonotubeSections(ByVal foundation As PILOTLoadTestRecord, ByVal targetUnitSystem As Integer, ByRef iConc As Integer, ByRef P3 As Project3D_Deep) As List(Of ConcreteSection)
        Dim L As New List(Of ConcreteSection)

        Try

            ' Monotube dimensions, given in cm and converted to inches below
            Dim topSizeInches As Double = 35.56 ' Default: 14" in cm
            Dim midSizeInches As Double = 20.32 ' Default: 8" in cm
            Dim totalWallThicknessInches As Double = 0.376 ' default


            Dim iMat As Integer = 0
            Dim fillConcrete As Boolean = False

            ' Ensure that the top size is larger than the mid size, swapping them if necessary.
            If topSizeInches < midSizeInches Then
                SwapValues(topSizeInches, midSizeInches)
            End If

            ' Set minimum and maximum diameters and tubing wall thicknesses for monotubes.

            If topSizeInches < 15 Then
                ' Limits are in centimetres: sizes below 15 reset to their defaults, a top above
                ' 60 becomes 50 and a mid above 60 becomes 40; a wall outside 0.2 to 3 goes back
                ' to 0.376.
                topSizeInches = 35.56
            End If
            If topSizeInches > 60 Then
                topSizeInches = 50
            End If
            If midSizeInches < 15 Then
                midSizeInches = 20.32
            End If
            If midSizeInches > 60 Then
                midSizeInches = 40
            End If
            If totalWallThicknessInches < 0.2 Then
                totalWallThicknessInches = 0.376
            End If
            If totalWallThicknessInches > 3 Then
                totalWallThicknessInches = 0.376
            End If
            Debug.Print("topSizeInches=" & topSizeInches)
            Debug.Print("midSizeInches=" & midSizeInches)
            Debug.Print("totalWallThicknessInches=" & totalWallThicknessInches)


            ' Convert centimeters to inches.
            topSizeInches *= 0.39370078740157477
            ' 35.56 cm becomes 14.0 in, 20.32 cm becomes 8.0 in and 0.376 cm becomes about 0.148
            ' in. The limits above act on the centimetre values, before this conversion.
            midSizeInches *= 0.39370078740157477
            totalWallThicknessInches *= 0.39370078740157477

            If iMat <> 0 AndAlso fillConcrete AndAlso Math.Abs(midSizeInches - topSizeInches) > 2.0 Then

                ' Create the top-end section
                Dim newMonotubeTopSection As ConcreteSection = CreateSingleMonotubeSection(foundation, topSizeInches, totalWallThicknessInches, iConc, $"Monotube-Top-{topSizeInches:F3}x{totalWallThicknessInches:F3}inches", P3)
                If newMonotubeTopSection IsNot Nothing Then
                    L.Add(newMonotubeTopSection)
                End If

                ' Create the tip-end section
                Dim newMonotubeTipSection As ConcreteSection = CreateSingleMonotubeSection(foundation, midSizeInches, totalWallThicknessInches, iConc, $"Monotube-Tip-{midSizeInches:F3}x{totalWallThicknessInches:F3}inches", P3)
                If newMonotubeTipSection IsNot Nothing Then
                    L.Add(newMonotubeTipSection)
                End If

            Else

                ' Create one monotube section representing the entire pile length
                Dim newCombinedMonotubeSection As ConcreteSection = CreateSingleMonotubeSection(foundation, topSizeInches, totalWallThicknessInches, iConc, $"Monotube-{topSizeInches:F3}x{totalWallThicknessInches:F3}inches", P3)
                If newCombinedMonotubeSection IsNot Nothing Then
                    L.Add(newCombinedMonotubeSection)
                End If

            End If

            Return L



        Catch ex As Exception
            ' These values are already inches and skip the centimetre conversion: 14 in is 355.6
            ' mm and 0.279 in is about 7.1 mm, matching the name.
            Dim NewMonotubeSectionDefault As ConcreteSection = CreateSingleMonotubeSection(foundation, 14, 0.279, iConc, "Monotube-Default-356x7mm", P3)
            If NewMonotubeSectionDefault IsNot Nothing Then
                L.Add(NewMonotubeSectionDefault)
            End If

            Return L ' default one section for monotube
        End Try

    End Function

    Private Function CreateSingleMonotubeSection(ByVal foundation As PILOTLoadTestRecord, ByVal diameter As Double, ByVal wallThickness As Double, ByRef iConc As Integer, ByVal sectionName As String, ByRef P3 As Project3D_Deep) As ConcreteSection
        Try
            ' Create concrete-filled monotube section from diameter and wall thickness

            Dim section As New ConcreteSection(0)

            ' Add the steel monotube beam for this section

            Dim monotubeBeam As New SteelBeam()
            monotubeBeam.Fy = P3.Steel(0).Fb ' Fy should be in Ksi.
            monotubeBeam.E = P3.Steel(0).E
            monotubeBeam.Type = BeamType.Pipe

            monotubeBeam.Name = sectionName

            ' calculates Pipe beam properties.

            monotubeBeam.tP = wallThickness ' Set tP first

            InterfaceAdditionalFunctions.CalculateSteelbeamPipe(monotubeBeam, diameter, wallThickness) ' (b As SteelBeam, Dia As Double, tWall As Double)

            ' Create the positioned steel beam
            Dim positionedBeam As New PositionedSteelBeam()
            positionedBeam.BM = monotubeBeam
            section.SteelBMS = New List(Of PositionedSteelBeam)
            section.SteelBMS.Add(positionedBeam)

            ' Configure section as concrete-filled pipe
            section.Type = ConcreteSectionType.Pipe_HSS
            ' D is read after CalculateSteelbeamPipe has run on the outer diameter, so this line
            ' has to stay below that call. With 14.0 in and a 0.148 in wall the core is about
            ' 13.70 in.
            section.H = monotubeBeam.D - 2 * monotubeBeam.tP ' Core diameter
            section.SteelSecHasConc = True

            ' Set concrete material for the core (unreinforced)
            section.ConcMatIndex = SetMonotubeConcreteMaterial(iConc, P3)
            section.Name = monotubeBeam.Name


            Console.WriteLine($"Created monotube section: {section.Name} with outer diameter {diameter} cm, wall thickness {wallThickness} cm, concrete filled")

            Return section

        Catch ex As Exception
            Console.WriteLine($"Error creating single monotube section: {ex.Message}")
            Return Nothing
        End Try
    End Function

    Private Function SetMonotubeConcreteMaterial(ByRef iConc As Integer, ByRef P3 As Project3D_Deep) As Integer
        Try

            ' Use regular concrete for core of monotube
            Dim concreteStrength As Double = 4.0  ' ksi for regular concrete core
            For I01 As Integer = 0 To P3.Concrete.GetUpperBound(0)
                ' If a material with close strength is already there then just use that one.
                If Math.Abs(P3.Concrete(I01).Fc - concreteStrength) < 1 Then
                    Return I01
                End If
            Next
            ' Create a new monotube concrete material
            iConc = iConc + 1
            If iConc > P3.Concrete.GetUpperBound(0) Then
                Dim L90 As Integer = P3.Concrete.GetUpperBound(0) + 1
                ReDim Preserve P3.Concrete(L90)
                MOD_Materials.Copy_Material(P3.Concrete(L90 - 1), P3.Concrete(L90))
                iConc = L90
            End If

            P3.Concrete(iConc).Name = $"MT-C{concreteStrength:F2}"
            P3.Concrete(iConc).Fc = concreteStrength  ' ksi, concrete compressive strength
            ' 57000 × √4.0 = 114,000.
            P3.Concrete(iConc).E = 57000.0 * Math.Sqrt(concreteStrength)  ' Est elastic modulus of concrete
            P3.Concrete(iConc).FcTP = 10.0
            P3.Concrete(iConc).g = 0.15
            P3.Concrete(iConc).v = 0.2
            P3.Concrete(iConc).eru = 0.003

            Return iConc

        Catch ex As Exception
            Console.WriteLine($"Error setting monotube concrete material: {ex.Message}")
            Return Math.Max(iConc, 0)
        End Try
    End Function

    Private Sub AddConcreteSectionsToSections(ByRef sections As List(Of Object), ByRef L As List(Of ConcreteSection))

        ' Add all concrete sections

        For Each section In L
            ' Sections that failed to build come back as Nothing and are skipped here.
            If section IsNot Nothing Then
                sections.Add(addConcreteSectiontoNonhelical(section))
            End If
        Next

    End Sub


    ' PILOT LOAD TEST RECORD CLASS
    ' Represents a single pile load test record from the PILOT database
    ' Contains identifiers, dates, embedded length, and many other fields
    Partial Public Class PILOTLoadTestRecord

        Public Property ID As Integer
        Public Property TestFolder As String

    End Class

End Module
