''' <summary>
''' Collects one fibre cross-section as lists of one-based Single arrays, where slot 0 is left
''' unused. The lists hold straight layers, circular layers, rectangular patches, circular patches
''' and single fibres, and a torsional stiffness GJ is summed alongside them. InputPipe, InputHS and
''' InputIbeam split a standard profile into patches and add to GJ. Stored entries leave by two
''' routes: PrintSection writes them as a text block to file number 1, and GetFiberSectionDeepFEM
''' copies them into an FEfibersection, mapping material tags through a dictionary.
''' </summary>
Public Class InelasticSection
    Inherits Section
    Friend sectionid As Integer
    Dim StrLayers As New ArrayList
    Dim CirLayers As New ArrayList
    Dim SqPatchs As New ArrayList
    Dim CirPatchs As New ArrayList
    Dim Fibers As New ArrayList
    Friend GJ As Single = 0

    ''' <summary>Empties the layers, patches and fibres before a section is generated again; GJ is kept.</summary>
    Public Sub clearSection()
        StrLayers.Clear() : CirLayers.Clear() : SqPatchs.Clear() : CirPatchs.Clear() : Fibers.Clear()
    End Sub

    ''' <summary>
    ''' File number 1 must already be open. The header uses the GJ argument, not the GJ field, and
    ''' the groups are written in a fixed order: straight layers, circular layers, rectangular
    ''' patches, circular patches, then fibres.
    ''' </summary>
    Public Sub PrintSection(ByVal sectionIdValue As Integer, ByVal GJ As System.Double)
        sectionid = sectionIdValue
        PrintLine(1, " section Fiber " & sectionIdValue & " -GJ " & GJ & " { ")
        For i = 1 To StrLayers.Count
            PrintLine(1, OutputStraightLayer(i))
        Next
        For i = 1 To CirLayers.Count
            PrintLine(1, OutputCirLayer(i))
        Next
        For i = 1 To SqPatchs.Count
            PrintLine(1, OutputSqPath(i))
        Next
        For i = 1 To CirPatchs.Count
            PrintLine(1, OutputCirPath(i))
        Next
        For i = 1 To Fibers.Count
            PrintLine(1, OutputFiber(i))
        Next
        PrintLine(1, "}")
    End Sub

    ''' <summary>
    ''' Values go into slots 1 to 7 so that OutputStraightLayer and GetFiberSectionDeepFEM can read
    ''' them back by the same one-based positions.
    ''' </summary>
    Public Sub InputstraightLayer(ByVal matTag As Single, ByVal NumFiber As Single, ByVal AreaFiber As Single, ByVal yo As Single, ByVal zo As Single, ByVal y1 As Single, ByVal z1 As Single)
        Dim temp(7) As Single
        temp(1) = matTag
        temp(2) = NumFiber
        temp(3) = AreaFiber
        temp(4) = yo
        temp(5) = zo
        temp(6) = y1
        temp(7) = z1
        StrLayers.Add(temp)
    End Sub

    ''' <summary>
    ''' i is one-based, hence i - 1 for the ArrayList; every value is followed by a space, so the
    ''' line ends with one.
    ''' </summary>
    Public Function OutputStraightLayer(ByVal i As Single)
        Dim tem As String = "layer straight "
        For j = 1 To 7
            tem += StrLayers(i - 1)(j) & " "
        Next
        Return tem
    End Function

    Public Sub InputCirLayer(ByVal matTag, ByVal NumFiber, ByVal AreaFiber, ByVal yc, ByVal zc, ByVal radius, ByVal startAng, ByVal endAng)
        Dim temp(8) As Single
        temp(1) = matTag
        temp(2) = NumFiber
        temp(3) = AreaFiber
        temp(4) = yc
        temp(5) = zc
        temp(6) = radius
        CirLayers.Add(temp)
    End Sub

    ''' <summary>
    ''' Only slots 1 to 6 are printed, so the line carries no arc angles.
    ''' </summary>
    Public Function OutputCirLayer(ByVal i As Single)
        Dim tem As String = "layer circ "
        For j = 1 To 6
            tem += CirLayers(i - 1)(j) & " "
        Next
        Return tem
    End Function

    Public Sub InputSqPatch(ByVal matTag, ByVal numSubY, ByVal numSubZ, ByVal yo, ByVal zo, ByVal y1, ByVal z1)
        Dim temp(7) As Single
        temp(1) = matTag
        temp(2) = numSubY
        temp(3) = numSubZ
        temp(4) = yo
        temp(5) = zo
        temp(6) = y1
        temp(7) = z1
        SqPatchs.Add(temp)
    End Sub

    Public Function OutputSqPath(ByVal i)
        Dim tem As String = "patch rect  "
        For j = 1 To 7
            tem += SqPatchs(i - 1)(j) & " "
        Next
        Return tem
    End Function

    Public Sub InputCirPatch(ByVal matTag, ByVal numSubCir, ByVal numSubRad, ByVal yc, ByVal zc, ByVal intRad, ByVal extRad)
        Dim temp(9) As Single
        temp(1) = matTag
        temp(2) = numSubCir
        temp(3) = numSubRad
        temp(4) = yc
        temp(5) = zc
        temp(6) = intRad
        temp(7) = extRad
        ' The arc is fixed at 0 to 360 degrees, so every circular patch is a full ring, and
        ' OutputCirPath prints these two slots as well.
        temp(8) = 0
        temp(9) = 360
        CirPatchs.Add(temp)
    End Sub

    Public Function OutputCirPath(ByVal i)
        Dim tem As String = "patch circ  "
        For j = 1 To 9
            tem += CirPatchs(i - 1)(j) & " "
        Next
        Return tem
    End Function


    Public Sub InputFiber(ByVal y As Single, ByVal z As Single, ByVal Area As Single, ByVal matTag As Single)
        Dim temp(4) As Single
        temp(1) = y
        temp(2) = z
        temp(3) = Area
        temp(4) = matTag
        Fibers.Add(temp)
    End Sub

    Public Function OutputFiber(ByVal i As Single)
        Dim tem As String = "fiber "
        For j = 1 To 4
            tem += Fibers(i - 1)(j) & " "
        Next
        Return tem
    End Function

    Public Overrides Sub InputPipe(ByVal mattag, ByVal Dpipe, ByVal tpipe, ByVal Es)
        ' Uses twenty by ten subdivisions centred at the origin; for Dpipe 10 and tpipe 1 the ring
        ' runs from radius 4 to 5.
        InputCirPatch(mattag, 20, 10, 0, 0, (Dpipe - 2 * tpipe) / 2, Dpipe / 2)

        ' With Dpipe 10 and tpipe 1 the bracket is π(10000 − 4096)/64 ≈ 289.8; it is scaled by Es
        ' / 1.6 and added to any GJ already held.
        GJ += Es / 1.6 * (Math.PI * Dpipe ^ 4 / 64 - Math.PI * (Dpipe - 2 * tpipe) ^ 4 / 64)

    End Sub
    Public Overrides Sub InputHS(ByVal mattag, ByVal B, ByVal H, ByVal t, ByVal Es)
        ' Top and bottom strips span the full width, and the side strips fill only the height
        ' between them, so no area is counted twice. For B 10 and t 1 the strips lie at z 4 to 5
        ' and −5 to −4, and the sides at y −5 to −4 and 4 to 5 over z −4 to 4.
        InputSqPatch(mattag, 20, 10, -B / 2, B / 2 - t, B / 2, B / 2)
        InputSqPatch(mattag, 20, 10, -B / 2, -B / 2, B / 2, -B / 2 + t)
        InputSqPatch(mattag, 10, 20, -B / 2, -B / 2 + t, -B / 2 + t, B / 2 - t)
        InputSqPatch(mattag, 10, 20, B / 2 - t, -B / 2 + t, B / 2, B / 2 - t)

        ' For B 10 and t 1 this adds 729 × Es / 1.6.
        GJ += Es / 1.6 * ((B - t) ^ 3 * t)
    End Sub

    Public Overrides Sub InputIbeam(ByVal mattag, ByVal Bf, ByVal H, ByVal tw, ByVal tf, ByVal Es, ByVal J)
        ' Each flange spans y from H/2 − tf to H/2 (or its mirror) across the full width Bf; the
        ' web fills only the height between them and is tw wide, so no area overlaps.
        InputSqPatch(mattag, 10, 20, H / 2 - tf, -Bf / 2, H / 2, Bf / 2)
        InputSqPatch(mattag, 10, 20, -H / 2, -Bf / 2, -H / 2 + tf, Bf / 2)
        InputSqPatch(mattag, 20, 10, -H / 2 + tf, -tw / 2, H / 2 - tf, tw / 2)
        ' J is used as given, not computed from the plate sizes.
        GJ += Es / 1.6 * J

    End Sub

    ''' <summary>
    ''' Every stored material tag must be a key of Dict, or Dictionary.Item throws; the mapped value
    ''' replaces the tag in each FE object.
    ''' </summary>
    Public Overrides Function GetFiberSectionDeepFEM(ByRef Dict As Dictionary(Of Integer, Integer)) As FEfibersection
        Dim FeFiberSec As New FEfibersection(GJ)

        For i = 0 To Fibers.Count() - 1
            ' The slots are reordered: y, z, mapped material, then area.
            FeFiberSec.Fibers.Add(New FEfiber(Fibers(i)(1), Fibers(i)(2), Dict.Item(Fibers(i)(4)), Fibers(i)(3)))
        Next

        For i = 0 To SqPatchs.Count() - 1
            FeFiberSec.FiberRectPatches.Add(New FERectfiberPatch(SqPatchs(i)(4), SqPatchs(i)(5), SqPatchs(i)(6), SqPatchs(i)(7), Dict.Item(SqPatchs(i)(1)), SqPatchs(i)(2), SqPatchs(i)(3)))
        Next
        For i = 0 To CirPatchs.Count() - 1
            ' The angles are passed as 0 and 360 rather than read from slots 8 and 9, and slot 3
            ' is passed before slot 2.
            FeFiberSec.FiberCircPatches.Add(New FECirFiberPatch(CirPatchs(i)(4), CirPatchs(i)(5), CirPatchs(i)(6), CirPatchs(i)(7), 0, 360, Dict.Item(CirPatchs(i)(1)), CirPatchs(i)(3), CirPatchs(i)(2)))
        Next

        For i = 0 To StrLayers.Count() - 1
            FeFiberSec.FiberSraightLayers.Add(New FEfiberStraightLayer(Dict.Item(StrLayers(i)(1)), StrLayers(i)(2), StrLayers(i)(3), StrLayers(i)(4), StrLayers(i)(5), StrLayers(i)(6), StrLayers(i)(7)))
        Next

        For i = 0 To CirLayers.Count() - 1
            ' Circular layers are always built as full circles from 0 to 360.
            FeFiberSec.FiberCircLayers.Add(New FEfiberCircLayer(Dict.Item(CirLayers(i)(1)), CirLayers(i)(2), CirLayers(i)(3), CirLayers(i)(4), CirLayers(i)(5), CirLayers(i)(6), 0, 360))
        Next
        Return FeFiberSec
    End Function

End Class
