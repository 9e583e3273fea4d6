' Restores a Building's settings from a list of XML elements. Each element's local name is matched
' to a field, and its text is converted with CInt, CDbl or CBool. Nested collections of floors,
' columns, footings, beams and walls use an order-dependent layout: size elements come first and
' reallocate the array, then each data group gives indices followed by the object, whose own
' reader parses the subtree. Wall templates, sections and the base area are handed to their own
' readers. Unrecognised element names are skipped, and a repeated element overwrites the earlier
' value.
Option Explicit On
Imports System.Xml
Partial Module MOD_Buildings
    Partial Public Class Building

        ''' <summary>
        ''' Each node in wn is handled on its own, so top-level elements may appear in any order;
        ''' order matters only inside the Floors, Columns, Footings, Beams and Walls groups. Text
        ''' that cannot be converted, such as letters in a numeric element, raises an
        ''' InvalidCastException that ends reading, and fields already assigned keep their new
        ''' values.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xNode As XmlNode In wn
                Dim curPath As String = xNode.LocalName
                ' LocalName drops any namespace prefix, so prefixed and unprefixed elements match
                ' the same Case.
                Select Case curPath
                    Case "Name"
                        Me.Name = xNode.InnerText
                    Case "BuildingType"
                        ' CInt rounds fractional text to the nearest even integer, so "2.5"
                        ' becomes 2 and "3.5" becomes 4.
                        Me.BuildingType = CInt(xNode.InnerText)
                    Case "ShowName"
                        Me.ShowName = CBool(xNode.InnerText)
                    Case "ShortVersion"
                        Me.ShortVersion = CBool(xNode.InnerText)
                    Case "IsActive"
                        ' The IsActive flags are read from this element's content by the shared
                        ' XML helper rather than from InnerText.
                        MOD_XML.ReadBooleanArrayFromXML(xNode, Me.IsActive)
                    Case "X0"
                        ' CDbl parses the text using the current culture's number format.
                        Me.X0 = CDbl(xNode.InnerText)
                    Case "Y0"
                        Me.Y0 = CDbl(xNode.InnerText)
                    Case "Xwidth"
                        Me.Xwidth = CDbl(xNode.InnerText)
                    Case "Ywidth"
                        Me.Ywidth = CDbl(xNode.InnerText)
                    Case "nFloors"
                        Me.nFloors = CInt(xNode.InnerText)
                    Case "nBasement"
                        Me.nBasement = CInt(xNode.InnerText)
                    Case "H"
                        Me.H = CDbl(xNode.InnerText)
                    Case "Hb"
                        Me.Hb = CDbl(xNode.InnerText)
                    Case "GradeEL"
                        Me.GradeEL = CDbl(xNode.InnerText)
                    Case "LL"
                        Me.LL = CDbl(xNode.InnerText)
                    Case "DL"
                        Me.DL = CDbl(xNode.InnerText)
                    Case "DLB"
                        Me.DLB = CDbl(xNode.InnerText)
                    Case "LLB"
                        Me.LLB = CDbl(xNode.InnerText)
                    Case "nXcol"
                        Me.nXcol = CInt(xNode.InnerText)
                    Case "nYcol"
                        Me.nYcol = CInt(xNode.InnerText)
                    Case "FootBx"
                        Me.FootBx = CDbl(xNode.InnerText)
                    Case "FootBy"
                        Me.FootBy = CDbl(xNode.InnerText)
                    Case "FootT"
                        Me.FootT = CDbl(xNode.InnerText)
                    Case "HasGradeBeams"
                        Me.HasGradeBeams = CBool(xNode.InnerText)
                    Case "Floors"
                        ' These counters are scoped to this Case block, so Columns and Footings
                        ' declare their own; all three default to 0 if their elements are absent.
                        Dim ni As Integer
                        Dim nj As Integer
                        Dim nk As Integer
                        For Each xNode2 As XmlNode In xNode.ChildNodes
                            Select Case xNode2.LocalName
                                Case "ni"
                                    ni = CInt(xNode2.InnerText)
                                Case "nj"
                                    nj = CInt(xNode2.InnerText)
                                Case "nk"
                                    nk = CInt(xNode2.InnerText)
                                    ' The reallocation happens when nk arrives, so ni and nj must
                                    ' precede it. Bounds are inclusive: ni=2, nj=1, nk=3 gives
                                    ' 3×2×4 = 24 slots, all Nothing until a FloorData entry fills
                                    ' one. Any floors already held are discarded.
                                    ReDim Me.Floors(ni, nj, nk)
                                Case "FloorData"
                                    For Each xNode3 As XmlNode In xNode2.ChildNodes
                                        ' Locals declared without an initializer inside a loop
                                        ' keep their value between iterations, so the i, j and k
                                        ' siblings read earlier are still set when the Floor
                                        ' sibling arrives. An index left out of a group keeps the
                                        ' value from the previous group.
                                        Dim i, j, k As Integer
                                        Select Case xNode3.LocalName
                                            Case "i"
                                                i = CInt(xNode3.InnerText)
                                            Case "j"
                                                j = CInt(xNode3.InnerText)
                                            Case "k"
                                                k = CInt(xNode3.InnerText)
                                            Case "Floor"
                                                ' The indices must lie within the bounds set by the
                                                ' earlier ReDim, otherwise an
                                                ' IndexOutOfRangeException is raised. The Floor
                                                ' receives only the children of its element.
                                                Me.Floors(i, j, k) = New Floor
                                                Me.Floors(i, j, k).ReadXML(xNode3.ChildNodes)
                                        End Select
                                    Next
                            End Select
                        Next
                    Case "FloorT"
                        Me.FloorT = CDbl(xNode.InnerText)
                    Case "FloorTB"
                        Me.FloorTB = CDbl(xNode.InnerText)
                    Case "FloorTBase"
                        Me.FloorTBase = CDbl(xNode.InnerText)
                    Case "ColSec"
                        ' The section element and the ColSec field are both passed to the shared
                        ' section reader, which parses the element's content.
                        ReadSectionToXML(xNode, Me.ColSec)
                    Case "ColDENS"
                        Me.ColDENS = CDbl(xNode.InnerText)
                    Case "BeamSec"
                        ReadSectionToXML(xNode, Me.BeamSec)
                    Case "BeamDENS"
                        Me.BeamDENS = CDbl(xNode.InnerText)
                    Case "HasBeams"
                        Me.HasBeams = CBool(xNode.InnerText)
                    Case "GradeBeam"
                        ReadSectionToXML(xNode, Me.GradeBeam)
                    Case "BasementWall"
                        ' A fresh BuildingWall replaces any existing template before its child
                        ' elements are parsed, so no settings carry over from an earlier object.
                        Me.BasementWall = New BuildingWall
                        Me.BasementWall.ReadToXML(xNode.ChildNodes)
                    Case "ExteriorWall"
                        Me.ExteriorWall = New BuildingWall
                        Me.ExteriorWall.ReadToXML(xNode.ChildNodes)
                    Case "InteriorWall"
                        Me.InteriorWall = New BuildingWall
                        Me.InteriorWall.ReadToXML(xNode.ChildNodes)
                    Case "HasBasementWalls"
                        Me.HasBasementWalls = CBool(xNode.InnerText)
                    Case "HasExteriorWalls"
                        Me.HasExteriorWalls = CBool(xNode.InnerText)
                    Case "HasInteriorWalls"
                        Me.HasInteriorWalls = CBool(xNode.InnerText)
                    Case "ExteriorWallBottom_Continuous"
                        Me.ExteriorWallBottom_Continuous = CBool(xNode.InnerText)
                    Case "ExteriorWallTop_Continuous"
                        Me.ExteriorWallTop_Continuous = CBool(xNode.InnerText)
                    Case "ExteriorWallLeft_Continuous"
                        Me.ExteriorWallLeft_Continuous = CBool(xNode.InnerText)
                    Case "ExteriorWallRight_Continuous"
                        Me.ExteriorWallRight_Continuous = CBool(xNode.InnerText)
                    Case "Columns"
                        Dim ni As Integer
                        Dim nj As Integer
                        Dim nk As Integer
                        For Each xNode2 As XmlNode In xNode.ChildNodes
                            Select Case xNode2.LocalName
                                Case "ni"
                                    ni = CInt(xNode2.InnerText)
                                Case "nj"
                                    nj = CInt(xNode2.InnerText)
                                Case "nk"
                                    nk = CInt(xNode2.InnerText)
                                    ' As with Floors, nk triggers the allocation, so ni and nj
                                    ' must come first, and existing columns are discarded.
                                    ReDim Me.Columns(ni, nj, nk)
                                Case "ColumnData"
                                    For Each xNode3 As XmlNode In xNode2.ChildNodes
                                        ' i, j and k carry over between iterations as in the
                                        ' Floors group, so each Column uses the most recent
                                        ' indices.
                                        Dim i, j, k As Integer
                                        Select Case xNode3.LocalName
                                            Case "i"
                                                i = CInt(xNode3.InnerText)
                                            Case "j"
                                                j = CInt(xNode3.InnerText)
                                            Case "k"
                                                k = CInt(xNode3.InnerText)
                                            Case "Column"
                                                Me.Columns(i, j, k) = New BuildingColumn
                                                Me.Columns(i, j, k).ReadToXML(xNode3.ChildNodes)
                                        End Select
                                    Next
                            End Select
                        Next
                    Case "Footings"
                        Dim ni As Integer
                        Dim nj As Integer
                        Dim nk As Integer
                        For Each xNode2 As XmlNode In xNode.ChildNodes
                            Select Case xNode2.LocalName
                                Case "ni"
                                    ni = CInt(xNode2.InnerText)
                                Case "nj"
                                    nj = CInt(xNode2.InnerText)
                                    nk = CInt(xNode2.InnerText)
                                    ' Footings form a two-dimensional grid sized when nj arrives,
                                    ' so nj must follow ni. Example: ni=1, nj=2 gives 2×3 = 6
                                    ' slots.
                                    ReDim Me.Foot(ni, nj)
                                Case "FootData"
                                    For Each xNode3 As XmlNode In xNode2.ChildNodes
                                        Dim i, j As Integer
                                        Select Case xNode3.LocalName
                                            Case "i"
                                                i = CInt(xNode3.InnerText)
                                            Case "j"
                                                j = CInt(xNode3.InnerText)
                                            Case "Footing"
                                                ' The Footing is built with the argument False and
                                                ' receives its whole element, not just its children
                                                ' as Floor and Column do.
                                                Me.Foot(i, j) = New MOD_Footings.Footing(False)
                                                Foot(i, j).ReadXML(xNode3)
                                        End Select
                                    Next
                            End Select
                        Next
                    Case "Beams"
                        ' Beams is cleared first, so a group with no nBeams, or a negative one,
                        ' leaves the building with no beam array. A Beam element can only be
                        ' stored after a non-negative nBeams has allocated the array.
                        Me.Beams = Nothing
                        Dim nBeam As Integer = -1
                        For Each xNode2 As XmlNode In xNode.ChildNodes
                            Select Case xNode2.LocalName
                                Case "nBeams"
                                    Dim nbs As Integer = CInt(xNode2.InnerText)
                                    If nbs < 0 Then Continue For
                                    ReDim Me.Beams(nbs)
                                Case "Beam"
                                    ' The counter starts at -1, so the first Beam fills slot 0.
                                    ' ReDim Beams(nbs) creates nbs+1 slots: nBeams=2 holds three
                                    ' Beam elements, at 0, 1 and 2.
                                    nBeam += 1
                                    Me.Beams(nBeam) = New BuildingBeam
                                    Me.Beams(nBeam).ReadXML(xNode2)
                            End Select
                        Next
                    Case "Walls"
                        ' Walls follow the same rule as Beams: a non-negative nWalls must precede
                        ' the Wall elements. nWalls=0 allocates one slot, and each Wall fills the
                        ' next index from 0.
                        Dim nWall As Integer = -1
                        Me.Walls = Nothing
                        For Each xNode2 As XmlNode In xNode.ChildNodes
                            Select Case xNode2.LocalName
                                Case "nWalls"
                                    Dim nos As Integer = CInt(xNode2.InnerText)
                                    If nos < 0 Then Continue For
                                    ReDim Me.Walls(nos)
                                Case "Wall"
                                    nWall += 1
                                    Me.Walls(nWall) = New BuildingWall
                                    ' Each wall parses the children of its Wall element, whereas
                                    ' each beam above receives its whole Beam element.
                                    Me.Walls(nWall).ReadToXML(xNode2.ChildNodes)
                            End Select
                        Next
                    Case "DamageAnalysisMode"
                        Me.DamageAnalysisMode = CInt(xNode.InnerText)
                    Case "DSindex"
                        Me.DSindex = CInt(xNode.InnerText)
                    Case "IncludeReliefLoad"
                        Me.IncludeReliefLoad = CBool(xNode.InnerText)
                    Case "THETA"
                        Me.THETA = CDbl(xNode.InnerText)
                    Case "UseBaseSlab"
                        Me.UseBaseSlab = CBool(xNode.InnerText)
                    Case "BaseArea"
                        ' A new UniformAreaSurcharge replaces any existing base area before its
                        ' child elements are read.
                        Me.BaseArea = New UniformAreaSurcharge
                        Me.BaseArea.ReadXML(xNode.ChildNodes)
                End Select
            Next
        End Sub
    End Class


End Module
