' Models a hollow rectangular reinforced-concrete section. It derives confined, unconfined and
' steel material parameters from the shared material tables, places longitudinal bars along eight
' lines in the four walls, and writes the section as Tcl commands through file number 1 for
' OpenSees runs. After an analysis, each time step's three recorded fiber strains are turned into
' a strain plane by getPlane. getStrain and getMinStrain then read that plane at the bars and
' outer corners to rate damage, chart histories or shade crushed regions in a 2D drawing.
' GenerateSection must run before any plane is built, because it places the three monitored points
' that both the recorder commands and getPlane use. Further members build vertex, index and color
' arrays for a 3D view and search for mesh densities by running OpenSees repeatedly on a generated
' file.
Imports System.IO

Public Class ConcreteRecHollowLORNETIA
    Inherits InelasticSectionLORNETIA
    Public type As String = "RectangularHollow"
    Public Name As String
    Dim sectionGraphics As New graphics2dLORNETIA
    ''' <summary>
    ''' Outer widths along x and y. Every coordinate in the class is measured from the section
    ''' centre, so the outer faces sit at ±Bx/2 and ±By/2.
    ''' </summary>
    Public Bx As Double
    Public By As Double
    ''' <summary>
    ''' tx is the thickness of the two walls at x = ±Bx/2, and ty is the thickness of the two walls
    ''' at y = ±By/2.
    ''' </summary>
    Public tx As Double
    Public ty As Double
    ''' <summary>
    ''' Offsets of the bar lines from the concrete faces: the outer lines sit hcx or hcy inside the
    ''' outer faces, and the inner lines sit hcx or hcy inside the hollow's faces.
    ''' </summary>
    Public hcx As Double
    Public hcy As Double
    ''' <summary>
    ''' Bars per line. The Xout and Xin lines run along x and the Yout and Yin lines run along y,
    ''' and each count is used twice, once for each of the two opposite walls.
    ''' </summary>
    Public nbarsXout As Double
    Public nbarsYout As Double
    Public nbarsXin As Double
    Public nbarsYin As Double
    ''' <summary>
    ''' Longitudinal bar diameter. Each bar gets the area DLong²·3.14/4, so 0.025 gives about
    ''' 4.906e-4.
    ''' </summary>
    Public DLong As Double
    Public Dtrans As Double
    Public NumTransXWeb As Double
    Public NumTransYWeb As Double
    Public NumTransXFlange As Double
    Public NumTransYFlange As Double
    ''' <summary>
    ''' Transverse spacing. It divides row and enters the flry reduction term, so a zero value
    ''' divides by zero.
    ''' </summary>
    Public S As Double
    ''' <summary>
    ''' Elastic modulus in kPa from the mean concrete strength. It is recomputed by each
    ''' constructor, load and reloadProperties, and GenerateSection uses it for the torsion term.
    ''' </summary>
    Dim Ec As Double
    ''' <summary>
    ''' Zero-based indices into ConcreteMaterials.concretes and SteelMaterials.steels. save writes
    ''' them one-based and load subtracts one.
    ''' </summary>
    Public concMat As Integer
    Public steelMat As Integer

    ''' <summary>
    ''' Rebuilt from the material tables whenever geometry or materials are set. confinedConcrete
    ''' also supplies the ec and ecu strain limits used by the damage checks, charts and drawings.
    ''' </summary>
    Dim confinedConcrete As New concPopovicLORNETIA
    Dim unconfinedConcrete As New concPopovicLORNETIA
    Dim reinforcementSteel As New steel01LORNETIA
    ''' <summary>
    ''' RebarFibers holds the bar positions used by the strain checks and drawings. ConcreteFibers
    ''' is filled only by GenerateSection.
    ''' </summary>
    Dim RebarFibers As New LongitudinalSteelBatch
    Dim ConcreteFibers As New ConcreteBatch
    ''' <summary>
    ''' Three points near the (−,−), (+,−) and (+,+) outer corners whose strains are recorded.
    ''' GenerateSection sets their positions, and getPlane reads them when turning recorded strains
    ''' into a plane.
    ''' </summary>
    Dim strainmonitoredFibers As fiber() = {New fiber(0, 0, 0), New fiber(0, 0, 0), New fiber(0, 0, 0)}
    ''' <summary>
    ''' Buffer sizes for the 3D view: 36 floats are the 12 vertices of three coordinates from
    ''' SectionVertices, and 16 indices match SectionIndices, WireIndices and WireSideIndices.
    ''' </summary>
    Public numVertex As Integer = 36
    Public numIndices As Integer = 16
    Public numSideNdices As Integer = 32
    Public numWireIndices As Integer = 16
    Public numWireSideIndices As Integer = 16
    ''' <summary>
    ''' Builds a default 2.3 by 4.3 section with 0.5 walls and 0.05 cover, using the first concrete
    ''' and steel entries. VB names are case-insensitive, so the name parameter shadows the Name
    ''' field and Me. is needed to reach the field.
    ''' </summary>
    Public Sub New(name As Object)
        S = 0.1
        Me.Name = name
        By = 4.3
        Bx = 2.3
        tx = 0.5
        ty = 0.5
        nbarsXout = 30
        nbarsYout = 50
        nbarsXin = 20
        nbarsYin = 40
        DLong = 25 / 1000
        Dtrans = 12 / 1000
        hcx = 50 / 1000
        hcy = 50 / 1000
        concMat = 0
        steelMat = 0
        ' The material tables must already hold entries at these indices, or the lookup fails
        ' while the section is being constructed.
        Dim Fcmean = ConcreteMaterials.concretes(concMat).FcMean
        Dim ec0 = ConcreteMaterials.concretes(concMat).ec
        Dim fyMean = SteelMaterials.steels(steelMat).FyMean
        Dim rho = ConcreteMaterials.concretes(concMat).rho
        ' Fcmean is taken as kPa: it is converted to MPa, put through 5000·√f, and scaled back to
        ' kPa. For example, 30000 kPa gives 5000·√30·1000 ≈ 2.74e7 kPa.
        Ec = 5000 * Math.Sqrt(Fcmean / 1000) * 1000 'Kpa
        ' Unconfined concrete keeps the mean strength and peak strain, and its ultimate strain is
        ' set to 15 times the peak strain.
        unconfinedConcrete = New concPopovicLORNETIA(Fcmean, ec0, 15 * ec0, Ec, rho)
        ' This constructor uses s1 = Bx and measures rol with the X-line bars over the tx·Bx area,
        ' and it doubles eccu. The other construction paths use s1 = 2·tx and the Yout count, with
        ' no doubling, so the material limits depend on how the section was built.
        Dim s1 = 1 * Bx
        Dim rol = (nbarsXout + nbarsXin) * Dlong ^ 2 * 3.14 / 4 / (tx * Bx)
        ' row reduces to 4·Ab/(S·s1) with Ab = Dtrans²·3.14/4, because the π factors cancel. For
        ' example, Dtrans 0.012, S 0.1 and s1 1.0 give about 0.00452.
        Dim row = (Dtrans ^ 2) * 3.14 / 4 * Math.PI * s1 / (Math.PI * S * s1 ^ 2 / 4)
        ' flry is the steel strength times row/2, scaled by the factor 1 − S/(2·s1)/(1 − rol). A
        ' rol of exactly 1 divides by zero.
        Dim flry = (1 - S / 2 / s1 / (1 - rol)) * fyMean * row / 2
        ' Confined strength grows with flry/Fcmean. With flry = 0 the bracket is −1.254 + 2.254 =
        ' 1, so Fc equals Fcmean.
        Dim Fc = Fcmean * (-1.254 + 2.254 * Math.Sqrt(1 + 7.94 * flry / Fcmean) - 2 * flry / Fcmean)
        ' Peak strain rises five times as fast as the strength gain, so Fc/Fcmean = 1.2 gives Ecc
        ' = 2·ec0.
        Dim Ecc = ec0 * (1 + 5 * (Fc / Fcmean - 1))
        Dim eccu = 2 * (0.004 + 0.028 * (2 * row * fyMean / Fc))
        confinedConcrete = New concPopovicLORNETIA(Fc, Ecc, eccu, Ec, rho)
        ' Steel takes the mean yield strength and 200000000 as its modulus, which is 200 GPa in
        ' the kPa units used above.
        reinforcementSteel = New steel01LORNETIA(fyMean, 200000000, 7.85)
        ' Clearing first stops repeated rebuilds from stacking duplicate bars. The eight lines
        ' cover the outer and inner faces of all four walls.
        RebarFibers.clear()
        Dim RebarA = Dlong ^ 2 * 3.14 / 4
        ' Each addLine call gets two end points, a bar count and the bar area. The first two lines
        ' run along x near y = ±By/2, and the next two run along x just inside the hollow at y =
        ' ±(By/2 − ty + hcy).
        RebarFibers.addLine(-(Bx / 2 - hcx), By / 2 - hcy, Bx / 2 - hcx, By / 2 - hcy, nbarsXout, RebarA)
        RebarFibers.addLine(-(Bx / 2 - hcx), -By / 2 + hcy, Bx / 2 - hcx, -By / 2 + hcy, nbarsXout, RebarA)
        RebarFibers.addLine(-Bx / 2 + tx, By / 2 - ty + hcy, Bx / 2 - tx, By / 2 - ty + hcy, nbarsXin, RebarA)
        RebarFibers.addLine(-Bx / 2 + tx, -By / 2 + ty - hcy, Bx / 2 - tx, -By / 2 + ty - hcy, nbarsXin, RebarA)
        ' The remaining four lines run along y: the outer pair at x = ±(Bx/2 − hcx) and the inner
        ' pair at x = ±(Bx/2 − tx + hcx).
        RebarFibers.addLine(Bx / 2 - hcx, -(By / 2 - hcy), Bx / 2 - hcx, By / 2 - hcy, nbarsYout, RebarA)
        RebarFibers.addLine(-Bx / 2 + hcx, -(By / 2 - hcy), -Bx / 2 + hcx, By / 2 - hcy, nbarsYout, RebarA)
        RebarFibers.addLine(Bx / 2 - tx + hcx, -By / 2 + ty, Bx / 2 - tx + hcx, By / 2 - ty, nbarsYin, RebarA)
        RebarFibers.addLine(-Bx / 2 + tx - hcx, -By / 2 + ty, -Bx / 2 + tx - hcx, By / 2 - ty, nbarsYin, RebarA)
    End Sub

    ''' <summary>
    ''' Recomputes materials and the bar layout from the current field values. Code that edits
    ''' geometry or material indices directly must call it before running damage checks, charts or
    ''' drawings, because GenerateSection rebuilds only the bars.
    ''' </summary>
    Public Sub reloadProperties()
        Dim Fcmean = ConcreteMaterials.concretes(concMat).FcMean
        Dim ec0 = ConcreteMaterials.concretes(concMat).ec
        Dim fyMean = SteelMaterials.steels(steelMat).FyMean
        Dim rho = ConcreteMaterials.concretes(concMat).rho
        Ec = 5000 * Math.Sqrt(Fcmean / 1000) * 1000 'Kpa
        unconfinedConcrete = New concPopovicLORNETIA(Fcmean, ec0, 15 * ec0, Ec, rho)
        ' Here s1 = 2·tx, and rol counts nbarsYout four times over a circle of diameter 2·tx. For
        ' example, 4·50 bars of 4.906e-4 over an area of 0.785 give about 0.125.
        Dim s1 = 2 * tx
        Dim rol = (nbarsYout + nbarsYout + nbarsYout + nbarsYout) * Dlong ^ 2 * 3.14 / 4 / (Math.PI * (2 * tx) ^ 2 / 4)
        Dim row = (Dtrans ^ 2) * 3.14 / 4 * Math.PI * s1 / (Math.PI * S * s1 ^ 2 / 4)
        Dim flry = (1 - S / 2 / s1 / (1 - rol)) * fyMean * row / 2
        Dim Fc = Fcmean * (-1.254 + 2.254 * Math.Sqrt(1 + 7.94 * flry / Fcmean) - 2 * flry / Fcmean)
        Dim Ecc = ec0 * (1 + 5 * (Fc / Fcmean - 1))
        Dim eccu = 0.004 + 0.028 * (2 * row * fyMean / Fc)
        Me.confinedConcrete = New concPopovicLORNETIA(Fc, Ecc, eccu, Ec, rho)

        Me.reinforcementSteel = New steel01LORNETIA(fyMean, 200000000, 7.85)

        RebarFibers.clear()
        Dim RebarA = Dlong ^ 2 * 3.14 / 4
        RebarFibers.addLine(-(Bx / 2 - hcx), By / 2 - hcy, Bx / 2 - hcx, By / 2 - hcy, nbarsXout, RebarA)
        RebarFibers.addLine(-(Bx / 2 - hcx), -By / 2 + hcy, Bx / 2 - hcx, -By / 2 + hcy, nbarsXout, RebarA)
        RebarFibers.addLine(-Bx / 2 + tx, By / 2 - ty + hcy, Bx / 2 - tx, By / 2 - ty + hcy, nbarsXin, RebarA)
        RebarFibers.addLine(-Bx / 2 + tx, -By / 2 + ty - hcy, Bx / 2 - tx, -By / 2 + ty - hcy, nbarsXin, RebarA)
        RebarFibers.addLine(Bx / 2 - hcx, -(By / 2 - hcy), Bx / 2 - hcx, By / 2 - hcy, nbarsYout, RebarA)
        RebarFibers.addLine(-Bx / 2 + hcx, -(By / 2 - hcy), -Bx / 2 + hcx, By / 2 - hcy, nbarsYout, RebarA)
        RebarFibers.addLine(Bx / 2 - tx + hcx, -By / 2 + ty, Bx / 2 - tx + hcx, By / 2 - ty, nbarsYin, RebarA)
        RebarFibers.addLine(-Bx / 2 + tx - hcx, -By / 2 + ty, -Bx / 2 + tx - hcx, By / 2 - ty, nbarsYin, RebarA)

    End Sub

    ''' <summary>
    ''' Builds a section from explicit values in this argument order, which CopyMe relies on; the
    ''' bar counts come as xout, yout, xin, yin, unlike the save and load order. Because VB names
    ''' are case-insensitive, bx, tx, Dlong and the others below refer to these Object parameters,
    ''' which hold the values just copied into the fields.
    ''' </summary>
    Public Sub New(bx As Object, by As Object, nbarsxout As Object, nbarsyout As Object, nbarsxin As Object, nbarsyin As Object, tx As Object, ty As Object, hcx As Object, hcy As Object, DLong As Object, Dtrans As Object, S As Object, concMat As Object, steelMat As Object)
        Me.Bx = bx
        Me.By = by
        Me.nbarsXout = nbarsxout
        Me.nbarsXin = nbarsxin
        Me.nbarsYout = nbarsyout
        Me.nbarsYin = nbarsyin
        Me.DLong = DLong
        Me.Dtrans = Dtrans
        Me.S = S
        Me.tx = tx
        Me.ty = ty
        Me.hcx = hcx
        Me.hcy = hcy
        Me.concMat = concMat
        Me.steelMat = steelMat
        Dim Fcmean = ConcreteMaterials.concretes(concMat).FcMean
        Dim ec0 = ConcreteMaterials.concretes(concMat).ec
        Dim fyMean = SteelMaterials.steels(steelMat).FyMean
        Dim rho = ConcreteMaterials.concretes(concMat).rho
        Ec = 5000 * Math.Sqrt(Fcmean / 1000) * 1000 'Kpa
        unconfinedConcrete = New concPopovicLORNETIA(Fcmean, ec0, 15 * ec0, Ec, rho)
        Dim s1 As Double = 2 * tx
        Dim rol As Double = (nbarsYout + nbarsYout + nbarsYout + nbarsYout) * Dlong ^ 2 * 3.14 / 4 / (Math.PI * (2 * tx) ^ 2 / 4)
        Dim row As Double = (Dtrans ^ 2) * 3.14 / 4 * Math.PI * s1 / (Math.PI * S * s1 ^ 2 / 4)
        Dim flry As Double = (1 - S / 2 / s1 / (1 - rol)) * fyMean * row / 2
        Dim Fc = Fcmean * (-1.254 + 2.254 * Math.Sqrt(1 + 7.94 * flry / Fcmean) - 2 * flry / Fcmean)
        Dim Ecc = ec0 * (1 + 5 * (Fc / Fcmean - 1))
        Dim eccu = 0.004 + 0.028 * (2 * row * fyMean / Fc)
        confinedConcrete = New concPopovicLORNETIA(Fc, Ecc, eccu, Ec, rho)

        reinforcementSteel = New steel01LORNETIA(fyMean, 200000000, 7.85)
        RebarFibers.clear()
        Dim RebarA = Dlong ^ 2 * 3.14 / 4
        RebarFibers.addLine(-(bx / 2 - hcx), by / 2 - hcy, bx / 2 - hcx, by / 2 - hcy, nbarsxout, RebarA)
        RebarFibers.addLine(-(bx / 2 - hcx), -by / 2 + hcy, bx / 2 - hcx, -by / 2 + hcy, nbarsxout, RebarA)
        RebarFibers.addLine(-bx / 2 + tx, by / 2 - ty + hcy, bx / 2 - tx, by / 2 - ty + hcy, nbarsxin, RebarA)
        RebarFibers.addLine(-bx / 2 + tx, -by / 2 + ty - hcy, bx / 2 - tx, -by / 2 + ty - hcy, nbarsxin, RebarA)
        RebarFibers.addLine(bx / 2 - hcx, -(by / 2 - hcy), bx / 2 - hcx, by / 2 - hcy, nbarsyout, RebarA)
        RebarFibers.addLine(-bx / 2 + hcx, -(by / 2 - hcy), -bx / 2 + hcx, by / 2 - hcy, nbarsyout, RebarA)
        RebarFibers.addLine(bx / 2 - tx + hcx, -by / 2 + ty, bx / 2 - tx + hcx, by / 2 - ty, nbarsyin, RebarA)
        RebarFibers.addLine(-bx / 2 + tx - hcx, -by / 2 + ty, -bx / 2 + tx - hcx, by / 2 - ty, nbarsyin, RebarA)
    End Sub
    ''' <summary>
    ''' Copies by passing every field back through the full constructor, so the copy rebuilds its
    ''' own material objects and bar list from the current tables, and only Name is set afterwards.
    ''' </summary>
    Public Function CopyMe()
        Dim section As New ConcreteRecHollowLORNETIA(Bx, By, nbarsXout, nbarsYout, nbarsXin, nbarsYin, tx, ty, hcx, hcy, DLong, Dtrans, S, concMat, steelMat) With {.Name = Name}
        Return section
    End Function

    ''' <summary>
    ''' Reads a whitespace-split record in the order save writes it. words(0) is the keyword and
    ''' words(1) the name, followed by Bx, By, the four bar counts, DLong, Dtrans, S, tx, ty, hcx,
    ''' hcy and the one-based material numbers, so a record needs at least 17 entries.
    ''' </summary>
    Public Sub load(words() As Object)
        Me.Name = words(1)
        Me.Bx = words(2)
        Me.By = words(3)
        Me.nbarsXout = words(4)
        Me.nbarsXin = words(5)
        Me.nbarsYout = words(6)
        Me.nbarsYin = words(7)
        Me.DLong = words(8)
        Me.Dtrans = words(9)
        Me.S = words(10)
        Me.tx = words(11)
        Me.ty = words(12)
        Me.hcx = words(13)
        Me.hcy = words(14)
        ' Files store material numbers one-based, so 1 maps to the first table entry at index 0.
        Me.concMat = words(15) - 1
        Me.steelMat = words(16) - 1
        Dim Fcmean = ConcreteMaterials.concretes(concMat).FcMean
        Dim ec0 = ConcreteMaterials.concretes(concMat).ec
        Dim fyMean = SteelMaterials.steels(steelMat).FyMean
        Dim rho = ConcreteMaterials.concretes(concMat).rho
        Ec = 5000 * Math.Sqrt(Fcmean / 1000) * 1000 'Kpa
        unconfinedConcrete = New concPopovicLORNETIA(Fcmean, ec0, 15 * ec0, Ec, rho)
        Dim s1 = 2 * tx
        Dim rol = (nbarsYout + nbarsYout + nbarsYout + nbarsYout) * Dlong ^ 2 * 3.14 / 4 / (Math.PI * (2 * tx) ^ 2 / 4)
        Dim row = (Dtrans ^ 2) * 3.14 / 4 * Math.PI * s1 / (Math.PI * S * s1 ^ 2 / 4)
        Dim flry = (1 - S / 2 / s1 / (1 - rol)) * fyMean * row / 2
        Dim Fc = Fcmean * (-1.254 + 2.254 * Math.Sqrt(1 + 7.94 * flry / Fcmean) - 2 * flry / Fcmean)
        Dim Ecc = ec0 * (1 + 5 * (Fc / Fcmean - 1))
        Dim eccu = 0.004 + 0.028 * (2 * row * fyMean / Fc)
        confinedConcrete = New concPopovicLORNETIA(Fc, Ecc, eccu, Ec, rho)

        reinforcementSteel = New steel01LORNETIA(fyMean, 200000000, 7.85)
        RebarFibers.clear()
        Dim RebarA = Dlong ^ 2 * 3.14 / 4
        RebarFibers.addLine(-(Bx / 2 - hcx), By / 2 - hcy, Bx / 2 - hcx, By / 2 - hcy, nbarsXout, RebarA)
        RebarFibers.addLine(-(Bx / 2 - hcx), -By / 2 + hcy, Bx / 2 - hcx, -By / 2 + hcy, nbarsXout, RebarA)
        RebarFibers.addLine(-Bx / 2 + tx, By / 2 - ty + hcy, Bx / 2 - tx, By / 2 - ty + hcy, nbarsXin, RebarA)
        RebarFibers.addLine(-Bx / 2 + tx, -By / 2 + ty - hcy, Bx / 2 - tx, -By / 2 + ty - hcy, nbarsXin, RebarA)
        RebarFibers.addLine(Bx / 2 - hcx, -(By / 2 - hcy), Bx / 2 - hcx, By / 2 - hcy, nbarsYout, RebarA)
        RebarFibers.addLine(-Bx / 2 + hcx, -(By / 2 - hcy), -Bx / 2 + hcx, By / 2 - hcy, nbarsYout, RebarA)
        RebarFibers.addLine(Bx / 2 - tx + hcx, -By / 2 + ty, Bx / 2 - tx + hcx, By / 2 - ty, nbarsYin, RebarA)
        RebarFibers.addLine(-Bx / 2 + tx - hcx, -By / 2 + ty, -Bx / 2 + tx - hcx, By / 2 - ty, nbarsYin, RebarA)
    End Sub

    ''' <summary>
    ''' Writes one line to file number 1, which the caller must already have opened. Values are
    ''' space-separated, so Name must be a single token for load to read the later fields back in
    ''' place.
    ''' </summary>
    Public Sub save()
        Dim Text As String = ""
        Text = Name & " " & Bx & " " & By & " " & nbarsXout & " " & nbarsXin & " " & nbarsYout
        Text = Text & " " & nbarsYin & " " & DLong & " " & Dtrans & " " & S & " " & tx & " " & ty & " " & hcx & " " & hcy & " " & concMat + 1 & " " & steelMat + 1
        PrintLine(1, "ConcreteRecHollow " & Text)
    End Sub

    ''' <summary>
    ''' Writes the section's materials, fiber patches and bar layers as Tcl and advances the
    ''' caller's ids: sectionId by one and materialId by three (confined, unconfined, steel). meshS
    ''' and meshB set the patch divisions and the monitored-point offsets, while the ConcreteFibers
    ''' rectangles always use 10 and 4 divisions.
    ''' </summary>
    Public Sub GenerateSection(ByRef sectionId As Integer, ByRef materialId As Integer, Optional ByRef meshS As Integer = 4, Optional ByRef meshB As Integer = 10)
        clearSection()
        ConcreteFibers.clear()
        RebarFibers.clear()
        ' The bar list is rebuilt from the current fields here, so geometry edits take effect for
        ' bars even without reloadProperties; the material objects are not rebuilt.
        Dim RebarA = Dlong ^ 2 * 3.14 / 4
        RebarFibers.addLine(-(Bx / 2 - hcx), By / 2 - hcy, Bx / 2 - hcx, By / 2 - hcy, nbarsXout, RebarA)
        RebarFibers.addLine(-(Bx / 2 - hcx), -By / 2 + hcy, Bx / 2 - hcx, -By / 2 + hcy, nbarsXout, RebarA)
        RebarFibers.addLine(-Bx / 2 + tx, By / 2 - ty + hcy, Bx / 2 - tx, By / 2 - ty + hcy, nbarsXin, RebarA)
        RebarFibers.addLine(-Bx / 2 + tx, -By / 2 + ty - hcy, Bx / 2 - tx, -By / 2 + ty - hcy, nbarsXin, RebarA)
        RebarFibers.addLine(Bx / 2 - hcx, -(By / 2 - hcy), Bx / 2 - hcx, By / 2 - hcy, nbarsYout, RebarA)
        RebarFibers.addLine(-Bx / 2 + hcx, -(By / 2 - hcy), -Bx / 2 + hcx, By / 2 - hcy, nbarsYout, RebarA)
        RebarFibers.addLine(Bx / 2 - tx + hcx, -By / 2 + ty, Bx / 2 - tx + hcx, By / 2 - ty, nbarsYin, RebarA)
        RebarFibers.addLine(-Bx / 2 + tx - hcx, -By / 2 + ty, -Bx / 2 + tx - hcx, By / 2 - ty, nbarsYin, RebarA)
        ConcreteFibers.addRec(-Bx / 2, -By / 2, Bx / 2, -By / 2 + ty, 10, 4)
        ConcreteFibers.addRec(-Bx / 2, By / 2 - ty, Bx / 2, By / 2, 10, 4)
        ConcreteFibers.addRec(-Bx / 2, -By / 2 + ty, -Bx / 2 + tx, By / 2 - ty, 4, 10)
        ConcreteFibers.addRec(Bx / 2 - tx, -By / 2 + ty, Bx / 2, By / 2 - ty, 4, 10)
        ' Each monitored point sits a small offset inside an outer corner. With Bx 2.3, By 4.3, tx
        ' and ty 0.5, meshS 4 and meshB 10, the first point is at (−1.0875, −2.125).
        strainmonitoredFibers(0).x = -Bx / 2 + tx / meshS / 2
        strainmonitoredFibers(0).y = -By / 2 + ty / meshB / 2
        strainmonitoredFibers(1).x = Bx / 2 - tx / meshS / 2
        strainmonitoredFibers(1).y = -By / 2 + ty / meshB / 2
        strainmonitoredFibers(2).x = Bx / 2 - tx / meshS / 2
        strainmonitoredFibers(2).y = By / 2 - ty / meshB / 2
        ' Material ids go up in the order +0, +1, +2, which is what the caller's step of three
        ' assumes.
        confinedConcrete.printmaterial(materialId)
        unconfinedConcrete.printmaterial(materialId + 1)
        reinforcementSteel.printmaterial(materialId + 2)
        ' The two full-width walls and the two walls between them are four patches, all with the
        ' confined material id. The side patches span only between the others, so no area is
        ' counted twice.
        InputSqPatch(materialId, meshB, meshS, -Bx / 2, -By / 2, Bx / 2, -By / 2 + ty)
        InputSqPatch(materialId, meshB, meshS, -Bx / 2, By / 2 - ty, Bx / 2, By / 2)
        InputSqPatch(materialId, meshS, meshB, -Bx / 2, -By / 2 + ty, -Bx / 2 + tx, By / 2 - ty)
        InputSqPatch(materialId, meshS, meshB, Bx / 2 - tx, -By / 2 + ty, Bx / 2, By / 2 - ty)
        ' These layers repeat the eight RebarFibers lines with the steel id, so a change to one
        ' layout has to be matched in the other and in the constructors.
        InputstraightLayer(materialId + 2, nbarsXout, RebarA, -(Bx / 2 - hcx), By / 2 - hcy, Bx / 2 - hcx, By / 2 - hcy)
        InputstraightLayer(materialId + 2, nbarsXout, RebarA, -(Bx / 2 - hcx), -By / 2 + hcy, Bx / 2 - hcx, -By / 2 + hcy)
        InputstraightLayer(materialId + 2, nbarsXin, RebarA, -Bx / 2 + tx, By / 2 - ty + hcy, Bx / 2 - tx, By / 2 - ty + hcy)
        InputstraightLayer(materialId + 2, nbarsXin, RebarA, -Bx / 2 + tx, -By / 2 + ty - hcy, Bx / 2 - tx, -By / 2 + ty - hcy)
        InputstraightLayer(materialId + 2, nbarsYout, RebarA, Bx / 2 - hcx, -(By / 2 - hcy), Bx / 2 - hcx, By / 2 - hcy)
        InputstraightLayer(materialId + 2, nbarsYout, RebarA, -Bx / 2 + hcx, -(By / 2 - hcy), -Bx / 2 + hcx, By / 2 - hcy)
        InputstraightLayer(materialId + 2, nbarsYin, RebarA, Bx / 2 - tx + hcx, -By / 2 + ty, Bx / 2 - tx + hcx, By / 2 - ty)
        InputstraightLayer(materialId + 2, nbarsYin, RebarA, -Bx / 2 + tx - hcx, -By / 2 + ty, -Bx / 2 + tx - hcx, By / 2 - ty)

        ' Torsion term from the wall dimensions. The defaults give 2·1.8²·3.8²/2.8 ≈ 33.4.
        Dim A = (2 * (Bx - ty) ^ 2 * (By - tx) ^ 2 / (Bx * ty + By * tx - tx ^ 2 - ty ^ 2))
        ' GJ is increased by Ec/1.4 times this term before PrintSection writes it with the section
        ' id.
        GJ = GJ + Ec / 1.4 * A
        PrintSection(sectionId, GJ)
        sectionId += 1
        materialId += 3
    End Sub
    ''' <summary>
    ''' Concrete area of the two full-width walls plus the two walls between them, times the
    ''' confined density. The defaults give 2·(1.15 + 3.3·0.5) = 5.6 times rho.
    ''' </summary>
    Public Function getMass() As Object
        Return 2 * (Bx * ty + (By - 2 * ty) * tx) * confinedConcrete.rho
    End Function
    ''' <summary>
    ''' Writes a Tcl command to file number 1 that opens
    ''' AnalysisResults/eq&lt;analysis&gt;Pier&lt;pier&gt;EleId&lt;ele&gt;.out under a variable
    ''' named from the same ids. The import methods read that same path.
    ''' </summary>
    Public Sub exportPerformanceFileOpen(analysisID, intPoint, pierid, eleId)
        Dim sectionFile = "AnalysisResults/eq" & analysisID & "Pier" & pierid & "EleId" & eleId & ".out"
        PrintLine(1, "set fileAn" & analysisID & "Pier" & pierid & "EleId" & eleId & "  [ open " & sectionFile & " w+]")
    End Sub

    ''' <summary>
    ''' Writes one Tcl puts line that asks the element for the strain at the three monitored points
    ''' at section intPoint. Each analysis step therefore adds a line of three strains in the order
    ''' getPlane expects.
    ''' </summary>
    Public Sub exportPerformanceRecorders(analysisID, intPoint, pierid, eleId)
        Dim strfiber As String = strainmonitoredFibers(0).x & " " & strainmonitoredFibers(0).y
        Dim outresults As String = """ [eleResponse " & eleId & " section  " & intPoint & " fiber " & strfiber & " strain] "
        strfiber = strainmonitoredFibers(1).x & " " & strainmonitoredFibers(1).y
        outresults = outresults & " [eleResponse " & eleId & " section  " & intPoint & " fiber " & strfiber & " strain] "
        strfiber = strainmonitoredFibers(2).x & " " & strainmonitoredFibers(2).y
        outresults = outresults & " [eleResponse " & eleId & " section  " & intPoint & " fiber " & strfiber & " strain] " & """"
        PrintLine(1, "puts $fileAn" & analysisID & "Pier" & pierid & "EleId" & eleId & " " & outresults)
    End Sub
    ''' <summary>
    ''' Closes the channel opened by exportPerformanceFileOpen, so the export calls must be written
    ''' in open, record, close order.
    ''' </summary>
    Public Sub exportPerformanceFileClose(analysisID, intPoint, pierid, eleId)
        PrintLine(1, "close $fileAn" & analysisID & "Pier" & pierid & "EleId" & eleId)
    End Sub
    ''' <summary>
    ''' Copies the three strains of the requested step into strainDistribution. Because the first
    ''' line is skipped, timestep 1 is the file's second line, and a file with too few lines leaves
    ''' strainDistribution unchanged.
    ''' </summary>
    Public Sub ImportPerformanceRecorders(url, analysisID, pierid, eleId, timestep, ByRef strainDistribution)
        Dim sectionFile As String = url + "/AnalysisResults/eq" & analysisID & "Pier" & pierid & "EleId" & eleId & ".out"
        Using readerx As New StreamReader(sectionFile)
        Dim values As String()
        Dim counter As Integer = 0
        ' The first line is read and dropped before step counting starts.
        values = readerx.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        While Not readerx.EndOfStream
            values = readerx.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            counter += 1
            If counter = timestep Then
                strainDistribution(0) = values(0)
                strainDistribution(1) = values(1)
                strainDistribution(2) = values(2)
                Exit While
            End If
        End While
        End Using
    End Sub

    ''' <summary>
    ''' The fragility export methods reuse the performance recorder, so both features write and read
    ''' the same .out file.
    ''' </summary>
    Public Sub exportFragilityFilesOpen(analysisID, intPoint, pierid, eleId)
        exportPerformanceFileOpen(analysisID, intPoint, pierid, eleId)
    End Sub

    Public Sub exportFragility(analysisID, intPoint, pierid, eleId)
        exportPerformanceRecorders(analysisID, intPoint, pierid, eleId)
    End Sub

    Public Sub exportFragilityFiles(analysisID, intPoint, pierid, eleId)
        exportPerformanceFileClose(analysisID, intPoint, pierid, eleId)
    End Sub

    ''' <summary>
    ''' Scans every recorded step and returns the lowest corner strain and the highest bar strain
    ''' over the whole history. The ±1000 start values are replaced on the first data line, and a
    ''' file with no data lines returns them unchanged.
    ''' </summary>
    Public Function ImportFragility(url, analysisID, pierid, eleId)
        Dim maxStrain = -1000.0
        Dim minStrain = 1000.0
        Dim sectionFile As String = url + "/AnalysisResults/eq" & analysisID & "Pier" & pierid & "EleId" & eleId & ".out"
        Using readerx As New StreamReader(sectionFile)
        Dim values As String()
        values = readerx.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        While Not readerx.EndOfStream
            values = readerx.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            ' The strains are passed on as the strings read from the file and are converted when
            ' getPlane does arithmetic with them.
            Dim tripletStrain = {values(0), values(1), values(2)}
            Dim Plane = getPlane(tripletStrain)
            minStrain = Math.Min(minStrain, getMinStrain(Plane))
            For i As Integer = 0 To RebarFibers.rebarlist.Count - 1
                maxStrain = Math.Max(maxStrain, getStrain(Plane, RebarFibers.rebarlist(i).x, RebarFibers.rebarlist(i).y))
            Next
        End While
        End Using
        Return {minStrain, maxStrain}
    End Function
    ''' <summary>
    ''' Rates one step from its three strains. It returns 3 if a corner reaches −ecu, 2 if a corner
    ''' reaches −ec, 1 if any bar reaches Fy/Es, and 0 otherwise. The concrete checks come first, so
    ''' with ec 0.002 and ecu 0.015 a corner at −0.005 gives 2 whatever the bars show.
    ''' </summary>
    Public Function getDamage(tripletStrain)
        Dim damage
        Dim factor = 1.0
        Dim Plane = getPlane(tripletStrain)
        Dim minStrain As Double = getMinStrain(Plane)
        ' Starts far below any real strain so the first bar replaces it. With no bars it stays at
        ' −10000 and cannot trigger state 1.
        Dim maxStrain As Double = -10000
        For i As Integer = 0 To RebarFibers.rebarlist.Count - 1
            maxStrain = Math.Max(maxStrain, getStrain(Plane, RebarFibers.rebarlist(i).x, RebarFibers.rebarlist(i).y))
        Next

        If minStrain <= -factor * confinedConcrete.ecu Then
            damage = 3
        ElseIf minStrain <= -factor * confinedConcrete.ec Then
            damage = 2
        ElseIf maxStrain >= reinforcementSteel.Fy / reinforcementSteel.Es Then
            damage = 1
        Else
            damage = 0
        End If
        Return damage
    End Function
    ''' <summary>
    ''' Solves the plane A·x + B·y + C·z + D = 0 for z at (x, y). C is zero when the three monitored
    ''' points are collinear, which divides by zero.
    ''' </summary>
    Public Function getStrain(plane, x, y)
        Return -(plane(0) * x + plane(1) * y + plane(3)) / plane(2)

    End Function
    ''' <summary>
    ''' Fits a plane through the three monitored points, using their strains as heights. (A, B, C)
    ''' is the cross product of the two edge vectors from point 1, and D places point 1 on the
    ''' plane. For example, points (−1,−2), (1,−2), (1,2) with strains −0.001, 0.001, 0.001 give A =
    ''' −0.008, B = 0, C = 8, D = 0, so getStrain returns 0.001·x.
    ''' </summary>
    Public Function getPlane(tripletstrain)
        Dim x1 As Double = strainmonitoredFibers(0).x, y1 As Double = strainmonitoredFibers(0).y, z1 = tripletstrain(0)
        Dim x2 As Double = strainmonitoredFibers(1).x, y2 As Double = strainmonitoredFibers(1).y, z2 = tripletstrain(1)
        Dim x3 As Double = strainmonitoredFibers(2).x, y3 As Double = strainmonitoredFibers(2).y, z3 = tripletstrain(2)
        Dim A = (y2 - y1) * (z3 - z1) - (y3 - y1) * (z2 - z1)
        Dim B = (z2 - z1) * (x3 - x1) - (z3 - z1) * (x2 - x1)
        Dim C = (x2 - x1) * (y3 - y1) - (x3 - x1) * (y2 - y1)
        Dim D = -(A * x1 + B * y1 + C * z1)
        Dim Plane = {A, B, C, D}
        Return Plane
    End Function

    ''' <summary>
    ''' A plane's lowest value over a rectangle is at a corner, so checking the four outer corners
    ''' gives the most compressive strain.
    ''' </summary>
    Public Function getMinStrain(Plane)
        Dim ztr = -(Plane(0) * Bx / 2 + Plane(1) * By / 2 + Plane(3)) / Plane(2)
        Dim zbr = -(Plane(0) * Bx / 2 + Plane(1) * -By / 2 + Plane(3)) / Plane(2)
        Dim ztl = -(Plane(0) * -Bx / 2 + Plane(1) * By / 2 + Plane(3)) / Plane(2)
        Dim zbl = -(Plane(0) * -Bx / 2 + Plane(1) * -By / 2 + Plane(3)) / Plane(2)
        Return Math.Min(Math.Min(ztl, zbl), Math.Min(ztr, zbr))
    End Function

    ''' <summary>
    ''' a and b are the strain gradients along x and y. The returned point lies along −(a, b), the
    ''' direction of falling strain, scaled by par, which is taken from b or from a depending on
    ''' whether that direction meets the y face or the x face first.
    ''' </summary>
    Public Function getMinStrainPoint(Plane)
        Dim a As Double = -Plane(0) / Plane(2)
        Dim b As Double = -Plane(1) / Plane(2)
        Dim par As Double
        If Math.Abs(b * (1 / a * Bx / 2)) > By / 2 Then
            par = 1 / Math.Abs(1 / b * By / 2)
        Else
            par = 1 / Math.Abs(1 / a * Bx / 2)
        End If
        Dim p(1) As Double
        p(0) = -a * par
        p(1) = -b * par
        Return New point2d(p(0), p(1))
    End Function
    ''' <summary>
    ''' Plots, for each recorded step, the lowest corner strain as series 0 and the highest bar
    ''' strain as series 1 against time, starting at dt and adding dt per line. It then adds flat
    ''' reference series 2 to 4 at the yield strain, −ec and −ecu from time 0 to the last time.
    ''' Series indices follow the order of the ChartDefine calls.
    ''' </summary>
    Public Sub chartTHperformance(Chart2, PerformanceLocation, url, analysisid, pierid, eleid, dt)
        Chart2.Series.Clear()
        ChartDefine(Chart2, "min strain Concrete", False, Drawing.Color.Red, True)
        ChartDefine(Chart2, "max strain Steel", False, Drawing.Color.Blue, True)
        Dim time = 0.0
        Dim sectionFile As String = url + "/AnalysisResults/eq" & analysisid & "Pier" & pierid & "EleId" & eleid & ".out"
        Using readerx As New StreamReader(sectionFile)
        Dim values As String()
        ' As in the other readers, the first line is skipped.
        values = readerx.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        While Not readerx.EndOfStream
            values = readerx.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            Dim tripletStrain = {values(0), values(1), values(2)}
            Dim Plane = getPlane(tripletStrain)
            Dim ecmin As Double = getMinStrain(Plane)
            Dim esmax As Double = -10000
            For i As Integer = 0 To RebarFibers.rebarlist.Count - 1
                esmax = Math.Max(esmax, getStrain(Plane, RebarFibers.rebarlist(i).x, RebarFibers.rebarlist(i).y))
            Next
            time = time + dt
            ChartaddLine(Chart2, 0, time, ecmin)
            ChartaddLine(Chart2, 1, time, esmax)
        End While
        End Using
        ChartDefine(Chart2, "Steel Yielding Strain", True, Drawing.Color.Blue, True)
        ChartaddLine(Chart2, 2, 0, reinforcementSteel.Fy / reinforcementSteel.Es)
        ChartaddLine(Chart2, 2, time, reinforcementSteel.Fy / reinforcementSteel.Es)
        ChartDefine(Chart2, "Crushing of Confined Concrete ec2", True, Drawing.Color.Red, True)
        ChartaddLine(Chart2, 3, 0, -confinedConcrete.ec)
        ChartaddLine(Chart2, 3, time, -confinedConcrete.ec)
        ChartDefine(Chart2, "rupture of tranverse reinforcement ecu", True, Drawing.Color.DarkRed, True)
        ChartaddLine(Chart2, 4, 0, -confinedConcrete.ecu)
        ChartaddLine(Chart2, 4, time, -confinedConcrete.ecu)
    End Sub

    ''' <summary>
    ''' Reads the file the same way as chartTHperformance but fills vlist(0..2) with time, minimum
    ''' concrete strain and maximum steel strain, and appends matching headers to namelist. Existing
    ''' entries are kept, so the new lists sit at indices 0 to 2 only when vlist starts empty.
    ''' </summary>
    Public Sub getChartSeries(Chart2, PerformanceLocation, url, analysisid, pierid, eleid, dt, ByRef vlist, ByRef namelist)
        namelist.add("time (sec)")
        namelist.add("min concrete strain ")
        namelist.add("max steel strain ")
        vlist.add(New List(Of Double))
        vlist.add(New List(Of Double))
        vlist.add(New List(Of Double))
        Dim time = 0.0
        Dim sectionFile As String = url + "/AnalysisResults/eq" & analysisid & "Pier" & pierid & "EleId" & eleid & ".out"
        Using readerx As New StreamReader(sectionFile)
        Dim values As String()
        values = readerx.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        While Not readerx.EndOfStream
            values = readerx.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            Dim tripletStrain = {values(0), values(1), values(2)}
            Dim Plane = getPlane(tripletStrain)
            Dim ecmin As Double = getMinStrain(Plane)
            Dim esmax As Double = -10000
            For i As Integer = 0 To RebarFibers.rebarlist.Count - 1
                esmax = Math.Max(esmax, getStrain(Plane, RebarFibers.rebarlist(i).x, RebarFibers.rebarlist(i).y))
            Next
            time = time + dt
            vlist(0).add(time)
            vlist(1).add(ecmin)
            vlist(2).add(esmax)
        End While
        End Using
    End Sub

    ''' <summary>
    ''' Draws the walls as filled rectangles, then the outer outline, the hollow in the background
    ''' color, and every bar as a circle of diameter DLong. scale fits the section into 90% of the
    ''' picture along its tighter direction.
    ''' </summary>
    Public Sub Draw2DSectionNoStrains(ByRef illustration As PictureBox, ByRef graphics As Drawing.Graphics)
        sectionGraphics.define(illustration, illustration.BackColor, False, 0)
        sectionGraphics.clearBackGround()
        Dim pen As Drawing.Pen
        Dim pen2 As Drawing.Pen
        pen = New Drawing.Pen(Brushes.Black, 0.1)
        pen2 = New Drawing.Pen(Brushes.DimGray, 1)
        Dim scale As Single
        scale = 0.9 * Math.Min(sectionGraphics.width / Bx, sectionGraphics.height / By)
        sectionGraphics.drawFillRectangularNB(pen, Brushes.LightGray, tx, By, scale, scale, -Bx / 2 + tx / 2, 0)
        sectionGraphics.drawFillRectangularNB(pen, Brushes.LightGray, tx, By, scale, scale, Bx / 2 - tx / 2, 0)
        sectionGraphics.drawFillRectangularNB(pen, Brushes.LightGray, Bx, ty, scale, scale, 0, -By / 2 + ty / 2)
        sectionGraphics.drawFillRectangularNB(pen, Brushes.LightGray, Bx, ty, scale, scale, 0, By / 2 - ty / 2)

        sectionGraphics.drawRectangular(pen, Brushes.White, Bx, By, scale, scale, 0, 0)

        sectionGraphics.drawRectangular(pen, illustration.BackColor, Bx - 2 * tx, By - 2 * ty, scale, scale, 0, 0)
        For i = 0 To RebarFibers.rebarlist.Count - 1
            sectionGraphics.drawFillCircle(pen, Brushes.DarkGray, DLong, scale, RebarFibers.rebarlist(i).x, RebarFibers.rebarlist(i).y, False)
        Next
        sectionGraphics.RenderInPicture(graphics)
    End Sub

    ''' <summary>
    ''' Draws the section for one strain state and returns text naming the worst state found (0
    ''' none, 1 yield, 2 crushing). Walls at or below −ec are shaded in full, or up to the point on
    ''' the edge where the strain crosses −ec, and bars at or above the yield strain are drawn red.
    ''' </summary>
    Public Function Draw2DSection(ByRef illustration As PictureBox, ByRef graphics As Drawing.Graphics, ByRef strain() As Double)
        Dim textExport As New DamageTextCapsule
        Dim damageState = 0
        textExport.maintext = "No Damage Indicated in the pier section at the current location."
        sectionGraphics.define(illustration, illustration.BackColor, False, 0)
        sectionGraphics.clearBackGround()
        Dim Plane = getPlane(strain)
        Dim pen As Drawing.Pen
        Dim pen2 As Drawing.Pen
        pen = New Drawing.Pen(Brushes.Black, 0.1)
        pen2 = New Drawing.Pen(Brushes.DimGray, 1)
        Dim scale As Single
        scale = 0.9 * Math.Min(sectionGraphics.width / Bx, sectionGraphics.height / By)
        sectionGraphics.drawFillRectangularNB(pen, Brushes.LightGray, tx, By, scale, scale, -Bx / 2 + tx / 2, 0)
        sectionGraphics.drawFillRectangularNB(pen, Brushes.LightGray, tx, By, scale, scale, Bx / 2 - tx / 2, 0)
        sectionGraphics.drawFillRectangularNB(pen, Brushes.LightGray, Bx, ty, scale, scale, 0, -By / 2 + ty / 2)
        sectionGraphics.drawFillRectangularNB(pen, Brushes.LightGray, Bx, ty, scale, scale, 0, By / 2 - ty / 2)

        Dim minStrain As Double = getMinStrain(Plane)
        Dim factor = 1.0
        ' Shading runs only when some corner is beyond −ec. Each wall then compares the strains at
        ' its two end corners.
        If minStrain < -factor * confinedConcrete.ec Then
            ' The corner names do not follow screen direction: ztl is the strain at (−Bx/2, −By/2)
            ' and zbr the strain at (+Bx/2, +By/2).
            Dim ztl = getStrain(Plane, -Bx / 2, -By / 2)
            Dim ztr = getStrain(Plane, Bx / 2, -By / 2)
            Dim zbr = getStrain(Plane, Bx / 2, By / 2)
            Dim zbl = getStrain(Plane, -Bx / 2, By / 2)
            Dim xtl As Double = -Bx / 2, ytl As Double = -By / 2
            Dim xtr As Double = Bx / 2, ytr As Double = -By / 2
            Dim xbr As Double = Bx / 2, ybr As Double = By / 2
            Dim xbl As Double = -Bx / 2, ybl As Double = By / 2
            damageState = Math.Max(damageState, 2)
            Dim minsp As point2d = getMinStrainPoint(Plane)
            Dim esmax As Double = getStrain(Plane, -minsp.x, -minsp.y)
            ' When both corners are crushed, the whole wall of width tx at x = −Bx/2 is shaded.
            If ztl <= -factor * confinedConcrete.ec And zbl <= -factor * confinedConcrete.ec Then
                'Draw a side
                Dim p(3) As pointLornetia
                p(0) = New pointLornetia(-Bx / 2, -By / 2, 0, 0)
                p(1) = New pointLornetia(-Bx / 2 + tx, -By / 2, 0, 0)
                p(2) = New pointLornetia(-Bx / 2 + tx, By / 2, 0, 0)
                p(3) = New pointLornetia(-Bx / 2, By / 2, 0, 0)
                sectionGraphics.drawFillPolygon(Pens.IndianRed, Brushes.IndianRed, p, scale, 0, 0)
            ElseIf ztl <= -factor * confinedConcrete.ec Then
                ' Solves the linear strain along the edge for the y where it equals −ec. With ytl
                ' −2, ybl 2, ztl −0.004, zbl 0 and ec 0.002 this gives 0, so the strip runs from
                ' −2 to 0.
                Dim paramt = ((-factor * confinedConcrete.ec) - ztl + (zbl - ztl) / (ybl - ytl) * ytl) / ((zbl - ztl) / (ybl - ytl))
                Dim p(3) As pointLornetia
                p(0) = New pointLornetia(-Bx / 2, ytl, 0, 0)
                p(1) = New pointLornetia(-Bx / 2 + tx, ytl, 0, 0)
                p(2) = New pointLornetia(-Bx / 2 + tx, paramt, 0, 0)
                p(3) = New pointLornetia(-Bx / 2, paramt, 0, 0)
                sectionGraphics.drawFillPolygon(Pens.IndianRed, Brushes.IndianRed, p, scale, 0, 0)
            ElseIf zbl <= -factor * confinedConcrete.ec Then
                Dim paramb = ((-factor * confinedConcrete.ec) - ztl + (zbl - ztl) / (ybl - ytl) * ytl) / ((zbl - ztl) / (ybl - ytl))
                Dim p(3) As pointLornetia
                p(0) = New pointLornetia(-Bx / 2, ybl, 0, 0)
                p(1) = New pointLornetia(-Bx / 2 + tx, ybl, 0, 0)
                p(2) = New pointLornetia(-Bx / 2 + tx, paramb, 0, 0)
                p(3) = New pointLornetia(-Bx / 2, paramb, 0, 0)
                sectionGraphics.drawFillPolygon(Pens.IndianRed, Brushes.IndianRed, p, scale, 0, 0)
            End If

            If ztr <= -factor * confinedConcrete.ec And zbr <= -factor * confinedConcrete.ec Then
                'Draw a side
                Dim p(3) As pointLornetia
                p(0) = New pointLornetia(Bx / 2, -By / 2, 0, 0)
                p(1) = New pointLornetia(Bx / 2 - tx, -By / 2, 0, 0)
                p(2) = New pointLornetia(Bx / 2 - tx, By / 2, 0, 0)
                p(3) = New pointLornetia(Bx / 2, By / 2, 0, 0)
                sectionGraphics.drawFillPolygon(Pens.IndianRed, Brushes.IndianRed, p, scale, 0, 0)
            ElseIf ztr <= -factor * confinedConcrete.ec Then
                Dim paramt = ((-factor * confinedConcrete.ec) - ztr + (zbr - ztr) / (ybr - ytr) * ytr) / ((zbr - ztr) / (ybr - ytr))
                Dim p(3) As pointLornetia
                p(0) = New pointLornetia(Bx / 2, ytr, 0, 0)
                p(1) = New pointLornetia(Bx / 2 - tx, ytr, 0, 0)
                p(2) = New pointLornetia(Bx / 2 - tx, paramt, 0, 0)
                p(3) = New pointLornetia(Bx / 2, paramt, 0, 0)
                sectionGraphics.drawFillPolygon(Pens.IndianRed, Brushes.IndianRed, p, scale, 0, 0)
            ElseIf zbr <= -factor * confinedConcrete.ec Then
                Dim paramb = ((-factor * confinedConcrete.ec) - ztr + (zbr - ztr) / (ybr - ytr) * ytr) / ((zbr - ztr) / (ybr - ytr))
                Dim p(3) As pointLornetia
                p(0) = New pointLornetia(Bx / 2, ybr, 0, 0)
                p(1) = New pointLornetia(Bx / 2 - tx, ybr, 0, 0)
                p(2) = New pointLornetia(Bx / 2 - tx, paramb, 0, 0)
                p(3) = New pointLornetia(Bx / 2, paramb, 0, 0)
                sectionGraphics.drawFillPolygon(Pens.IndianRed, Brushes.IndianRed, p, scale, 0, 0)
            End If

            ' The walls at y = −By/2 and y = +By/2 are handled the same way, but the interpolation
            ' runs along x.
            If ztl <= -factor * confinedConcrete.ec And ztr <= -factor * confinedConcrete.ec Then
                'Draw a Top
                Dim p(3) As pointLornetia
                p(0) = New pointLornetia(xtl, ytl, 0, 0)
                p(1) = New pointLornetia(xtl, ytl + ty, 0, 0)
                p(2) = New pointLornetia(xtr, ytr + ty, 0, 0)
                p(3) = New pointLornetia(xtr, ytr, 0, 0)
                sectionGraphics.drawFillPolygon(Pens.IndianRed, Brushes.IndianRed, p, scale, 0, 0)
            ElseIf ztl <= -factor * confinedConcrete.ec Then
                ' Here the crossing is an x value on the edge between the (−,−) and (+,−) corners.
                Dim paramt = ((-factor * confinedConcrete.ec) - ztl + (ztr - ztl) / (xtr - xtl) * xtl) / ((ztr - ztl) / (xtr - xtl))
                Dim p(3) As pointLornetia
                p(0) = New pointLornetia(xtl, ytl, 0, 0)
                p(1) = New pointLornetia(xtl, ytl + ty, 0, 0)
                p(2) = New pointLornetia(paramt, ytr + ty, 0, 0)
                p(3) = New pointLornetia(paramt, ytr, 0, 0)
                sectionGraphics.drawFillPolygon(Pens.IndianRed, Brushes.IndianRed, p, scale, 0, 0)
            ElseIf ztr <= -factor * confinedConcrete.ec Then
                Dim paramt = ((-factor * confinedConcrete.ec) - ztl + (ztr - ztl) / (xtr - xtl) * xtl) / ((ztr - ztl) / (xtr - xtl))
                Dim p(3) As pointLornetia
                p(0) = New pointLornetia(paramt, ytl, 0, 0)
                p(1) = New pointLornetia(paramt, ytl + ty, 0, 0)
                p(2) = New pointLornetia(xtr, ytr + ty, 0, 0)
                p(3) = New pointLornetia(xtr, ytr, 0, 0)
                sectionGraphics.drawFillPolygon(Pens.IndianRed, Brushes.IndianRed, p, scale, 0, 0)
            End If

            If zbr <= -factor * confinedConcrete.ec And zbl <= -factor * confinedConcrete.ec Then
                'Draw a bottom
                Dim p(3) As pointLornetia
                p(0) = New pointLornetia(xbr, ybr, 0, 0)
                p(1) = New pointLornetia(xbr, ybr - ty, 0, 0)
                p(2) = New pointLornetia(xbl, ybl - ty, 0, 0)
                p(3) = New pointLornetia(xbl, ybl, 0, 0)
                sectionGraphics.drawFillPolygon(Pens.IndianRed, Brushes.IndianRed, p, scale, 0, 0)
            ElseIf zbr <= -factor * confinedConcrete.ec Then
                Dim paramt = ((-factor * confinedConcrete.ec) - zbr + (zbl - zbr) / (xbl - xbr) * xbr) / ((zbl - zbr) / (xbl - xbr))
                Dim p(3) As pointLornetia
                p(0) = New pointLornetia(xbr, ybr, 0, 0)
                p(1) = New pointLornetia(xbr, ybr - ty, 0, 0)
                p(2) = New pointLornetia(paramt, ybl - ty, 0, 0)
                p(3) = New pointLornetia(paramt, ybl, 0, 0)
                sectionGraphics.drawFillPolygon(Pens.IndianRed, Brushes.IndianRed, p, scale, 0, 0)
            ElseIf zbl <= -factor * confinedConcrete.ec Then
                Dim paramt = ((-factor * confinedConcrete.ec) - zbr + (zbl - zbr) / (xbl - xbr) * xbr) / ((zbl - zbr) / (xbl - xbr))
                Dim p(3) As pointLornetia
                p(0) = New pointLornetia(paramt, ybr, 0, 0)
                p(1) = New pointLornetia(paramt, ybr - ty, 0, 0)
                p(2) = New pointLornetia(xbl, ybl - ty, 0, 0)
                p(3) = New pointLornetia(xbl, ybl, 0, 0)
                sectionGraphics.drawFillPolygon(Pens.IndianRed, Brushes.IndianRed, p, scale, 0, 0)
            End If
        End If
        ' The outlines are drawn after the shading so the wall borders stay visible on top.
        sectionGraphics.drawRectangular(pen, Brushes.LightGray, Bx, By, scale, scale, 0, 0)
        sectionGraphics.drawRectangular(pen, Brushes.LightGray, Bx - 2 * tx, By - 2 * ty, scale, scale, 0, 0)

        For i = 0 To RebarFibers.rebarlist.Count - 1

            ' A bar at or above Fy/Es counts as yielded. damageState only rises through Math.Max,
            ' so crushing (2) outranks yielding (1).
            If getStrain(Plane, RebarFibers.rebarlist(i).x, RebarFibers.rebarlist(i).y) >= reinforcementSteel.Fy / reinforcementSteel.Es Then
                sectionGraphics.drawFillCircle(pen, Brushes.Red, DLong, scale, RebarFibers.rebarlist(i).x, RebarFibers.rebarlist(i).y, True)
                damageState = Math.Max(damageState, 1)
            Else
                sectionGraphics.drawFillCircle(pen, Brushes.DarkGray, DLong, scale, RebarFibers.rebarlist(i).x, RebarFibers.rebarlist(i).y, True)
            End If

        Next
        sectionGraphics.RenderInPicture(graphics)
        If damageState = 0 Then
            textExport.maintext = "No Damage Indicated in the pier section at the current location."
        ElseIf damageState = 1 Then
            textExport.maintext = "Serviceability(LS1): Yielding of longitudinal reinforcement steel."
        ElseIf damageState = 2 Then
            textExport.maintext = "Damage Control(LS2): Crushing of Confined Concrete at the indicated region."
        End If
        Return textExport
    End Function

    ''' <summary>
    ''' Packs one cross-section of the 3D model at (xc, yc, zc), rotated by the three angles, with
    ''' its indices offset by vertexId. When connectWithPrevious is set, the side and wire-side
    ''' indices join it to the 12 vertices just before vertexId, which must belong to the previous
    ''' section.
    ''' </summary>
    Public Function DrawSection(xc, yc, zc, vertexId, connectWithPrevious, thetax, thetay, thetaz, Optional color = 0)
        Dim storage As New SectionGraphicsStorageLORNETIA
        storage.Sectionvertices = SectionVertices(xc, yc, zc, thetax, thetay, thetaz)
        storage.Sectionindices = SectionIndices(vertexId)
        storage.Sectioncolors = SectionColors(color)
        storage.Wireindices = WireIndices(vertexId)
        storage.Wirecolors = WireColors()
        If connectWithPrevious Then
            storage.SideIndices = SideIndices(vertexId)
            storage.WireSideIndices = WireSideIndices(vertexId)
        End If
        storage.renderingstyle = 0
        Return storage
    End Function

    Public Function SectionVertices(xc, yc, zc, Optional thetax = 0, Optional thetay = 0, Optional thetaz = 0)
        ' Twelve vertices in this order: 0 and 1 are the outer corners at x = −Bx/2; 2 to 5 lie on
        ' x = −Bx/2 + tx at y = −By/2, −By/2 + ty, By/2 − ty and By/2; 6 to 9 are the same four at
        ' x = Bx/2 − tx; 10 and 11 are the outer corners at x = Bx/2.
        Dim Coordinates As Single() = {xc - Bx / 2, yc - By / 2, zc, xc - Bx / 2, yc + By / 2, zc, xc - Bx / 2 + tx, yc - By / 2, zc, xc - Bx / 2 + tx, yc - By / 2 + ty, zc, xc - Bx / 2 + tx, yc + By / 2 - ty, zc, xc - Bx / 2 + tx, yc + By / 2, zc, xc + Bx / 2 - tx, yc - By / 2, zc, xc + Bx / 2 - tx, yc - By / 2 + ty, zc, xc + Bx / 2 - tx, yc + By / 2 - ty, zc, xc + Bx / 2 - tx, yc + By / 2, zc, xc + Bx / 2, yc - By / 2, zc, xc + Bx / 2, yc + By / 2, zc}
        Dim numvertices As Double = Coordinates.Count / 3
        Dim vertexcounter As Double = 1
        While vertexcounter <= numvertices
            Call rotatePointLORNETIA(Coordinates(CInt(3 * (vertexcounter - 1))), Coordinates(CInt(3 * (vertexcounter - 1) + 1)), Coordinates(CInt(3 * (vertexcounter - 1) + 2)), xc, yc, zc, thetax, thetay, thetaz)
            vertexcounter += 1
        End While
        Return Coordinates
    End Function

    Public Function SectionIndices(vertexId)
        ' Four quads: the x = −Bx/2 wall (0,1,5,2), the x = +Bx/2 wall (6,9,11,10), the strip
        ' between them at y = −By/2 (2,3,7,6), and the strip at y = +By/2 (4,5,9,8). The values
        ' are cast to Short, so a vertexId + 11 above 32767 overflows.
        Return New Short() {vertexId + 0, vertexId + 1, vertexId + 5, vertexId + 2, vertexId + 6, vertexId + 9, vertexId + 11, vertexId + 10, vertexId + 2, vertexId + 3, vertexId + 7, vertexId + 6, vertexId + 4, vertexId + 5, vertexId + 9, vertexId + 8}
    End Function

    ''' <summary>
    ''' Returns twelve RGB triples. Color 0 gives grays fading from 0.875 at the first vertex to 0.6
    ''' at the last, and any other value gives reds from the cosine term with green and blue at
    ''' zero.
    ''' </summary>
    Public Function SectionColors(color)
        Dim Coordinates(35) As Single
        Dim iter = 1
        If color = 0 Then
            While iter <= 12
                Coordinates(3 * iter - 3) = 0.9 - iter / 12 * 0.3
                Coordinates(3 * iter - 2) = 0.9 - iter / 12 * 0.3
                Coordinates(3 * iter - 1) = 0.9 - iter / 12 * 0.3
                iter += 1
            End While
        Else
            While iter <= 12
                Coordinates(3 * iter - 3) = 0.7 - Math.Cos(iter * 2 * Math.PI / 33) * 0.05
                Coordinates(3 * iter - 2) = 0
                Coordinates(3 * iter - 1) = 0
                iter += 1
            End While
        End If

        Return Coordinates
    End Function

    ''' <summary>
    ''' Six quads that link vertex i to vertex i − 12 of the previous section: the four outer faces
    ''' (0–1, 0–10, 1–11, 10–11) and the inner faces 3–4 and 7–8.
    ''' </summary>
    Public Function SideIndices(vertexId)
        Dim length = 12
        Return New Short() {vertexId, vertexId + 1, vertexId + 1 - length, vertexId - length, vertexId, vertexId + 10, vertexId + 10 - length, vertexId - length, vertexId + 1, vertexId + 11, vertexId + 11 - length, vertexId + 1 - length, vertexId + 10, vertexId + 11, vertexId + 11 - length, vertexId + 10 - length, vertexId + 3, vertexId + 4, vertexId + 4 - length, vertexId + 3 - length, vertexId + 7, vertexId + 8, vertexId + 8 - length, vertexId + 7 - length}
    End Function

    ''' <summary>
    ''' Eight line segments forming the outer rectangle through 0, 1, 11, 10 and the hollow's
    ''' rectangle through 3, 4, 8, 7.
    ''' </summary>
    Public Function WireIndices(vertexId)
        Return New Short() {vertexId + 0, vertexId + 1, vertexId + 0, vertexId + 10, vertexId + 1, vertexId + 11, vertexId + 10, vertexId + 11, vertexId + 3, vertexId + 4, vertexId + 3, vertexId + 7, vertexId + 4, vertexId + 8, vertexId + 7, vertexId + 8}
    End Function

    ''' <summary>
    ''' All twelve wire vertex colors are black.
    ''' </summary>
    Public Function WireColors()
        Dim Coordinates(35) As Single
        Dim iter = 1
        While iter <= 12
            Coordinates(3 * iter - 3) = 0
            Coordinates(3 * iter - 2) = 0
            Coordinates(3 * iter - 1) = 0
            iter += 1
        End While
        Return Coordinates
    End Function
    ''' <summary>
    ''' Eight segments, each joining an outline vertex to the same vertex 12 places back in the
    ''' previous section.
    ''' </summary>
    Public Function WireSideIndices(vertexId)
        Dim length = 12
        Return New Short() {vertexId, vertexId - length, vertexId + 1, vertexId + 1 - length, vertexId + 10, vertexId + 10 - length, vertexId + 11, vertexId + 11 - length, vertexId + 3, vertexId + 3 - length, vertexId + 4, vertexId + 4 - length, vertexId + 7, vertexId + 7 - length, vertexId + 8, vertexId + 8 - length}
    End Function
    '******************Next Statements are used in Opensees Section Optimization***************************
    Public Function limistate(limitId)
        ' Returns the strain limit for limitId: 0 gives the steel yield strain Fy/Es, 1 the
        ' confined ec, and 2 the confined ecu. Any other id leaves result as Nothing.
        Dim result
        Dim factor = 1
        If limitId = 0 Then
            result = reinforcementSteel.Fy / reinforcementSteel.Es
        ElseIf limitId = 1 Then
            result = factor * confinedConcrete.ec
        ElseIf limitId = 2 Then
            result = factor * confinedConcrete.ecu
        End If
        Return result
    End Function

    ''' <summary>
    ''' Runs the section analysis for every mesh pair from 2 to 20 in both directions, which is 361
    ''' OpenSees runs, and writes the pair and its three results on one line of results.txt through
    ''' file number 2.
    ''' </summary>
    Public Function getGridValues(url)
        FileOpen(2, url & "/results.txt", OpenMode.Output)
        Dim Outcome As New List(Of Object)
        For Nt = 2 To 20
            For Nh = 2 To 20
                Dim Accuracy = SECOPTgetAccuracy(url, Nt, Nh)
                PrintLine(2, Nt & " " & Nh & " " & Accuracy(0) & " " & Accuracy(1) & " " & Accuracy(2))
            Next
        Next

        FileClose(2)
        Return Outcome
    End Function

    ''' <summary>
    ''' Searches for a coarse mesh whose three results are within a summed relative difference of
    ''' 0.02 of a 30 by 20 reference run. Dv holds open entries {f, Nt}, with Nh fixed at 2, or {f,
    ''' Nt, Nh}. Each pass expands the entry with the lowest f and returns {Nt, Nh, passes} as soon
    ''' as a run meets the target, which is the loop's only exit.
    ''' </summary>
    Public Function AstarSearch(url)
        Dim Nt = 2
        Dim Nh = 2
        Dim maxPrecission = 0.02
        Dim maxAccuracy = SECOPTgetAccuracy(url, 30, 20)
        Dim Dv = New List(Of Object)
        Dv.add({Nt * Nh, Nt})
        Dim count = 1
        While True
            Dim MinF = 10000.0
            Dim minindex As Integer
            For i = 0 To Dv.Count - 1
                If Dv(i)(0) < MinF Then
                    minindex = i
                    MinF = Dv(i)(0)
                End If
            Next
            ' For a two-element entry, (Nt, 2) is tested. On failure, a branch {2·Nt + cost, Nt,
            ' 2} is added and this entry moves to Nt + 1 with f = 2·(Nt + 1). For example, the
            ' start {4, 2} failing with cost 0.1 leaves {6, 3} and {4.1, 2, 2}, and the branch is
            ' expanded next.
            If Dv(minindex).getupperbound(0) = 1 Then
                Dim cost As Double = ObjectiveFunction(url, Dv(minindex)(1), Nh, maxAccuracy)
                If cost <= maxPrecission Then
                    Return {Dv(minindex)(1), Nh, count}
                Else
                    Dv.add({Dv(minindex)(1) * Nh + cost, Dv(minindex)(1), Nh})
                    Dv(minindex)(1) += 1
                    Dv(minindex)(0) = Dv(minindex)(1) * Nh
                End If
            Else
                ' For a three-element entry, one more Nh division is tested. On failure the entry
                ' stays in Dv with Nh raised by one and f = Nh·Nt + cost.
                Dim cost As Double = ObjectiveFunction(url, Dv(minindex)(1), Dv(minindex)(2) + 1, maxAccuracy)
                If cost <= maxPrecission Then
                    Return {Dv(minindex)(1), Dv(minindex)(2) + 1, count}
                Else
                    Dv(minindex)(2) += 1
                    Dv(minindex)(0) = Dv(minindex)(2) * Dv(minindex)(1) + cost
                End If
            End If
            count += 1
        End While


    End Function

    ''' <summary>
    ''' Sums the absolute relative differences of the three results from the reference values. For
    ''' example, target {100, 200, 300} against {98, 204, 300} gives 0.02 + 0.02 + 0 = 0.04. A zero
    ''' reference value divides by zero.
    ''' </summary>
    Public Function ObjectiveFunction(url, Nh, Nt, tarVal)
        Dim resultVal = SECOPTgetAccuracy(url, Nh, Nt)
        Return Math.Abs((tarVal(0) - resultVal(0)) / tarVal(0)) + Math.Abs((tarVal(1) - resultVal(1)) / tarVal(1)) + Math.Abs((tarVal(2) - resultVal(2)) / tarVal(2))
    End Function

    ''' <summary>
    ''' Writes sectionOpt.tcl through file number 1 (a 3D model header with 6 degrees of freedom,
    ''' the section from GenerateSection starting at ids 1, and the optimisation commands), runs
    ''' OpenSees on it, and returns the three values it produces. File number 1 must not be open
    ''' elsewhere at that moment, because FileOpen fails on a number already in use.
    ''' </summary>
    Public Function SECOPTgetAccuracy(url, Nh, Nt)
        'CREATE TCL
        FileOpen(1, url & "\sectionOpt.tcl", OpenMode.Output)
        PrintLine(1, "model BasicBuilder -ndm 3 -ndf 6")
        Dim sId = 1, matId = 1, mesh As Integer = Nt, meshB As Integer = Nh
        ' GenerateSection takes mesh and meshB by reference, and their values are copied back into
        ' Nt and Nh after the call.
        GenerateSection(sId, matId, mesh, meshB)
        Nh = meshB
        Nt = mesh
        SECOPTcreateTcl(Nt, Nh)
        FileClose(1)
        'Run The TCL file
        RunOpenSees(url, "sectionOpt.tcl")
        Return SECOPTgetvalue(url)
    End Function

    Public Sub SECOPTcreateTcl(Nt, Nh)
        ' The values passed to WriteOptimizeTCL are fixed here.
        Dim nd = -10000, ndc = 1000, nds = 1000
        WriteOptimizeTCL(nd, ndc, nds)
    End Sub

    ''' <summary>
    ''' Reads only the first line of SectionOptim.out and returns fields 1 to 3 as strings, leaving
    ''' field 0 out. A line with fewer than four fields fails on the index.
    ''' </summary>
    Public Function SECOPTgetvalue(url)
        Dim pathControl As String = url + "/SectionOptim.out"
        Dim valueReader As New StreamReader(pathControl)
        Dim values As String()
        values = valueReader.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        valueReader.Close()
        Return {values(1), values(2), values(3)}
    End Function
End Class
