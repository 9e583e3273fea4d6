''' <summary>
''' Describes a fiber cross-section as text. The section holds single fibers, rectangular and
''' circular patches, and straight and circular layers. Each part keeps its geometry and a uniaxial
''' material id as given, with no checks or conversions, and writes them as one space-separated line
''' through its record method. FEfibersection owns one list per part type. Its record writes a
''' header line, then every part grouped by type in a fixed order, then a closing brace, all to the
''' writer it is given.
''' </summary>
Public Class FEfiber
    Public A As Double
    Public UniMatId As Integer
    Public y As Double
    Public z As Double
    ''' <summary>
    ''' Arguments come in the order y, z, material id, area, but the output line puts the material
    ''' id first.
    ''' </summary>
    Sub New(ByRef y As Double, ByRef z As Double, ByRef UniaxialMatId As Integer, ByRef A As Double)
        Me.z = z
        Me.y = y
        Me.A = A

        UniMatId = UniaxialMatId

    End Sub

    Public Sub record(ByRef outputfile As IO.StreamWriter)

        ' The output line is "Fiber matId y z A"; for example, y=0.1, z=-0.2, material 3 and A=0.5
        ' give "Fiber 3 0.1 -0.2 0.5".
        outputfile.WriteLine("Fiber" & " " & UniMatId & " " & y & " " & z & " " & A)


    End Sub


End Class

Public Class FERectfiberPatch

    Public unimatid As Integer

    Public ys As Double
    Public zs As Double
    Public yf As Double
    Public zf As Double

    Public Ny As Integer
    Public Nz As Integer


    ''' <summary>
    ''' ys, zs and yf, zf are the two corner coordinates; Ny and Nz are the subdivision counts
    ''' written along y and z.
    ''' </summary>
    Sub New(ByRef ys As Double, ByRef zs As Double, ByRef yf As Double, ByRef zf As Double, ByRef UniaxialMatId As Integer, ByRef Ny As Integer, ByRef Nz As Integer)
        Me.ys = ys
        Me.zs = zs
        Me.yf = yf
        Me.zf = zf
        Me.Ny = Ny
        Me.Nz = Nz

        unimatid = UniaxialMatId

    End Sub


    Public Sub record(ByRef outputfile As IO.StreamWriter)

        outputfile.WriteLine("FiberRecPatch" & " " & unimatid & " " & ys & " " & zs & " " & yf & " " & zf & " " & Ny & " " & Nz)


    End Sub


End Class

Public Class FECirFiberPatch
    Public unimatid As Integer

    Public yc As Double
    Public zc As Double
    Public Ri As Double
    Public Rf As Double
    Public ThetaI As Double
    Public ThetaF As Double

    Public Nr As Integer
    Public Ntheta As Integer

    Sub New(ByRef yc As Double, ByRef zc As Double, ByRef Ri As Double, ByRef Rf As Double, ByRef thetai As Double, ByRef thetaf As Double, ByRef UniaxialMatId As Integer, ByRef Nr As Integer, ByRef Ntheta As Integer)
        Me.yc = yc
        Me.zc = zc
        Me.Ri = Ri
        Me.Rf = Rf
        Me.ThetaI = thetai
        Me.ThetaF = thetaf

        Me.Nr = Nr
        Me.Ntheta = Ntheta

        unimatid = UniaxialMatId
    End Sub


    Public Sub record(ByRef outputfile As IO.StreamWriter)

        ' Angles and radii are written exactly as stored, so any unit or range rule belongs to
        ' whatever reads this line.
        outputfile.WriteLine("FiberCirPatch" & " " & unimatid & " " & yc & " " & zc & " " & Ri & " " & Rf & " " & ThetaI & " " & ThetaF & " " & Nr & " " & Ntheta)


    End Sub

End Class

Public Class FEfiberStraightLayer
    Public unimatid As Integer

    Public ys As Double
    Public zs As Double
    Public yf As Double
    Public zf As Double

    Public N As Integer
    Public A As Double


    ''' <summary>
    ''' The constructor takes N before A, but record writes A before N, so check the argument order
    ''' when adding a layer.
    ''' </summary>
    Sub New(ByRef UniaxialMatId As Integer, ByRef N As Integer, ByRef A As Double, ByRef ys As Double, ByRef zs As Double, ByRef yf As Double, ByRef zf As Double)
        Me.ys = ys
        Me.zs = zs
        Me.yf = yf
        Me.zf = zf
        Me.N = N
        Me.A = A

        unimatid = UniaxialMatId

    End Sub


    Public Sub record(ByRef outputfile As IO.StreamWriter)

        ' The line ends with area then count: "FiberStraightLayer matId ys zs yf zf A N".
        outputfile.WriteLine("FiberStraightLayer" & " " & unimatid & " " & ys & " " & zs & " " & yf & " " & zf & " " & A & " " & N)


    End Sub

End Class

Public Class FEfiberCircLayer
    Public unimatid As Integer

    Public yc As Double
    Public zc As Double
    Public R As Double
    Public thetaI As Double
    Public thetaF As Double
    Public N As Integer
    Public A As Double

    Sub New(ByRef UniaxialMatId As Integer, ByRef N As Integer, ByRef A As Double, ByRef yc As Double, ByRef zc As Double, ByRef R As Double, ByRef thetaI As Double, ByRef thetaF As Double)
        Me.yc = yc
        Me.zc = zc
        Me.R = R
        Me.thetaI = thetaI
        Me.thetaF = thetaF
        Me.N = N
        Me.A = A
        unimatid = UniaxialMatId
    End Sub

    Public Sub record(ByRef outputfile As IO.StreamWriter)

        ' This follows the same A-then-N order as the straight layer, after the centre, radius and
        ' the two angles.
        outputfile.WriteLine("FiberCircLayer" & " " & unimatid & " " & yc & " " & zc & " " & R & " " & thetaI & " " & thetaF & " " & A & " " & N)

    End Sub


End Class

Public Class FEfibersection
    ''' <summary>
    ''' The constructor does not set id, so it stays 0 unless it is assigned before record.
    ''' </summary>
    Public id As Integer

    Public Fibers As List(Of FEfiber)
    Public FiberRectPatches As List(Of FERectfiberPatch)
    Public FiberCircPatches As List(Of FECirFiberPatch)
    Public FiberSraightLayers As List(Of FEfiberStraightLayer)
    Public FiberCircLayers As List(Of FEfiberCircLayer)

    Public GJ As Double

    ''' <summary>
    ''' Every list starts empty, so a section with no parts still writes a valid header line
    ''' followed by "}".
    ''' </summary>
    Sub New(ByRef GJ As Double)
        Fibers = New List(Of FEfiber)

        FiberRectPatches = New List(Of FERectfiberPatch)
        FiberCircPatches = New List(Of FECirFiberPatch)
        FiberSraightLayers = New List(Of FEfiberStraightLayer)
        FiberCircLayers = New List(Of FEfiberCircLayer)
        Me.GJ = GJ

    End Sub
    Public Sub record(ByRef outputfile As IO.StreamWriter)

        ' Doubles are turned into text by string concatenation, which uses the current culture's
        ' number format.
        outputfile.WriteLine("FiberSection" & " " & id & " " & GJ & " " & "{")

        ' The groups are always written as fibers, rectangular patches, circular patches, straight
        ' layers, then circular layers; within each group, parts keep their insertion order.
        For i = 0 To Fibers.Count - 1
            Fibers(i).record(outputfile)
        Next

        For i = 0 To FiberRectPatches.Count - 1
            FiberRectPatches(i).record(outputfile)
        Next
        For i = 0 To FiberCircPatches.Count - 1
            FiberCircPatches(i).record(outputfile)
        Next
        For i = 0 To FiberSraightLayers.Count - 1
            FiberSraightLayers(i).record(outputfile)
        Next
        For i = 0 To FiberCircLayers.Count - 1
            FiberCircLayers(i).record(outputfile)
        Next

        ' The closing brace pairs with the "{" written at the end of the header line.
        outputfile.WriteLine("}")

    End Sub

End Class
