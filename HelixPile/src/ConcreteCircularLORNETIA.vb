' Models a reinforced circular concrete pier section. It derives unconfined concrete, confined
' concrete and steel material models from table entries and the section geometry. It writes
' material, fibre and strain-recorder lines for an analysis script through file number 1, and
' reads the recorded strains back. Each output row holds three fibre strains; getPlane fits a
' strain plane through them, and getStrain, getMinStrain and the bar loops use it to find peak
' concrete compression and peak steel tension. getDamage, the charts and Draw2DSection compare
' those against yield, ec and ecu, while the last functions build arrays for a 33-vertex disc.
Imports System.IO

Public Class ConcreteCircularLORNETIA
    Inherits InelasticSectionLORNETIA
    ''' <summary>
    ''' Tag distinguishing this section kind; save writes its own literal "ConcreteCircular" keyword
    ''' instead of reading this field.
    ''' </summary>
    Public type As String = "Circular"
    Public Name As String
    ''' <summary>
    ''' Drawing surface shared by Draw2DSectionNoStrains and Draw2DSection; each call redefines it
    ''' against the passed PictureBox before drawing.
    ''' </summary>
    Private sectionGraphics As New graphics2dLORNETIA
    ''' <summary>
    ''' D is the outer diameter. Bars and the core/cover boundary sit at radius (D-hc)/2, while the
    ''' confinement calculation uses a core diameter of D-2*hc.
    ''' </summary>
    Public D, hc As Double
    Public numbars As Integer
    Public longArea As Double
    ''' <summary>
    ''' Area of one transverse bar; it enters the confinement ratio psh and is written out by save
    ''' as an equivalent diameter.
    ''' </summary>
    Public transarea As Double
    Public longD As Double
    Public transD As Double
    Public Ec As Double
    Public S As Double
    Public confinedConcrete As New concPopovicLORNETIA
    Public unconfinedConcrete As New concPopovicLORNETIA
    Public reinforcementSteel As New steel01LORNETIA
    ''' <summary>
    ''' Zero-based index into ConcreteMaterials.concretes; load subtracts 1 and save adds 1, so the
    ''' text file holds one-based numbers.
    ''' </summary>
    Public concMat As Integer
    Public steelMat As Integer

    'these variables are used for storing the graphic indices and vertices
    Public numVertex As Integer = 99
    Public numIndices As Integer = 96
    Public numSideNdices As Integer = 192
    Public numWireIndices As Integer = 64
    Public numWireSideIndices As Integer = 64

    ''' <summary>
    ''' Builds a default section with fixed geometry and the first concrete and steel entries. The
    ''' locals shadow the fields, and VB names are case-insensitive, so numBars and numbars are the
    ''' same local (16).
    ''' </summary>
    Sub New(ByVal name)
        Me.Name = name


        Dim D As Double = 0.9
        Dim hc As Double = 0.05
        Dim numBars As Integer = 16
        Dim longArea As Double = 0.002
        Dim transArea As Double = 0.0005
        Dim S As Double = 0.2

        ' Index 0 must exist in both material tables or the lookups below throw.
        concMat = 0
        steelMat = 0


        Dim fced As Double = ConcreteMaterials.concretes(concMat).FcMean
        Dim eco As Double = ConcreteMaterials.concretes(concMat).ec
        Dim fyd As Double = SteelMaterials.steels(steelMat).FyMean
        Dim rho As Double = ConcreteMaterials.concretes(concMat).rho

        Me.D = D
        Me.hc = hc
        Me.numbars = numbars
        Me.longArea = longArea
        Me.longD = 2 * Math.Sqrt(longArea / Math.PI)
        Me.transarea = transarea
        Me.S = S

        Me.Ec = ConcreteMaterials.concretes(concMat).E

        ' Ec here is the field set just above, since no local of that name exists. The unconfined
        ' model gets an ultimate strain of three times eco.
        Me.unconfinedConcrete = New concPopovicLORNETIA(fced, eco, 3 * eco, Ec, rho)
        Dim dc As Double = D - 2 * hc
        ' Longitudinal steel ratio over the core area; with the defaults, 16*0.002/(pi*0.8^2/4) =
        ' 0.032/0.5027 ≈ 0.0637.
        Dim pl As Double = numBars * longArea / (Math.PI * (D - 2 * hc) ^ 2 / 4)
        ' Volumetric hoop ratio; it simplifies to 4*transArea/(S*dc), so with the defaults
        ' 4*0.0005/(0.2*0.8) = 0.0125.
        Dim psh As Double = transArea * Math.PI * dc / (Math.PI * S * dc ^ 2 / 4)
        ' Effective lateral confining pressure. With the defaults, the spacing factor is 1 -
        ' 0.2/2/0.8/(1-0.0637) ≈ 0.8665, which multiplies fyd*psh/2. A spacing S of at least
        ' 2*dc*(1-pl) makes the factor zero or negative.
        Dim fle As Double = (1 - S / 2 / dc / (1 - pl)) * fyd * psh / 2
        ' Confined strength as a multiple of fced. If fle/fced = 0.1, then -1.254 +
        ' 2.254*sqrt(1.794) - 0.2 ≈ 1.565, so fcced ≈ 1.565*fced. With fle = 0 the bracket is
        ' exactly 1 and fcced = fced.
        Dim fcced As Double = fced * (-1.254 + 2.254 * Math.Sqrt(1 + 7.94 * fle / fced) - 2 * fle / fced)
        ' The strain at peak grows with the strength gain; for the 1.565 ratio above, ecc = eco*(1
        ' + 5*0.565) ≈ 3.83*eco.
        Dim ecc As Double = eco * (1 + 5 * (fcced / fced - 1))
        ' Ultimate confined strain rises linearly with psh*fyd/fcced from a base of 0.004.
        Dim ecuc As Double = 0.004 + 1.4 * 0.02 * (2 * psh * fyd / fcced)

        Me.confinedConcrete = New concPopovicLORNETIA(fcced, ecc, ecuc, Ec, rho)
        Me.reinforcementSteel = New steel01LORNETIA(fyd, 200000000, 7.85)


    End Sub
    ''' <summary>
    ''' Same derivation as the default constructor, but from caller-supplied geometry and zero-based
    ''' material indices. Parameters are untyped, so arithmetic on them is late-bound.
    ''' </summary>
    Sub New(ByVal D, ByVal hc, ByVal numbars, ByVal longArea, ByVal TransArea, ByVal S, ByVal concmat, ByVal steelmat)
        Me.D = D
        Me.hc = hc
        Me.numbars = numbars
        Me.longArea = longArea
        Me.longD = 2 * Math.Sqrt(longArea / Math.PI)
        Me.transarea = TransArea
        Me.S = S
        Me.concMat = concmat
        Me.steelMat = steelmat

        Dim fced As Double = ConcreteMaterials.concretes(concmat).FcMean
        Dim eco As Double = ConcreteMaterials.concretes(concmat).ec
        Dim fyd As Double = SteelMaterials.steels(steelmat).FyMean
        Dim rho As Double = ConcreteMaterials.concretes(concmat).rho
        Me.Ec = ConcreteMaterials.concretes(concmat).E
        Me.unconfinedConcrete = New concPopovicLORNETIA(fced, eco, 3 * eco, Ec, rho)

        Dim dc As Double = D - 2 * hc
        Dim pl As Double = numbars * longArea / (Math.PI * (D - 2 * hc) ^ 2 / 4)
        Dim psh As Double = TransArea * Math.PI * dc / (Math.PI * S * dc ^ 2 / 4)
        Dim fle As Double = (1 - S / 2 / dc / (1 - pl)) * fyd * psh / 2
        Dim fcced As Double = fced * (-1.254 + 2.254 * Math.Sqrt(1 + 7.94 * fle / fced) - 2 * fle / fced)
        Dim ecc As Double = eco * (1 + 5 * (fcced / fced - 1))
        Dim ecuc As Double = 0.004 + 1.4 * 0.02 * (2 * psh * fyd / fcced)

        Me.confinedConcrete = New concPopovicLORNETIA(fcced, ecc, ecuc, Ec, rho)
        Me.reinforcementSteel = New steel01LORNETIA(fyd, 200000000, 7.85)
    End Sub
    ''' <summary>
    ''' Rebuilds all three material models from the current fields and tables. Call it after editing
    ''' geometry, material indices or the tables, because the models are otherwise fixed at
    ''' construction or load.
    ''' </summary>
    Public Sub reloadProperties()
        Dim fced As Double = ConcreteMaterials.concretes(concMat).FcMean
        Dim eco As Double = ConcreteMaterials.concretes(concMat).ec
        Dim fyd As Double = SteelMaterials.steels(steelMat).FyMean
        Dim rho As Double = ConcreteMaterials.concretes(concMat).rho
        Me.Ec = ConcreteMaterials.concretes(concMat).E
        Me.unconfinedConcrete = New concPopovicLORNETIA(fced, eco, 3 * eco, Ec, rho)
        Dim dc As Double = D - 2 * hc
        Dim pl As Double = numbars * longArea / (Math.PI * (D - 2 * hc) ^ 2 / 4)
        Dim psh As Double = transarea * Math.PI * dc / (Math.PI * S * dc ^ 2 / 4)
        Dim fle As Double = (1 - S / 2 / dc / (1 - pl)) * fyd * psh / 2
        Dim fcced As Double = fced * (-1.254 + 2.254 * Math.Sqrt(1 + 7.94 * fle / fced) - 2 * fle / fced)
        Dim ecc As Double = eco * (1 + 5 * (fcced / fced - 1))
        Dim ecuc As Double = 0.004 + 1.4 * 0.02 * (2 * psh * fyd / fcced)

        Me.confinedConcrete = New concPopovicLORNETIA(fcced, ecc, ecuc, Ec, rho)
        Me.reinforcementSteel = New steel01LORNETIA(fyd, 200000000, 7.85)
    End Sub
    ''' <summary>
    ''' Copies through the full constructor, so the copy gets newly built material models instead of
    ''' sharing this instance's objects.
    ''' </summary>
    Public Function CopyMe()
        Dim NSection As New ConcreteCircularLORNETIA(D, hc, numbars, longArea, transarea, S, concMat, steelMat)
        NSection.Name = Me.Name
        Return NSection
    End Function
    ''' <summary>
    ''' Reads one whitespace-split line whose token 0 is the keyword. Tokens 5 and 6 are bar
    ''' diameters converted to areas; for example, 0.05 gives pi*0.0025/4 ≈ 0.0019635. The material
    ''' numbers are one-based in the file.
    ''' </summary>
    Public Sub load(ByVal words() As Object)

        Me.Name = words(1)
        Me.D = words(2)
        Me.hc = words(3)
        Me.numbars = words(4)
        Me.longD = words(5)
        Me.longArea = (Math.PI * longD ^ 2 / 4)

        Me.transD = words(6)
        Me.transarea = (Math.PI * transD ^ 2 / 4)

        Me.S = words(7)
        Me.concMat = words(8) - 1
        Me.steelMat = words(9) - 1


        ' The derivation must follow the field assignments above, since it reads D, hc, numbars,
        ' longArea, transarea and S from the fields.
        Dim fced As Double = ConcreteMaterials.concretes(concMat).FcMean
        Dim eco As Double = ConcreteMaterials.concretes(concMat).ec
        Dim fyd As Double = SteelMaterials.steels(steelMat).FyMean
        Dim rho As Double = ConcreteMaterials.concretes(concMat).rho
        Me.Ec = ConcreteMaterials.concretes(concMat).E
        Me.unconfinedConcrete = New concPopovicLORNETIA(fced, eco, 3 * eco, Ec, rho)
        Dim dc As Double = D - 2 * hc
        Dim pl As Double = numbars * longArea / (Math.PI * (D - 2 * hc) ^ 2 / 4)
        Dim psh As Double = transarea * Math.PI * dc / (Math.PI * S * dc ^ 2 / 4)
        Dim fle As Double = (1 - S / 2 / dc / (1 - pl)) * fyd * psh / 2
        Dim fcced As Double = fced * (-1.254 + 2.254 * Math.Sqrt(1 + 7.94 * fle / fced) - 2 * fle / fced)
        Dim ecc As Double = eco * (1 + 5 * (fcced / fced - 1))
        Dim ecuc As Double = 0.004 + 1.4 * 0.02 * (2 * psh * fyd / fcced)

        Me.confinedConcrete = New concPopovicLORNETIA(fcced, ecc, ecuc, Ec, rho)
        Me.reinforcementSteel = New steel01LORNETIA(fyd, 200000000, 7.85)

    End Sub
    ''' <summary>
    ''' Writes the inverse of load. The transverse diameter is recovered from transarea by
    ''' sqrt(4*A/pi), so a load then save returns the same token values. File number 1 must already
    ''' be open for output.
    ''' </summary>
    Public Sub save()
        Dim text As String = ""

        text = Name _
            & " " & D _
            & " " & hc _
            & " " & numbars _
            & " " & longD _
            & " " & Math.Sqrt(4 * transarea / Math.PI) _
            & " " & S _
            & " " & concMat + 1 _
            & " " & steelMat + 1

        PrintLine(1, "ConcreteCircular " & text)
    End Sub
    ''' <summary>
    ''' Emits the three materials with consecutive ids: materialId for confined concrete, +1 for
    ''' unconfined and +2 for steel. Both counters are ByRef and advance by 3 and 1, so the next
    ''' section gets fresh numbers.
    ''' </summary>
    Sub GenerateSection(ByRef sectionId As Integer, ByRef materialId As Integer)
        clearSection()
        confinedConcrete.printmaterial(materialId)
        unconfinedConcrete.printmaterial(materialId + 1)
        reinforcementSteel.printmaterial(materialId + 2)

        ' A single bar is placed as one fibre at the centre; zero bars emit no steel fibres;
        ' otherwise the bars form one circular layer at radius (D-hc)/2.
        If numbars = 1 Then
            InputFiber(0, 0, longArea, materialId + 2)
        ElseIf numbars <> 0 Then
            InputCirLayer(materialId + 2, numbars, longArea, 0, 0, (D - hc) / 2, "none", "none")
        End If
        ' The confined core patch runs from radius 0 to (D-hc)/2, and the unconfined cover ring
        ' from there to D/2.
        InputCirPatch(materialId, 20, 20, 0, 0, 0, (D - hc) / 2)
        InputCirPatch(materialId + 1, 20, 4, 0, 0, (D - hc) / 2, D / 2)
        ' Adds Ec/1.4 times pi*D^4/64 to whatever GJ already holds before printing the section.
        GJ = GJ + Ec / 1.4 * (Math.PI * D ^ 4 / 64)
        PrintSection(sectionId, GJ)
        sectionId += 1
        materialId += 3

    End Sub
    ''' <summary>
    ''' Gross circular area times the confined concrete's rho; steel is not counted separately.
    ''' </summary>
    Public Function getMass()
        Return Math.PI * D ^ 2 / 4 * confinedConcrete.rho
    End Function
    ''' <summary>
    ''' Emits a script line that opens the result file and stores its handle in a variable named
    ''' from the ids. The puts and close lines emitted by the next methods must use the same ids to
    ''' refer to it.
    ''' </summary>
    Public Sub exportPerformanceFileOpen(ByVal analysisID, ByVal intPoint, ByVal pierid, ByVal eleId)
        Dim filename = "AnalysisResults/eq" & analysisID & "Pier" & pierid & "EleId" & eleId & ".out"
        PrintLine(1, "set fileAn" & analysisID & "Pier" & pierid & "EleId" & eleId & "  [ open " & filename & " w+]")
    End Sub
    Public Sub exportPerformanceRecorders(ByVal analysisID, ByVal intPoint, ByVal pierid, ByVal eleId)
        Dim i As Integer = 1
        ' Angular offset added to each sampled fibre angle on the 20-point circle; getPlane uses
        ' the same offset, so positions must change in both places together.
        Dim llayer As Double = 0.15707963267948966

        ' Fibre i of 20 at radius (D-hc)/2 and angle 2*pi*(i-1)/20 plus the offset. Positions 1, 7
        ' and 14 give the three columns that getPlane later reads as tripletstrain(0..2).
        Dim croordinates = (D - hc) / 2 * Math.Cos(2 * Math.PI * (i - 1) / 20 + llayer) & " " & (D - hc) / 2 * Math.Sin(2 * Math.PI * (i - 1) / 20 + llayer)
        Dim texto As String = """ [eleResponse " & eleId & " section  " & intPoint & " fiber " & croordinates & " strain] "


        i = 7

        croordinates = (D - hc) / 2 * Math.Cos(2 * Math.PI * (i - 1) / 20 + llayer) & " " & (D - hc) / 2 * Math.Sin(2 * Math.PI * (i - 1) / 20 + llayer)
        texto += " [eleResponse " & eleId & " section  " & intPoint & " fiber " & croordinates & " strain] "


        i = 14
        croordinates = (D - hc) / 2 * Math.Cos(2 * Math.PI * (i - 1) / 20 + llayer) & " " & (D - hc) / 2 * Math.Sin(2 * Math.PI * (i - 1) / 20 + llayer)
        texto += " [eleResponse " & eleId & " section  " & intPoint & " fiber " & croordinates & " strain] " & """"
        PrintLine(1, "puts $fileAn" & analysisID & "Pier" & pierid & "EleId" & eleId & " " & texto)

    End Sub
    Public Sub exportPerformanceFileClose(ByVal analysisID, ByVal intPoint, ByVal pierid, ByVal eleId)
        PrintLine(1, "close $fileAn" & analysisID & "Pier" & pierid & "EleId" & eleId)
    End Sub
    ''' <summary>
    ''' Same output format but samples positions 1, 2 and 3, which differ from the 1, 7 and 14 that
    ''' getPlane assumes.
    ''' </summary>
    Public Sub exportPerformanceRecorders2(ByVal analysisID, ByVal intPoint, ByVal pierid, ByVal eleId)

        Dim i As Integer = 1
        Dim llayer As Double = 0.15707963267948966

        Dim croordinates = (D - hc) / 2 * Math.Cos(2 * Math.PI * (i - 1) / 20 + llayer) & " " & (D - hc) / 2 * Math.Sin(2 * Math.PI * (i - 1) / 20 + llayer)
        Dim texto As String = """ [eleResponse " & eleId & " section  " & intPoint & " fiber " & croordinates & " strain] "

        i = 2
        croordinates = (D - hc) / 2 * Math.Cos(2 * Math.PI * (i - 1) / 20 + llayer) & " " & (D - hc) / 2 * Math.Sin(2 * Math.PI * (i - 1) / 20 + llayer)
        texto += " [eleResponse " & eleId & " section  " & intPoint & " fiber " & croordinates & " strain] "

        i = 3
        croordinates = (D - hc) / 2 * Math.Cos(2 * Math.PI * (i - 1) / 20 + llayer) & " " & (D - hc) / 2 * Math.Sin(2 * Math.PI * (i - 1) / 20 + llayer)
        texto += " [eleResponse " & eleId & " section  " & intPoint & " fiber " & croordinates & " strain] " & """"

        PrintLine(1, "puts $fileAn" & analysisID & "Pier" & pierid & "EleId" & eleId & " " & texto)

    End Sub
    ''' <summary>
    ''' Skips the first line as a header, then counts data rows from 1 and copies the first three
    ''' tokens of row timestep. If timestep is below 1 or beyond the last row, strainDistribution is
    ''' left unchanged.
    ''' </summary>
    Public Sub ImportPerformanceRecorders(ByVal url, ByVal analysisID, ByVal pierid, ByVal eleId, ByVal timestep, ByRef strainDistribution)
        Dim filename As String
        filename = url + "/AnalysisResults/eq" & analysisID & "Pier" & pierid & "EleId" & eleId & ".out"
        Using reader As StreamReader = New StreamReader(filename)
        Dim words As String() 'saves each line in words

        Dim i As Integer = 0
        words = reader.ReadLine.Split(New String() {" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)  'read header and discard
        Do Until reader.EndOfStream 'not readinghere a file with no eof
            words = reader.ReadLine.Split(New String() {" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries) 'read an actually save data into words()
            i += 1
            If i = timestep Then
                strainDistribution(0) = words(0)
                strainDistribution(1) = words(1)
                strainDistribution(2) = words(2)
                Exit Do
            End If
        Loop
        End Using


    End Sub
    ''' <summary>
    ''' These three wrappers map the fragility workflow onto the performance-recorder steps, in the
    ''' same open, record, close order.
    ''' </summary>
    Public Sub exportFragilityFilesOpen(ByVal analysisID, ByVal intPoint, ByVal pierid, ByVal eleId)
        exportPerformanceFileOpen(analysisID, intPoint, pierid, eleId)
    End Sub
    Public Sub exportFragility(ByVal analysisID, ByVal intPoint, ByVal pierid, ByVal eleId)
        exportPerformanceRecorders(analysisID, intPoint, pierid, eleId)
    End Sub
    Public Sub exportFragilityFiles(ByVal analysisID, ByVal intPoint, ByVal pierid, ByVal eleId)
        exportPerformanceFileClose(analysisID, intPoint, pierid, eleId)
    End Sub
    ''' <summary>
    ''' Returns {minimum concrete strain, maximum bar strain} over every data row. The ±1000
    ''' starting values are returned unchanged if the file has only a header; with numbars = 0 the
    ''' maximum stays -1000.
    ''' </summary>
    Public Function ImportFragility(ByVal url, ByVal analysisID, ByVal pierid, ByVal eleId)
        Dim MaxStrain As Double = -1000
        Dim MinStrain As Double = 1000
        Dim filename As String
        filename = url + "/AnalysisResults/eq" & analysisID & "Pier" & pierid & "EleId" & eleId & ".out"
        Using reader As StreamReader = New StreamReader(filename)
        Dim words As String() 'saves each line in words

        Dim i As Integer
        words = reader.ReadLine.Split(New String() {" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)  'read header and discard

        Do Until reader.EndOfStream 'not readinghere a file with no eof
            words = reader.ReadLine.Split(New String() {" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries) 'read an actually save data into words()
            'find the minim strain of each
            Dim triplet = {words(0), words(1), words(2)}
            Dim Plane = getPlane(triplet)
            MinStrain = Math.Min(MinStrain, getMinStrain(Plane))
            If Double.IsNaN(getMinStrain(Plane)) Then
                MsgBox("nan")
            End If
            ' Bars are sampled at angle 2*pi*(i-1)/numbars without the recorder offset, the same
            ' positions Draw2DSection draws.
            For i = 1 To numbars
                MaxStrain = Math.Max(MaxStrain, getStrain(Plane, (D - hc) / 2 * Math.Cos(2 * Math.PI * (i - 1) / numbars), (D - hc) / 2 * Math.Sin(2 * Math.PI * (i - 1) / numbars)))
            Next i


        Loop

        End Using
        Dim ret(1) As Double
        ret(0) = MinStrain
        ret(1) = MaxStrain
        Return ret
    End Function
    ''' <summary>
    ''' Picks the highest state that applies: 3 when the peak compression reaches -ecu, 2 when it
    ''' reaches -ec, 1 when any bar reaches Fy/Es, else 0. Compression is negative. For example, Fy
    ''' = 500000 and Es = 200000000 give a yield strain of 0.0025.
    ''' </summary>
    Public Function getDamage(ByVal tripletStrain)
        'the minimun strain
        Dim plane = getPlane(tripletStrain)
        Dim minStrain As Double = getMinStrain(plane)
        Dim MaxSteelStrain As Double = -10000
        For i = 1 To numbars
            MaxSteelStrain = Math.Max(MaxSteelStrain, getStrain(plane, (D - hc) / 2 * Math.Cos(2 * Math.PI * (i - 1) / numbars), (D - hc) / 2 * Math.Sin(2 * Math.PI * (i - 1) / numbars)))
        Next i

        Dim DamageState
        If minStrain <= -confinedConcrete.ecu Then
            DamageState = 3
        ElseIf minStrain <= -confinedConcrete.ec Then
            DamageState = 2
        ElseIf MaxSteelStrain >= reinforcementSteel.Fy / reinforcementSteel.Es Then
            DamageState = 1
        Else
            DamageState = 0
        End If

        Return DamageState
    End Function

    ''' <summary>
    ''' Solves A*x + B*y + C*z + D = 0 for z. C depends only on the fixed sample positions, so it is
    ''' nonzero whenever D differs from hc.
    ''' </summary>
    Public Function getStrain(ByVal plane, ByVal x, ByVal y)

        Return -(plane(0) * x + plane(1) * y + plane(3)) / plane(2)

    End Function
    Public Function getPlane(ByVal tripletstrain)
        'calulate the plane that is given by the three triplet strains provided
        'the plane is defined as w=A*x+B*y+C*z+D
        'the triplet strains give three points of the plane (x, y, z) where z is the strain at the triplet (x,y) points
        'this function returns 0: A (x)    1: B(y)  2: C (z) and 3:D
        Dim llayer As Double = 0.15707963267948966
        Dim i As Integer = 1
        Dim x1 = (D - hc) / 2 * Math.Cos(2 * Math.PI * (i - 1) / 20 + llayer)
        Dim y1 = (D - hc) / 2 * Math.Sin(2 * Math.PI * (i - 1) / 20 + llayer)
        Dim z1 = tripletstrain(0)     'the strain of the bottom fiber(layer1 fiber i) of the section after analysis

        i = 7
        Dim x2 = (D - hc) / 2 * Math.Cos(2 * Math.PI * (i - 1) / 20 + llayer)
        Dim y2 = (D - hc) / 2 * Math.Sin(2 * Math.PI * (i - 1) / 20 + llayer)
        Dim z2 = tripletstrain(1)

        i = 14
        Dim x3 = (D - hc) / 2 * Math.Cos(2 * Math.PI * (i - 1) / 20 + llayer)
        Dim y3 = (D - hc) / 2 * Math.Sin(2 * Math.PI * (i - 1) / 20 + llayer)
        Dim z3 = tripletstrain(2)

        ' The normal (A, B, C) is the cross product of P2-P1 and P3-P1. Dp then makes the plane
        ' pass through P1. Text tokens in the triplet are converted to numbers by the late-bound
        ' arithmetic.
        Dim A = (y2 - y1) * (z3 - z1) - (y3 - y1) * (z2 - z1)
        Dim b = (z2 - z1) * (x3 - x1) - (z3 - z1) * (x2 - x1)
        Dim C = (x2 - x1) * (y3 - y1) - (y2 - y1) * (x3 - x1)
        Dim Dp = -(A * x1 + b * y1 + C * z1)
        Return {A, b, C, Dp}
    End Function
    ''' <summary>
    ''' The strain gradient is (-A/C, -B/C), so strain grows along (x1, y1). The minimum on the
    ''' circle of radius (D-hc)/2 is therefore at the opposite point, scaled to that radius.
    ''' </summary>
    Public Function getMinStrain(ByVal Plane)

        Dim x1 = -Plane(0) / Plane(2)
        Dim y1 = -Plane(1) / Plane(2)
        Dim DistancePoint1 As Double = Math.Sqrt(x1 ^ 2 + y1 ^ 2)
        Dim minStrain
        ' A uniform strain makes A and B zero. For example, three equal strains e give Dp = -C*e,
        ' so this branch returns e and avoids dividing by a zero gradient length.
        If Plane(0) = 0 And Plane(1) = 0 Then
            minStrain = -Plane(3) / Plane(2)
        Else
            Dim point As Double() = {-x1 / DistancePoint1 * (D - hc) / 2, -y1 / DistancePoint1 * (D - hc) / 2}
            minStrain = -(Plane(0) * point(0) + Plane(1) * point(1) + Plane(3)) / Plane(2)  'the minimum strain will be the strain Evaluared at the point with the same direction as the vector that passes the origin (o,o) and x1,y1 but with a distance (D-hc)/2
        End If
        Return minStrain
    End Function
    ''' <summary>
    ''' Returns the point used by getMinStrain's sloped branch. It has no uniform-strain branch, so
    ''' it relies on a nonzero gradient.
    ''' </summary>
    Public Function getMinStrainPoint(ByVal Plane)

        Dim x1 = -Plane(0) / Plane(2)
        Dim y1 = -Plane(1) / Plane(2)
        Dim DistancePoint1 As Double = Math.Sqrt(x1 ^ 2 + y1 ^ 2)
        Dim point As Double() = {-x1 / DistancePoint1 * (D - hc) / 2, -y1 / DistancePoint1 * (D - hc) / 2}

        Return New point2d(point(0), point(1))
    End Function
    ''' <summary>
    ''' Series 0 and 1 must be defined before the rows are added, because ChartaddLine addresses
    ''' series by index. Rows are plotted at dt, 2*dt and so on, since time is incremented before
    ''' each point.
    ''' </summary>
    Sub chartTHperformance(ByVal Chart2, ByVal PerformanceLocation, ByVal url, ByVal analysisid, ByVal pierid, ByVal eleid, ByVal dt)
        Chart2.Series.Clear()
        ChartSubroutines.ChartDefine(Chart2, "min strain Concrete", False, Color.Red, True)
        ChartSubroutines.ChartDefine(Chart2, "max strain Steel", False, Color.Blue, True)

        Dim time As Double = 0


        Dim filename As String
        filename = url + "/AnalysisResults/eq" & analysisid & "Pier" & pierid & "EleId" & eleid & ".out"
        Using reader As StreamReader = New StreamReader(filename)
        Dim words As String() 'saves each line in words

        words = reader.ReadLine.Split(New String() {" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)  'read header and discard

        Do Until reader.EndOfStream 'not readinghere a file with no eof
            words = reader.ReadLine.Split(New String() {" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries) 'read an actually save data into words()
            'find the minim strain of each
            Dim triplet = {words(0), words(1), words(2)}
            Dim Plane = getPlane(triplet)
            Dim MinStrain As Double = getMinStrain(Plane)
            Dim MaxStrain As Double = -10000
            For i = 1 To numbars
                MaxStrain = Math.Max(MaxStrain, getStrain(Plane, (D - hc) / 2 * Math.Cos(2 * Math.PI * (i - 1) / numbars), (D - hc) / 2 * Math.Sin(2 * Math.PI * (i - 1) / numbars)))
            Next i
            time += dt


            ChartSubroutines.ChartaddLine(Chart2, 0, time, MinStrain)
            ChartSubroutines.ChartaddLine(Chart2, 1, time, MaxStrain)
        Loop


        End Using
        ' Series 2 to 4 are horizontal threshold lines spanning 0 to the last plotted time. The
        ' concrete limits are negated to match the sign of compressive strain.
        ChartSubroutines.ChartDefine(Chart2, "Steel Yielding Strain", True, Color.Blue, True)
        ChartSubroutines.ChartaddLine(Chart2, 2, 0, reinforcementSteel.Fy / reinforcementSteel.Es)
        ChartSubroutines.ChartaddLine(Chart2, 2, time, reinforcementSteel.Fy / reinforcementSteel.Es)

        'chart damage state 2
        ChartSubroutines.ChartDefine(Chart2, "Crushing of Confined Concrete ec2", True, Color.Red, True)
        ChartSubroutines.ChartaddLine(Chart2, 3, 0, -confinedConcrete.ec)
        ChartSubroutines.ChartaddLine(Chart2, 3, time, -confinedConcrete.ec)

        'chart damage state 3
        ChartSubroutines.ChartDefine(Chart2, "rupture of tranverse reinforcement ecu", True, Color.DarkRed, True)
        ChartSubroutines.ChartaddLine(Chart2, 4, 0, -confinedConcrete.ecu)
        ChartSubroutines.ChartaddLine(Chart2, 4, time, -confinedConcrete.ecu)
    End Sub
    ''' <summary>
    ''' Same per-row extraction as chartTHperformance, but values are appended to vlist(0..2). They
    ''' land in the three lists added here only when vlist starts empty.
    ''' </summary>
    Sub getChartSeries(ByVal Chart2, ByVal PerformanceLocation, ByVal url, ByVal analysisid, ByVal pierid, ByVal eleid, ByVal dt, ByRef vlist, ByRef namelist)



        namelist.add("time (sec)")
        namelist.add("min concrete strain ")
        namelist.add("max steel strain ")
        vlist.add(New List(Of Double))
        vlist.add(New List(Of Double))
        vlist.add(New List(Of Double))


        Dim time As Double = 0


        Dim filename As String
        filename = url + "/AnalysisResults/eq" & analysisid & "Pier" & pierid & "EleId" & eleid & ".out"
        Using reader As StreamReader = New StreamReader(filename)
        Dim words As String() 'saves each line in words

        words = reader.ReadLine.Split(New String() {" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)  'read header and discard

        Do Until reader.EndOfStream 'not readinghere a file with no eof
            words = reader.ReadLine.Split(New String() {" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries) 'read an actually save data into words()
            'find the minim strain of each
            Dim triplet = {words(0), words(1), words(2)}
            Dim Plane = getPlane(triplet)
            Dim MinStrain As Double = getMinStrain(Plane)
            Dim MaxStrain As Double = -10000
            For i = 1 To numbars
                MaxStrain = Math.Max(MaxStrain, getStrain(Plane, (D - hc) / 2 * Math.Cos(2 * Math.PI * (i - 1) / numbars), (D - hc) / 2 * Math.Sin(2 * Math.PI * (i - 1) / numbars)))
            Next i
            time += dt


            vlist(0).add(time)
            vlist(1).add(MinStrain)
            vlist(2).add(MaxStrain)




        Loop


        End Using

    End Sub

    Public Sub Draw2DSectionNoStrains(ByRef illustration As PictureBox, ByRef graphics As Graphics)

        sectionGraphics.define(illustration, illustration.BackColor, False, 0)
        sectionGraphics.clearBackGround()
        Dim penb As New Pen(Brushes.Black, 1)
        Dim penn As New Pen(Brushes.DimGray, 1)


        ' Scales the diameter to 70% of the smaller drawing dimension; for example, a 300-pixel
        ' height and D = 0.9 give 0.7*300/0.9 ≈ 233 pixels per unit.
        Dim scalar As Single = 0.7 * Math.Min(sectionGraphics.width, sectionGraphics.height) / D
        sectionGraphics.drawFillCircle(penb, Brushes.LightGray, D, scalar, 0, 0, False)
        ' Outline through the outer faces of the bars: the bar circle of diameter D-hc widened by
        ' one bar diameter.
        sectionGraphics.drawCircle(penn, D - hc + longD, scalar, 0, 0)

        For i = 1 To numbars
            Dim angle As Single = 2 * Math.PI * (i - 1) / numbars
            Dim yloc As Single = (D - hc) / 2 * Math.Sin(angle)
            Dim xLoc As Single = (D - hc) / 2 * Math.Cos(angle)
            sectionGraphics.drawFillCircle(penb, Brushes.Black, longD, scalar, yloc, xLoc, False)
        Next i
        sectionGraphics.RenderInPicture(graphics)
    End Sub
    ''' <summary>
    ''' Draws the section for one strain triplet, shading the crushed arc and highlighting yielded
    ''' bars. It returns a text capsule for the highest damage level found, 0 to 2.
    ''' </summary>
    Public Function Draw2DSection(ByRef illustration As PictureBox, ByRef graphics As Graphics, ByRef strain() As Double)

        Dim damageText As New DamageTextCapsule()
        Dim damagelevel As Integer = 0

        damageText.maintext = "No Damage Indicated in the pier section at the current location."

        sectionGraphics.define(illustration, illustration.BackColor, False, 0)
        sectionGraphics.clearBackGround()
        Dim plane = getPlane(strain)
        Dim penb As New Pen(Brushes.Black, 1)
        Dim penn As New Pen(Brushes.DimGray, 1)


        Dim scalar As Single = 0.7 * Math.Min(sectionGraphics.width, sectionGraphics.height) / D
        sectionGraphics.drawFillCircle(penb, Brushes.LightGray, D, scalar, 0, 0, False)
        'draw a darker red small are if minStrain is concrete crushing
        Dim minStrain As Double = getMinStrain(plane)
        If minStrain < -confinedConcrete.ec Then
            damagelevel = Math.Max(damagelevel, 2)
            Dim minstrainpoin As point2d = getMinStrainPoint(plane)
            ' Strain at the diametrically opposite point, which is the largest strain on that
            ' circle.
            Dim strainCenter As Double = getStrain(plane, -minstrainpoin.x, -minstrainpoin.y)
            Dim angleCenter = Math.Atan2(minstrainpoin.y, minstrainpoin.x)
            ' Interpolates linearly over a span of D to locate the -ec contour's distance from the
            ' centre along the gradient. With a ratio of -0.25 and D = 0.9, this gives -0.225 +
            ' 0.45 = 0.225. The ratio must lie between -1 and 0 so the value stays within ±D/2 for
            ' the next line.
            Dim knownPoint As Double = (-confinedConcrete.ec - minStrain) / (minStrain - strainCenter) * 2 * D / 2 + D / 2
            ' Angle subtended by the chord at that distance: 2*asin(sqrt(R^2-k^2)/R). For R = 0.45
            ' and k = 0.225 this is 2*asin(0.866) ≈ 120 degrees, centred on the peak compression
            ' direction.
            Dim delta_alpha = 2 * Math.Asin(Math.Sqrt((D / 2) ^ 2 - knownPoint ^ 2) / (D / 2))
            sectionGraphics.drawFillArc(penb, Brushes.IndianRed, D, angleCenter - delta_alpha / 2, angleCenter + delta_alpha / 2, scalar, 0, 0)

        End If

        sectionGraphics.drawCircle(penn, D - hc + longD, scalar, 0, 0)

        For i = 1 To numbars
            Dim angle As Single = 2 * Math.PI * (i - 1) / numbars
            Dim yloc As Single = (D - hc) / 2 * Math.Sin(angle)
            Dim xLoc As Single = (D - hc) / 2 * Math.Cos(angle)
            ' A bar counts as yielded at strain Fy/Es or more; highlighted bars raise the level to
            ' at least 1.
            If getStrain(plane, xLoc, yloc) >= reinforcementSteel.Fy / reinforcementSteel.Es Then
                sectionGraphics.drawFillCircle(penb, Brushes.LightSeaGreen, longD, scalar, yloc, xLoc, False)
                damagelevel = Math.Max(damagelevel, 1)
            Else
                sectionGraphics.drawFillCircle(penb, Brushes.Black, longD, scalar, yloc, xLoc, False)
            End If
        Next i
        sectionGraphics.RenderInPicture(graphics)

        If damagelevel = 0 Then
            damageText.maintext = "No Damage Indicated in the pier section at the current location."
        ElseIf damagelevel = 1 Then
            damageText.maintext = "Serviceability(LS1): Yielding of longitudinal reinforcement steel."
        ElseIf damagelevel = 2 Then
            damageText.maintext = "Damage Control(LS2): Crushing of Confined Concrete at the indicated region."
        End If


        Return damageText
    End Function
    ''' <summary>
    ''' Packs one disc of 33 vertices into a storage object. When connectWithPrevious is set, side
    ''' and wire-side indices link this ring to the ring 33 vertices earlier, so the previous
    ''' section must be emitted immediately before with the same layout.
    ''' </summary>
    Function DrawSection(ByVal xc, ByVal yc, ByVal zc, ByVal vertexId, ByVal connectWithPrevious, ByVal thetax, ByVal thetay, ByVal thetaz, Optional color = 0)
        Dim section As New SectionGraphicsStorageLORNETIA
        section.Sectionvertices = SectionVertices(xc, yc, zc, thetax, thetay, thetaz)
        section.Sectionindices = SectionIndices(vertexId)
        section.Sectioncolors = SectionColors(color)
        section.Wireindices = WireIndices(vertexId)
        section.Wirecolors = WireColors()
        If connectWithPrevious Then
            section.SideIndices = SideIndices(vertexId)
            section.WireSideIndices = WireSideIndices(vertexId)

        End If
        section.renderingstyle = 1
        Return section
    End Function
    Function SectionVertices(ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz)
        Dim vert(98) As Single
        For i = 1 To 32
            ' Rim vertex i sits at angle i/32 of a turn, so the 32 rim vertices close the circle
            ' at index 31. Index 32 is the centre.
            vert(3 * (i - 1)) = xc + D / 2 * Math.Cos(i / 32 * 2 * Math.PI)
            vert(3 * (i - 1) + 1) = yc + D / 2 * Math.Sin(i / 32 * 2 * Math.PI)
            vert(3 * (i - 1) + 2) = zc
        Next
        vert(96) = xc
        vert(97) = yc
        vert(98) = zc
        ' 99 floats / 3 = 33 vertices, each rotated about the disc centre by the three angles.
        Dim dimensions As Double = vert.Count / 3
        For i = 1 To dimensions
            rotatePointLORNETIA(vert(3 * (i - 1)), vert(3 * (i - 1) + 1), vert(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
        Next
        Return vert
    End Function
    ''' <summary>
    ''' Fan of 32 triangles around the centre vertex vertexId+32. For vertexId = 66, the first
    ''' triangle is (98, 66, 67), and the last closes rim vertex 31 back to 0.
    ''' </summary>
    Function SectionIndices(ByVal vertexId)
        'assume is triangulated
        Dim ind((3 * 32) - 1) As Short
        For i = 1 To 31
            ind(3 * (i - 1)) = vertexId + 32
            ind(3 * (i - 1) + 1) = (vertexId + i) - 1
            ind(3 * (i - 1) + 2) = vertexId + i
        Next
        ind(3 * 31) = vertexId + 32
        ind(3 * 31 + 1) = vertexId + 31
        ind(3 * 31 + 2) = vertexId + 0


        Return ind
    End Function
    ''' <summary>
    ''' One RGB triple per vertex. Grey levels vary with cos between 0.55 and 0.85; a nonzero color
    ''' keeps only the red channel.
    ''' </summary>
    Function SectionColors(ByVal color)
        Dim col(98) As Single
        If color = 0 Then
            For i = 1 To 33
                col(3 * i - 3) = 0.7 - Math.Cos(i * 2 * Math.PI / 33) * 0.15
                col(3 * i - 2) = 0.7 - Math.Cos(i * 2 * Math.PI / 33) * 0.15
                col(3 * i - 1) = 0.7 - Math.Cos(i * 2 * Math.PI / 33) * 0.15
            Next
        Else
            For i = 1 To 33
                col(3 * i - 3) = 0.7 - Math.Cos(i * 2 * Math.PI / 33) * 0.15
                col(3 * i - 2) = 0
                col(3 * i - 1) = 0
            Next
        End If

        Return col
    End Function
    ''' <summary>
    ''' Two triangles per rim edge, joining this ring to the same rim vertices of the previous ring.
    ''' vertexId must be at least 33, or the Short indices become negative.
    ''' </summary>
    Function SideIndices(ByVal vertexId)
        Dim ind((3 * 2 * 32) - 1) As Short
        Dim VertexPerSection = 33
        For i = 1 To 31
            ind(6 * (i - 1)) = vertexId + (i - 1)
            ind(6 * (i - 1) + 1) = vertexId + i
            ind(6 * (i - 1) + 2) = (vertexId + i - 1) - VertexPerSection
            ind(6 * (i - 1) + 3) = (vertexId + i - 1) - VertexPerSection
            ind(6 * (i - 1) + 4) = (vertexId + i) - VertexPerSection
            ind(6 * (i - 1) + 5) = vertexId + i
        Next
        ind(6 * 31) = vertexId + 0
        ind(6 * 31 + 1) = vertexId + 31
        ind(6 * 31 + 2) = vertexId + 0 - VertexPerSection
        ind(6 * 31 + 3) = vertexId + 0 - VertexPerSection
        ind(6 * 31 + 4) = vertexId + 31 - VertexPerSection
        ind(6 * 31 + 5) = vertexId + 31
        Return ind

    End Function
    ''' <summary>
    ''' 32 line segments around the rim; the last pair closes vertex 31 to 0.
    ''' </summary>
    Function WireIndices(ByVal vertexId)
        'assume is triangulated
        Dim ind((2 * 32) - 1) As Short
        For i = 1 To 31
            ind(2 * (i - 1)) = vertexId + (i - 1)
            ind(2 * (i - 1) + 1) = vertexId + i
        Next
        ind(2 * 31) = vertexId + 0
        ind(2 * 31 + 1) = vertexId + 31

        Return ind
    End Function
    ''' <summary>
    ''' Black for every vertex of the wire outline.
    ''' </summary>
    Function WireColors()
        Dim col(98) As Single

        For i = 1 To 33
            col(3 * i - 3) = 0
            col(3 * i - 2) = 0
            col(3 * i - 1) = 0
        Next i

        Return col
    End Function
    ''' <summary>
    ''' 32 segments, each joining a rim vertex to its counterpart in the previous ring; the centre
    ''' vertex is not included.
    ''' </summary>
    Function WireSideIndices(ByVal vertexId)
        Dim ind((2 * 32) - 1) As Short
        Dim VertexPerSection = 33
        For i = 1 To 32
            ind(2 * (i - 1)) = vertexId + (i - 1)
            ind(2 * (i - 1) + 1) = vertexId + (i - 1) - VertexPerSection
        Next

        Return ind
    End Function
    ''' <summary>
    ''' Limit strains by id: 0 is steel yield Fy/Es, 1 is ec and 2 is ecu, all positive. Any other
    ''' id returns Nothing.
    ''' </summary>
    Public Function limistate(ByVal limitId)
        If limitId = 0 Then
            Return reinforcementSteel.Fy / reinforcementSteel.Es
        ElseIf limitId = 1 Then
            Return confinedConcrete.ec
        ElseIf limitId = 2 Then
            Return confinedConcrete.ecu
        End If

    End Function


End Class
