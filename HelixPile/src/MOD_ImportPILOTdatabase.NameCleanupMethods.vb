Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports DeepEx

Imports System.Drawing
Imports HelixPile.MODsoils
Imports HelixPile.MODMatrix

Imports Microsoft.Office.Interop
Imports HelixPile.Triangulate


Partial Module MOD_ImportPILOTdatabase


#Region "Default Soil and Boring Creation Methods"

    ''' <summary>
    ''' Creates a default soil with reasonable properties for cases with no soils
    ''' </summary>
    Private Function CreateDefaultSoil(ByRef P3 As Project3D_Deep) As Soil
        Dim defaultSoil As New Soil(False)
        defaultSoil.Name = "Default Sand"
        defaultSoil.Description = "Default sand soil"
        defaultSoil.SoilType = SoilType.Sand
        defaultSoil.ASTMcode = SoilCode.SP

        ' Set reasonable values for a sand soil
        defaultSoil.gt = 115.0
        defaultSoil.gd = 110.0
        defaultSoil.E = 500.0
        defaultSoil.FR = 30.0
        defaultSoil.m = 0.5
        defaultSoil.Model = 1 ' ModulusPY=1=E, VsPL=2 =Vs
        defaultSoil.Pref = 2

        ' Apply defaults based on soil type
        SetDefaultSoilProperties(defaultSoil, P3)

        ' Set analysis parameters
        SetAnalysisParameters(defaultSoil)

        defaultSoil.Color = GetSoilTypeColor(defaultSoil.SoilType)
        Return defaultSoil
    End Function

    ''' <summary>
    ''' Returns appropriate color for soil type
    ''' </summary>
    Private Function GetSoilTypeColor(soilTypeValue As Integer) As Color
        Select Case soilTypeValue
            Case SoilType.Clay
                Return Color.FromArgb(205, 133, 63)    ' Peru (brown)
            Case SoilType.Sand
                Return Color.FromArgb(238, 203, 173)   ' Peachpuff
            Case SoilType.Silt
                Return Color.FromArgb(188, 143, 143)   ' Rosy brown
            Case SoilType.GnC
                Return Color.FromArgb(169, 169, 169)   ' Dark gray
            Case SoilType.Rock
                Return Color.FromArgb(105, 105, 105)   ' Dim gray
            Case SoilType.Organic
                Return Color.FromArgb(160, 82, 45)     ' Sienna (dark brown)
            Case Else
                Return Color.FromArgb(220, 220, 220)   ' Light gray
        End Select
    End Function



    ''' <summary>
    ''' Sets default geotechnical properties based on soil type
    ''' </summary>
    Private Sub SetDefaultSoilProperties(ByRef s As Soil, ByRef P3 As Project3D_Deep)
        ' Set default properties based on soil type
        Dim Es_MPa As Double = 20000 'kN/m2 to  (57.3 to 572 kn/m2 is "soft" to "medium stiff")
        Dim Es_English As Double = 30000 'ksf = 62.4 pcf
        ' Both values are the same whether or not E is zero.
        If s.E = 0 Then
            Es_MPa = 20000
            Es_English = 30000
        End If
        Select Case s.SoilType
            Case SoilType.Clay
                ' Clay soil defaults
                If s.FR = 0 Then s.FR = 25 'if we are here, then something is suspect, most likely the GT and GD got mixed up
                ' c is 2 only when gt exceeds 160, and Su is 100 only when gt exceeds 20. At gt =
                ' 115, that gives c = 0 and Su = 100.
                If s.c = 0 Then s.c = If(s.gt * 0.1 > 16, 2, 0) ' Small cohesion
                If s.Su = 0 Then s.Su = If(s.gt * 0.8 > 16, 100, 50) ' Undrained shear strength
                ' Non-metric clay gets Es_MPa, i.e. 20000, when E is zero.
                If s.E = 0 Then s.E = If(P3.GeneralInfo.UnitSystem = MODGlobal.UnitsType.Metric, 250, Es_MPa)
                s.PYmodel = 6 ' Matlock soft clay model
                s.IsUndrained = True
                s.e50 = 0.02
                s.m = 0.8
                ' Set m parameter for reasonable p-y curves
            Case SoilType.Sand
                ' Sand soil defaults
                If s.FR = 0 Then s.FR = 32 ' 38 For MP and 32 for TN ' DOT has sand with angle such as 40 deg, very high and not realistic
                If s.c = 0 Then s.c = 0
                If s.E = 0 Then s.E = If(P3.GeneralInfo.UnitSystem = MODGlobal.UnitsType.Metric, 400, Es_English) ' Barton et al. 1983
                s.PYmodel = 1 ' API sand model, 2=mPY, 3=CPT based, 4=Cone
                s.IsDrained = True
                ' Set m parameter for API sand (m is typically 0.5)
                s.m = 0.5
                s.kReese = 10000 ' Default k-Reese parameter kN/m3 Liu et al. 2011
            Case SoilType.Silt
                ' Silt soil defaults
                If s.FR = 0 Then s.FR = 26
                s.c = 0
                If s.E = 0 Then s.E = If(P3.GeneralInfo.UnitSystem = MODGlobal.UnitsType.Metric, 250, 17500) ' based on Barton etal. 1983
                s.PYmodel = 2 ' mPY
                s.m = 0.7
                s.kReese = 8000 ' Default k-Reese parameter lb/in3 Liu et al. 2011
            Case SoilType.GnC
                ' Sandy Gravel, Clayey Gravel, and similar
                'these are undrained friction angle so triaxial tests must be consolidated undrained to be comparable to these values, it is a bit of a mixture here
                If s.FR = 0 Then s.FR = 38
                If s.c = 0 Then s.c = 0
                If s.E = 0 Then s.E = If(P3.GeneralInfo.UnitSystem = MODGlobal.UnitsType.Metric, 900, 67500) 'based on Barton etal. 1983 35 to 40 triaxial
                s.PYmodel = 1 ' API sand model, 2=mPY, 3=CPT based, 4=Cone
                s.IsDrained = True
                ' Set m parameter for API sand (m is typically 0.5)
                s.m = 0.5
                s.kReese = 25000 ' Default k-Reese parameter lb/in3 Liu et al. 2011
            Case SoilType.Rock
                ' Rock defaults
                If s.FR = 0 Then s.FR = 45 ' Estimated friction angle for rock
                If s.c = 0 Then s.c = If(P3.GeneralInfo.UnitSystem = MODGlobal.UnitsType.Metric, 500, 3500) ' Default cohesion for rock
                If s.E = 0 Then s.E = If(P3.GeneralInfo.UnitSystem = MODGlobal.UnitsType.Metric, 3500, 350000) ' Default modulus (Whitney et al. 2010)
                s.PYmodel = 5 ' Use weak rock p-y curve (Reese et al. 2006)
                ' Runs after c is defaulted, so English-unit rock with no values gets c = 3500 and
                ' RockQu = 7000.
                If s.RockQu = 0 Then s.RockQu = s.c * 2 ' Unconfined compressive strength (Reese et al. 2006)
        End Select

        ' Set other common default properties
        If s.v = 0 Then s.v = 0.3 ' Default Poisson's ratio
        If s.Pref = 0 Then s.Pref = If(P3.GeneralInfo.UnitSystem = MODGlobal.UnitsType.Metric, 2116, 100) ' Default reference pressure
        ' Computed after FR is defaulted: FR = 32 gives KoNC = 1 - 0.530 = 0.470. Types not listed
        ' above keep FR as given, so FR = 0 gives KoNC = 1.
        s.KoNC = 1 - Math.Sin(s.FR * Math.PI / 180) ' Normally consolidated Ko
        s.nOCR = 0.8 ' Default Ko exponent for OCR
        s.OCR = 1 ' Default OCR (normally consolidated)
        s.rEur = 3 ' Default unload-reload modulus ratio, range: 1 to 4
        s.nHammer = 70 ' Default hammer efficiency percentage
    End Sub

    ''' <summary>
    ''' Sets appropriate analysis parameters based on soil type
    ''' </summary>
    Private Sub SetAnalysisParameters(ByRef s As Soil)
        ' Set flags based on soil type
        s.IsDrained = True
        If s.e50 <= 0 Then s.e50 = 0.02 ' Default for clay strain at 50% stress
        ' Set analysis type and model based on soil type
        Select Case s.SoilType
            Case SoilType.Clay
                s.Model = 1 ' ModulusPY=1=E, VsPL=2 =Vs
                s.SpringType = 3 '1=Gmax&m, 2=Vs, 3=mPy, 1 to 2 for Organic clay
                s.UnDrainedType = 0 ' G=E/[2(1+v)], above, v=0.49  'CorrelationType= 4=OCR Mayne,1=G/SuNC=105 from hardening soil, =445 from Ohta et al. 1978, = 1308/(1+1.48Ip), 1=Darendeli(2001)
                s.IsUndrained = True
                s.v = 0.4 ' Default Poisson's ratio for cohesive soils
            Case SoilType.GnC, SoilType.Organic
                ' For gravel and organic soils
                If s.kReese <= 0 Then s.kReese = 60
                s.Model = 1 ' Gmax
                s.SpringType = 0 ' 1=Gmax&Gr
                s.IsDrained = True
                s.v = 0.3 ' Default Poisson's ratio
            Case SoilType.Sand
                ' For sand
                s.Model = 1 ' Es/E50=1, E'50=2
                s.SpringType = 0 ' API Rp2A Sand
                s.IsDrained = True
                If s.kReese <= 0 Then s.kReese = 30
                s.v = 0.35 ' Default Poisson's ratio for cohesionless soils
            Case SoilType.Silt
                'silt usually dry peak angle of friction is a little larger than phi
                s.Model = 1 ' Es/E50=1, E'50=2
                s.SpringType = 1 ' mPY
                If s.kReese <= 0 Then s.kReese = 20
                s.v = 0.35 ' Default Poisson's ratio for fine-grained cohesionless soils
            Case SoilType.Rock
                s.Model = Ch35RockModel.VuggYes  ' Vuggy limestone
                s.SpringType = 0 ' Powell & Qing 2007
                If s.kReese <= 0 Then s.kReese = 250
                s.v = 0.15 ' Default Poisson's ratio for rock
        End Select
        ' Types without their own fallback get 30 when kReese is not set.
        If s.kReese <= 0 Then s.kReese = 30

        ' Set typical Kx and Kz values for permeability
        s.Kx = If(s.SoilType = SoilType.Clay, 0.00000001, 0.00001)
        s.Kz = s.Kx * 0.3 ' Vertical permeability often lower than horizontal
    End Sub

    ''' <summary>
    ''' Creates a default boring with a single soil layer at the given elevation
    ''' </summary>
    Private Sub CreateDefaultBoring(ByRef P3 As Project3D_Deep, groundElevation As Double)

        ' Create a new soil boring object
        Dim newBoring As New Boring(False, False)

        ' Set the basic boring properties
        newBoring.Name = "Default Boring"
        newBoring.X = 0 ' Default coordinates
        newBoring.Y = 0
        newBoring.Z = groundElevation
        ' A layer is added only when the project has exactly one soil; with no soils or with
        ' several soils, nothing is added here.
        If P3.Soils.Count <= 1 Then
            If P3.Soils.Count > 0 Then
                ' Create a soil layer at the ground surface
                Dim defaultLayer As New SoilLayer()
                defaultLayer.EL = groundElevation - 10 ' 10 units thick by default
                defaultLayer.LayerIndx = 1
                defaultLayer.OCR = 1
                defaultLayer.Ko = 0.5
                ' Add the layer to the boring
                newBoring.MyLayers.Add(defaultLayer)
            End If
        End If
        ' Index 1 must already exist by this point, whether or not the block above added a layer.
        newBoring.MyLayers(1).LayerIndx = 1
        newBoring.MyLayers(1).EL = groundElevation
        newBoring.MyLayers(1).LayerIndx = 1
        newBoring.MyLayers(1).OCR = 1
        newBoring.MyLayers(1).Ko = 0.5

        ' Add the boring to the project
        P3.Borings.Add(newBoring)

    End Sub

#End Region

#Region "Name Cleanup Methods"

    ''' <summary>
    ''' Cleans up boring names by ensuring uniqueness and fixing blanks
    ''' </summary>
    Private Sub CleanUpBoringNames(ByRef P3 As Project3D_Deep)
        ' Check if we have valid borings
        If P3 Is Nothing OrElse P3.Borings Is Nothing OrElse P3.Borings.Count = 0 Then
            Return
        End If

        ' A failure stops renaming partway; borings already renamed keep their new names.
        Try
            ' Create a HashSet for quick lookup of existing names
            Dim existingNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim renamedCount As Integer = 0

            ' First pass: collect all non-blank, non-duplicate names
            For i = 1 To P3.Borings.Count - 1
                Dim boringName As String = P3.Borings(i).Name
                If Not String.IsNullOrEmpty(boringName) AndAlso Not existingNames.Contains(boringName) Then
                    existingNames.Add(boringName)
                End If
            Next

            ' Second pass: fix blanks and duplicates
            For i = 1 To P3.Borings.Count - 1
                Dim currentName As String = P3.Borings(i).Name
                Dim needsNewName As Boolean = False

                ' Check if name is blank
                If String.IsNullOrEmpty(currentName) Then
                    needsNewName = True
                Else
                    ' Check if name is duplicate (case-insensitive)
                    Dim duplicateCount As Integer = 0
                    For j = 0 To P3.Borings.Count - 1

                        If String.Equals(P3.Borings(j).Name, currentName, StringComparison.OrdinalIgnoreCase) Then
                            duplicateCount += 1
                        End If
                    Next

                    ' If this is a duplicate, rename it
                    If duplicateCount > 1 Then
                        needsNewName = True
                    End If
                End If

                If needsNewName Then
                    ' Find next available unique name
                    Dim counter As Integer = 1
                    Dim newName As String
                    Do
                        newName = $"Boring-{counter:D2}" ' Format with leading zeros (Boring-01, Boring-02, etc.)
                        counter += 1
                    Loop While existingNames.Contains(newName)

                    ' Assign new name and add to existing names
                    P3.Borings(i).Name = newName
                    existingNames.Add(newName)
                    renamedCount += 1

                End If
            Next

        Catch ex As Exception
            MessageBox.Show($"Error cleaning up boring names: {ex.Message}", "Cleanup Error",
                           MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Cleans up soil properties ensuring all required values are set
    ''' </summary>
    Private Sub CleanUpSoils(ByRef P3 As Project3D_Deep)
        ' Starts at 1, so the soil at index 0 is not filled in, while LightenDarkSoilColors does
        ' include index 0.
        For i = 1 To P3.Soils.Count - 1
            Dim soil As Soil = P3.Soils(i)

            ' Ensure unit weights have values
            If soil.gt = 0 Then
                soil.gt = 115 ' Default moist unit weight
                soil.gd = 110 ' Default dry unit weight
            End If

            ' Ensure basic properties have values
            If soil.FR = 0 Then soil.FR = 25
            If soil.E = 0 Then soil.E = 275
            If soil.Krm = 0 Then soil.Krm = 0.0005
            If soil.kReese = 0 Then soil.kReese = 30

            ' For rock, ensure UCS is set
            If soil.SoilType = SoilType.Rock Then
                If soil.RockQu = 0 Then soil.RockQu = 60
                If soil.RQD = 0 Then soil.RQD = 45
            End If
        Next
    End Sub

    ''' <summary>
    ''' Cleans up NonHelicalSection names by ensuring uniqueness and fixing blanks
    ''' </summary>
    Private Sub CleanUpNonHelicalSectionNames()
        ' Check if we have valid NonHelicalSections
        If NonHelicalSections Is Nothing OrElse NonHelicalSections.Count = 0 Then
            Return
        End If

        Try
            ' Create a HashSet for quick lookup of existing names
            Dim existingNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim renamedCount As Integer = 0

            ' First pass: collect all non-blank, non-duplicate names
            For i = 0 To NonHelicalSections.Count - 1
                Dim sectionName As String = NonHelicalSections(i).Name
                If Not String.IsNullOrEmpty(sectionName) AndAlso Not existingNames.Contains(sectionName) Then
                    existingNames.Add(sectionName)
                End If
            Next

            ' Second pass: fix blanks and duplicates
            For i = 0 To NonHelicalSections.Count - 1
                Dim currentName As String = NonHelicalSections(i).Name
                Dim needsNewName As Boolean = False

                ' Check if name is blank
                If String.IsNullOrEmpty(currentName) Then
                    needsNewName = True
                Else
                    ' Check if name is duplicate (case-insensitive)
                    Dim duplicateCount As Integer = 0
                    For j = 0 To NonHelicalSections.Count - 1
                        If String.Equals(NonHelicalSections(j).Name, currentName, StringComparison.OrdinalIgnoreCase) Then
                            duplicateCount += 1
                        End If
                    Next

                    ' If this is a duplicate, rename it
                    If duplicateCount > 1 Then
                        needsNewName = True
                    End If
                End If

                If needsNewName Then
                    ' Find next available unique name
                    Dim counter As Integer = 1
                    Dim newName As String
                    Do
                        newName = $"Section-{counter:D2}" ' Format with leading zeros (Section-01, Section-02, etc.)
                        counter += 1
                    Loop While existingNames.Contains(newName)

                    ' Assign new name and add to existing names
                    NonHelicalSections(i).Name = newName
                    existingNames.Add(newName)
                    renamedCount += 1

                End If
            Next

        Catch ex As Exception
            MessageBox.Show($"Error cleaning up NonHelicalSection names: {ex.Message}", "Cleanup Error",
                           MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Lightens dark soil colors to improve visibility in visualization
    ''' </summary>
    Private Sub LightenDarkSoilColors(ByRef P3 As Project3D_Deep)
        ' Check if we have valid soils
        If P3 Is Nothing OrElse P3.Soils Is Nothing OrElse P3.Soils.Count = 0 Then
            Return
        End If

        Try
            Dim lightenedCount As Integer = 0
            Dim darkThreshold As Double = 0.3  ' Colors below this brightness will be lightened
            ' This becomes the HSV value of the new color, not its weighted brightness.
            Dim lighteningFactor As Double = 0.6  ' Target brightness for lightened colors

            ' Check each soil's color
            For i = 0 To P3.Soils.Count - 1
                Dim soil As Soil = P3.Soils(i)
                Dim originalColor As System.Drawing.Color = soil.Color

                ' Calculate perceived brightness (weighted average for human eye perception)
                Dim brightness As Double = GetColorBrightness(originalColor)

                ' If the color is too dark, lighten it
                If brightness < darkThreshold Then
                    Dim lightenedColor As System.Drawing.Color = LightenColor(originalColor, lighteningFactor)

                    ' Update the soil's color
                    soil.Color = lightenedColor
                    lightenedCount += 1

                    Console.WriteLine($"Lightened soil color from RGB({originalColor.R},{originalColor.G},{originalColor.B}) " &
                                    $"to RGB({lightenedColor.R},{lightenedColor.G},{lightenedColor.B})")
                End If
            Next

        Catch ex As Exception
            MessageBox.Show($"Error lightening soil colors: {ex.Message}", "Color Adjustment Error",
                           MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Calculates the perceived brightness of a color (0.0 = black, 1.0 = white)
    ''' Uses weighted average for human eye perception
    ''' </summary>
    Private Function GetColorBrightness(color As System.Drawing.Color) As Double
        ' Use weighted average for human eye perception (similar to NTSC conversion)
        Return (0.299 * color.R + 0.587 * color.G + 0.114 * color.B) / 255.0
    End Function

    ''' <summary>
    ''' Lightens a color to the specified brightness while preserving hue
    ''' </summary>
    ''' <param name="originalColor">Original color to lighten</param>
    ''' <param name="targetBrightness">Target brightness level (0.0 to 1.0)</param>
    ''' <returns>Lightened color</returns>
    Private Function LightenColor(originalColor As System.Drawing.Color, targetBrightness As Double) As System.Drawing.Color
        Dim hue, saturation, value As Single
        Try
            ' Convert to HSV for better color manipulation
            ColorToHSV(originalColor, hue, saturation, value)

            ' Set value to the target brightness directly (more aggressive lightening)
            Dim newValue As Single = CSng(targetBrightness)

            ' Reduce saturation if the color is very dark to avoid muddy colors
            Dim newSaturation As Single = saturation
            ' Tests the original value, not the target, so only colors whose brightest channel is
            ' under 0.2 get their saturation capped at 0.7.
            If value < 0.2 Then
                ' For very dark colors, reduce saturation slightly to improve visibility
                newSaturation = Math.Min(saturation, 0.7F)
            End If

            ' Convert back to RGB
            Return HSVToColor(hue, newSaturation, newValue)

        Catch ex As Exception
            ' Fallback: simple RGB scaling (more aggressive)
            Dim scaleFactor As Double = targetBrightness / Math.Max(GetColorBrightness(originalColor), 0.01)
            scaleFactor = Math.Min(scaleFactor, 3.0)  ' Cap at 3x brightness

            Dim newR As Integer = Math.Min(255, CInt(originalColor.R * scaleFactor))
            Dim newG As Integer = Math.Min(255, CInt(originalColor.G * scaleFactor))
            Dim newB As Integer = Math.Min(255, CInt(originalColor.B * scaleFactor))

            Return System.Drawing.Color.FromArgb(originalColor.A, newR, newG, newB)
        End Try
    End Function

    ''' <summary>
    ''' Converts RGB color to HSV values
    ''' </summary>
    Private Sub ColorToHSV(color As System.Drawing.Color, ByRef hue As Single, ByRef saturation As Single, ByRef value As Single)
        Dim r As Single = color.R / 255.0F
        Dim g As Single = color.G / 255.0F
        Dim b As Single = color.B / 255.0F

        Dim max As Single = Math.Max(r, Math.Max(g, b))
        Dim min As Single = Math.Min(r, Math.Min(g, b))
        Dim delta As Single = max - min

        ' Value is the maximum RGB component
        value = max

        ' Saturation
        If max = 0 Then
            saturation = 0
        Else
            saturation = delta / max
        End If

        ' Hue
        If delta = 0 Then
            hue = 0  ' Grayscale
        ElseIf max = r Then
            ' VB's Mod keeps the sign of the dividend, so this can be negative. The shift below
            ' fixes it: (g - b) / delta = -0.5 gives -30 degrees, which becomes 330.
            hue = ((g - b) / delta) Mod 6
        ElseIf max = g Then
            hue = ((b - r) / delta) + 2
        Else
            hue = ((r - g) / delta) + 4
        End If

        hue = hue * 60  ' Convert to degrees
        If hue < 0 Then hue += 360
    End Sub

    ''' <summary>
    ''' Converts HSV values to RGB color
    ''' </summary>
    Private Function HSVToColor(hue As Single, saturation As Single, value As Single) As System.Drawing.Color
        Dim c As Single = value * saturation
        Dim x As Single = c * (1 - Math.Abs((hue / 60) Mod 2 - 1))
        Dim m As Single = value - c

        Dim r, g, b As Single

        ' Hue is expected in [0, 360); anything outside that range falls to the last branch.
        If hue >= 0 AndAlso hue < 60 Then
            r = c : g = x : b = 0
        ElseIf hue >= 60 AndAlso hue < 120 Then
            r = x : g = c : b = 0
        ElseIf hue >= 120 AndAlso hue < 180 Then
            r = 0 : g = c : b = x
        ElseIf hue >= 180 AndAlso hue < 240 Then
            r = 0 : g = x : b = c
        ElseIf hue >= 240 AndAlso hue < 300 Then
            r = x : g = 0 : b = c
        Else
            r = c : g = 0 : b = x
        End If

        ' With value and saturation between 0 and 1, the channels stay within 0 to 255, which
        ' FromArgb requires.
        Dim newR As Integer = CInt((r + m) * 255)
        Dim newG As Integer = CInt((g + m) * 255)
        Dim newB As Integer = CInt((b + m) * 255)

        Return System.Drawing.Color.FromArgb(255, newR, newG, newB)
    End Function

    ''' <summary>
    ''' Cleans up load test names by ensuring uniqueness and fixing blanks
    ''' </summary>
    Private Sub CleanUpLoadTestNamesWithDefaults(L() As LoadTest)
        ' Check if we have valid load tests
        If L Is Nothing OrElse L.Count = 0 Then
            Return
        End If

        Try
            Dim blanksFixed As Integer = 0

            ' First pass: Fill in blank names with base name
            For i = 0 To L.Count - 1
                ' Blanks all get the base "LoadTest", so three blanks come out as "LoadTest",
                ' "LoadTest-2" and "LoadTest-3", numbered in array order along with any other
                ' names based on "LoadTest".
                If String.IsNullOrEmpty(L(i).Name) Then
                    L(i).Name = "LoadTest"
                    blanksFixed += 1
                End If
            Next

            ' Second pass: Use the dedicated cleanup function for uniqueness
            CleanUpLoadTestNames(L)

        Catch ex As Exception
            MessageBox.Show($"Error cleaning up load test names: {ex.Message}", "Cleanup Error",
                           MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub CleanUpLoadTestNames(L() As LoadTest)

        ' Check if we have valid load tests
        If L Is Nothing OrElse L.Count = 0 Then
            Return
        End If

        Try
            Dim renamedCount As Integer = 0

            ' Group load tests by base name (without numeric suffix)
            Dim baseNameGroups As New Dictionary(Of String, List(Of LoadTest))(StringComparer.OrdinalIgnoreCase)

            ' Group all load tests by their base name
            For Each loadTest In L
                If loadTest IsNot Nothing Then
                    ' Names that differ only by a trailing "-digits" suffix, by case or by outer
                    ' spaces share a group. For example, "Pile-7" and "pile-12" both fall under
                    ' the first-seen key "Pile".
                    Dim baseName As String = GetBaseLoadTestName(loadTest.Name)

                    If Not baseNameGroups.ContainsKey(baseName) Then
                        baseNameGroups(baseName) = New List(Of LoadTest)
                    End If

                    baseNameGroups(baseName).Add(loadTest)
                End If
            Next

            ' Process each group
            For Each group In baseNameGroups
                Dim baseName As String = group.Key
                Dim loadTestsInGroup As List(Of LoadTest) = group.Value

                ' A lone member loses its suffix, so a single "Pile-7" becomes "Pile".
                If loadTestsInGroup.Count = 1 Then
                    ' Only one load test with this base name - ensure it uses the base name without suffix
                    Dim loadTest As LoadTest = loadTestsInGroup(0)
                    If loadTest.Name <> baseName Then
                        loadTest.Name = baseName
                        renamedCount += 1
                    End If
                ElseIf loadTestsInGroup.Count > 1 Then
                    ' Multiple load tests with the same base name - assign sequential numbers starting with first one having no number
                    For j = 0 To loadTestsInGroup.Count - 1
                        Dim loadTest As LoadTest = loadTestsInGroup(j)
                        Dim newName As String

                        If j = 0 Then
                            ' First one uses just the base name
                            newName = baseName
                        Else
                            ' Subsequent ones use baseName-2, baseName-3, etc.
                            newName = $"{baseName}-{j + 1}"
                        End If

                        If loadTest.Name <> newName Then
                            loadTest.Name = newName
                            renamedCount += 1
                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            MessageBox.Show($"Error cleaning up load test names: {ex.Message}", "Cleanup Error",
                           MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Extracts the base name from a load test name by removing any trailing numeric suffix
    ''' </summary>
    ''' <param name="fullName">The full load test name (e.g., "LoadTest-2")</param>
    ''' <returns>The base name (e.g., "LoadTest")</returns>
    Private Function GetBaseLoadTestName(fullName As String) As String
        If String.IsNullOrEmpty(fullName) Then
            Return "LoadTest"
        End If

        ' Remove trailing numeric suffixes (e.g., "-2", "-23", etc.)
        Dim pattern As String = "-\d+$"
        Dim baseName As String = System.Text.RegularExpressions.Regex.Replace(fullName, pattern, "")

        ' If the result is empty or just whitespace, use "LoadTest" as default
        If String.IsNullOrEmpty(baseName.Trim()) Then
            Return "LoadTest"
        End If

        Return baseName.Trim()
    End Function

#End Region


    Private Sub ImportLoadTestsFromPILOT(testRecord As PILOTLoadTestRecord, ByRef P3 As Project3D_Deep)
        Try
            ' Create static load test from real PILOT data
            If testRecord.UsableStaticTest AndAlso testRecord.StaticLoadTestResults IsNot Nothing AndAlso testRecord.StaticLoadTestResults.Count > 0 Then
                ImportStaticLoadTestFromPILOT(testRecord, P3)
            End If

            ' Dynamic load tests are not imported
            If testRecord.UsableDynamicTest Then
                If Not String.IsNullOrEmpty(testRecord.CAPWAPCapacity) Then
                End If
            End If
        Catch ex As Exception
            ' Errors go to the console and are not rethrown, so they do not reach the caller.
            Console.WriteLine($"Error importing load tests from PILOT test {testRecord.LabNumber}: {ex.Message}")
        End Try
    End Sub

    Private Sub ImportStaticLoadTestFromPILOT(testRecord As PILOTLoadTestRecord, ByRef P3 As Project3D_Deep)
        ' PileID comes from testRecord.ID here, while the dynamic import uses LabNumber.
        Try
            ' Create MOD_LoadTest object for static test
            Dim staticLoadTest As New LoadTest() With {
                .Name = $"Static ({testRecord.LabNumber})",
                .LoadTestType = LoadTestType.Static,
                .LoadType = 1, ' 1=Top, 2=Bottom
                .IsTensionTest = False,
                .IsLateralLoadTest = False,
                .PileID = testRecord.ID  ' Link to the HelicalPileSection
            }

            ' Set date if available
            If testRecord.DateTested.HasValue Then
                staticLoadTest.MyDate = testRecord.DateTested.Value
            End If

            ' Set operator information
            staticLoadTest.MyOperator = testRecord.TestedBy
            staticLoadTest.MyCompany = "Iowa DOT"

            ' Prepare load-displacement arrays
            Dim loads As New List(Of Double)
            Dim displacements As New List(Of Double)


            ' Import load-displacement data from the static load test results
            For i As Integer = 0 To testRecord.StaticLoadTestResults.Count - 1
                Dim readingData As StaticLoadTestResult = testRecord.StaticLoadTestResults(i)
                ' Convert tons to kips (multiply tons by 2)
                Dim loadInKips As Double = readingData.LoadTons * 2.0
                Dim displacementInches As Double = readingData.GaugeReadingInches ' Already in inches

                loads.Add(loadInKips)
                displacements.Add(displacementInches)
            Next
            ' Move a near-zero load point with non-zero displacement to the end
            If loads.Count > 2 Then
                ' Only one point is moved: a first reading of at most 0.8 kips with positive
                ' displacement, or else a second reading of exactly zero load. For example, loads
                ' 0.5, 10, 20 with displacements 0.02, 0.1, 0.2 become 10, 20, 0.5 and 0.1, 0.2,
                ' 0.02.
                If loads(0) <= 0.8 And displacements(0) > 0 Then
                    ' Move the first point to the end
                    loads.Add(loads(0))
                    displacements.Add(displacements(0))
                    loads.RemoveAt(0)
                    displacements.RemoveAt(0)
                ElseIf loads(1) = 0.0 And displacements(1) > 0 Then
                    ' Move the second point to the end
                    loads.Add(loads(1))
                    displacements.Add(displacements(1))
                    loads.RemoveAt(1)
                    displacements.RemoveAt(1)
                End If
            End If

            ' Round displacements to 4 decimal places
            For i As Integer = 0 To displacements.Count - 1
                ' Rounding happens after the reordering. Loads are not rounded.
                displacements(i) = Math.Round(displacements(i), 4)
            Next

            ' Add to project's LoadTestRecords array
            If P3.LoadTestRecords Is Nothing Then
                ReDim P3.LoadTestRecords(0)
            Else
                ' Grows the array by one slot; the new test is written to that last slot below, so
                ' earlier records keep their positions.
                ReDim Preserve P3.LoadTestRecords(P3.LoadTestRecords.Length)
            End If

            ' Add P-Y data if available
            If loads.Count > 0 Then
                ' Set arrays directly (0-based indexing)
                ReDim staticLoadTest.PY.P(loads.Count - 1)
                ReDim staticLoadTest.PY.y(loads.Count - 1)

                For i As Integer = 0 To loads.Count - 1
                    staticLoadTest.PY.P(i) = loads(i)
                    staticLoadTest.PY.y(i) = displacements(i)
                Next
            End If

            ' Add the static test to project's LoadTestRecords array
            P3.LoadTestRecords(P3.LoadTestRecords.Length - 1) = staticLoadTest

        Catch ex As Exception
            Console.WriteLine($"Error importing static load test for {testRecord.LabNumber}: {ex.Message}")
        End Try
    End Sub
    Private Sub CleanLoadTestZigzags(ByRef loadPoints As List(Of Double), ByRef dispPoints As List(Of Double))
        ' Fewer than three points are returned unchanged.
        If loadPoints.Count < 3 Then Return

        Dim maxIndex As Integer = 0
        Dim maxLoad As Double = loadPoints(0)

        ' Find maximum load
        For i As Integer = 0 To loadPoints.Count - 1
            ' The strict > keeps the first index when the peak load repeats.
            If loadPoints(i) > maxLoad Then
                maxLoad = loadPoints(i)
                maxIndex = i
            End If
        Next

        ' Remove non-monotonic points before max
        Dim j As Integer = 1
        ' maxIndex moves down with each removal so that it keeps pointing at the peak. Points
        ' after the peak are left as they are. For example, loads 0, 10, 8, 15, 12 become 0, 10,
        ' 15, 12.
        While j <= maxIndex
            If loadPoints(j) < loadPoints(j - 1) Then
                loadPoints.RemoveAt(j)
                dispPoints.RemoveAt(j)
                maxIndex -= 1
            Else
                j += 1
            End If
        End While
    End Sub

    Private Sub ImportDynamicLoadTestFromPILOT(testRecord As PILOTLoadTestRecord, ByRef P3 As Project3D_Deep)
        Try
            ' Create MOD_LoadTest object for dynamic test
            Dim dynamicLoadTest As New LoadTest() With {
                .Name = $"CAPWAP-{testRecord.LabNumber}",
                .LoadTestType = LoadTestType.Dynamic,
                .LoadType = 1, ' 1=Top, 2=Bottom
                .IsTensionTest = False,
                .IsLateralLoadTest = False,
                .PileID = testRecord.LabNumber  ' Link to the HelicalPileSection
            }

            ' Set date if available
            If testRecord.DateDriven.HasValue Then
                ' DateDriven takes precedence over DateTested.
                dynamicLoadTest.MyDate = testRecord.DateDriven.Value
            ElseIf testRecord.DateTested.HasValue Then
                dynamicLoadTest.MyDate = testRecord.DateTested.Value
            End If

            ' Set operator information
            dynamicLoadTest.MyOperator = testRecord.TestedBy
            dynamicLoadTest.MyCompany = "Iowa DOT"

            ' Parse CAPWAP capacity
            Dim capwapCapacityKips As Double
            If Double.TryParse(testRecord.CAPWAPCapacity, capwapCapacityKips) Then
                ' For now, skip dynamic test data
            End If

            ' Add to project's LoadTestRecords array
            If P3.LoadTestRecords Is Nothing Then
                ReDim P3.LoadTestRecords(0)
            Else
                ReDim Preserve P3.LoadTestRecords(P3.LoadTestRecords.Length)
            End If

            ' Add the dynamic test to project's LoadTestRecords array
            P3.LoadTestRecords(P3.LoadTestRecords.Length - 1) = dynamicLoadTest

        Catch ex As Exception
            Console.WriteLine($"Error importing dynamic load test for {testRecord.LabNumber}: {ex.Message}")
        End Try
    End Sub


End Module
