' Serializes a Building into one XML element through an XmlWriter, writing scalar fields as text
' children and nested parts through their own WriteToXML or WriteXML methods. Three-dimensional
' Floors and Columns arrays and the two-dimensional Footings array are flattened into numbered
' wrapper elements that record each cell's indices. Beams and Walls record their upper bound, with
' -1 standing for no array. The shared Section helpers form a matching write/read pair keyed on
' child element names.
Partial Module MOD_Buildings
    Partial Public Class Building

        ''' <summary>
        ''' Every start element opened here is closed before returning, so the writer ends up where
        ''' it began, just after the GENNAME element. Non-string fields are converted to text
        ''' implicitly when passed to WriteElementString.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", Me.Name)
            w.WriteElementString("BuildingType", Me.BuildingType)
            w.WriteElementString("ShowName", Me.ShowName)
            w.WriteElementString("ShortVersion", Me.ShortVersion)
            WriteBooleanArrayToXM(w, "IsActive", Me.IsActive, "array")
            w.WriteElementString("X0", Me.X0)
            w.WriteElementString("Y0", Me.Y0)
            w.WriteElementString("Xwidth", Me.Xwidth)
            w.WriteElementString("Ywidth", Me.Ywidth)
            w.WriteElementString("nFloors", Me.nFloors)
            w.WriteElementString("nBasement", Me.nBasement)
            w.WriteElementString("H", Me.H)
            w.WriteElementString("Hb", Me.Hb)
            w.WriteElementString("GradeEL", Me.GradeEL)
            w.WriteElementString("LL", Me.LL)
            w.WriteElementString("DL", Me.DL)
            w.WriteElementString("DLB", Me.DLB)
            w.WriteElementString("LLB", Me.LLB)
            w.WriteElementString("nXcol", Me.nXcol)
            w.WriteElementString("nYcol", Me.nYcol)
            w.WriteElementString("FootBx", Me.FootBx)
            w.WriteElementString("FootBy", Me.FootBy)
            w.WriteElementString("FootT", Me.FootT)
            w.WriteElementString("HasGradeBeams", Me.HasGradeBeams)

            ' cnt is reused throughout: first as the running ID for each flattened array, then as
            ' the upper bound of Beams and Walls.
            Dim cnt As Integer = -1
            If Me.Floors IsNot Nothing Then
                w.WriteStartElement("Floors")
                w.WriteAttributeString("ID", "all")
                ' Upper bounds, not lengths, are stored, so a reader sizes the array with them
                ' directly. For example, a 2×3×1 array writes ni=1, nj=2 and nk=0.
                Dim ni As Integer = Me.Floors.GetUpperBound(0)
                Dim nj As Integer = Me.Floors.GetUpperBound(1)
                Dim nk As Integer = Me.Floors.GetUpperBound(2)
                w.WriteElementString("ni", ni)
                w.WriteElementString("nj", nj)
                w.WriteElementString("nk", nk)
                ' Cells go out with k varying fastest, and cnt numbers them from 0. In the 2×3×1
                ' example, cell (1,0,0) gets ID 3. Every cell is dereferenced, so each Floor must
                ' be non-Nothing.
                For i = 0 To ni
                    For j = 0 To nj
                        For k = 0 To nk
                            cnt += 1
                            w.WriteStartElement("FloorData")
                            w.WriteAttributeString("ID", cnt)
                            w.WriteElementString("i", i)
                            w.WriteElementString("j", j)
                            w.WriteElementString("k", k)
                            Me.Floors(i, j, k).WriteToXML(w, "Floor", cnt)
                            w.WriteEndElement()
                        Next
                    Next
                Next
                w.WriteEndElement()
            End If

            w.WriteElementString("FloorT", Me.FloorT)
            w.WriteElementString("FloorTB", Me.FloorTB)
            w.WriteElementString("FloorTBase", Me.FloorTBase)
            ' WriteSectionToXML reads C's fields without a Nothing check, so ColSec, BeamSec and
            ' GradeBeam must all be set before saving.
            WriteSectionToXML(w, "ColSec", Me.ColSec, "col")
            w.WriteElementString("ColDENS", Me.ColDENS)
            WriteSectionToXML(w, "BeamSec", Me.BeamSec, "beam")
            w.WriteElementString("BeamDENS", Me.BeamDENS)
            w.WriteElementString("HasBeams", Me.HasBeams)
            WriteSectionToXML(w, "GradeBeam", Me.GradeBeam, "gradebeam")
            ' When a wall template is Nothing its element is simply omitted, while the matching
            ' Has flags below are always written.
            If Me.BasementWall IsNot Nothing Then
                Me.BasementWall.WriteToXML(w, "BasementWall", "wl")
            End If
            If Me.ExteriorWall IsNot Nothing Then
                Me.ExteriorWall.WriteToXML(w, "ExteriorWall", "wl")
            End If
            If Me.InteriorWall IsNot Nothing Then
                Me.InteriorWall.WriteToXML(w, "InteriorWall", "wl")
            End If
            w.WriteElementString("HasBasementWalls", Me.HasBasementWalls)
            w.WriteElementString("HasExteriorWalls", Me.HasExteriorWalls)
            w.WriteElementString("HasInteriorWalls", Me.HasInteriorWalls)
            w.WriteElementString("ExteriorWallBottom_Continuous", Me.ExteriorWallBottom_Continuous)
            w.WriteElementString("ExteriorWallTop_Continuous", Me.ExteriorWallTop_Continuous)
            w.WriteElementString("ExteriorWallLeft_Continuous", Me.ExteriorWallLeft_Continuous)
            w.WriteElementString("ExteriorWallRight_Continuous", Me.ExteriorWallRight_Continuous)
            If Me.Columns IsNot Nothing Then
                w.WriteStartElement("Columns")
                w.WriteAttributeString("ID", "all")
                Dim ni As Integer = Me.Columns.GetUpperBound(0)
                Dim nj As Integer = Me.Columns.GetUpperBound(1)
                Dim nk As Integer = Me.Columns.GetUpperBound(2)
                w.WriteElementString("ni", ni)
                w.WriteElementString("nj", nj)
                w.WriteElementString("nk", nk)
                ' Resetting cnt makes Column IDs start at 0 on their own instead of continuing the
                ' Floor numbering.
                cnt = -1
                For i = 0 To Me.Columns.GetUpperBound(0)
                    For j = 0 To Me.Columns.GetUpperBound(1)
                        For k = 0 To Me.Columns.GetUpperBound(2)
                            cnt += 1
                            w.WriteStartElement("ColumnData")
                            w.WriteAttributeString("ID", cnt)
                            w.WriteElementString("i", i)
                            w.WriteElementString("j", j)
                            w.WriteElementString("k", k)
                            Me.Columns(i, j, k).WriteToXML(w, "Column", cnt)
                            w.WriteEndElement()
                        Next
                    Next
                Next
                w.WriteEndElement()
            End If
            ' Unlike floors and columns, empty footing cells are skipped. IDs therefore count only
            ' the footings that are present, which is why i and j are stored explicitly. If only
            ' (0,1) and (2,0) exist, they get IDs 0 and 1. Note that Footing's WriteXML takes the
            ' ID before the element name.
            If Me.Foot IsNot Nothing Then
                w.WriteStartElement("Footings")
                w.WriteAttributeString("ID", "all")
                Dim ni As Integer = Me.Foot.GetUpperBound(0)
                Dim nj As Integer = Me.Foot.GetUpperBound(1)
                w.WriteElementString("ni", ni)
                w.WriteElementString("nj", nj)
                cnt = -1
                For i = 0 To Me.Foot.GetUpperBound(0)
                    For j = 0 To Me.Foot.GetUpperBound(1)
                        If Me.Foot(i, j) IsNot Nothing Then
                            cnt += 1
                            w.WriteStartElement("FootData")
                            w.WriteAttributeString("ID", cnt)
                            w.WriteElementString("i", i)
                            w.WriteElementString("j", j)
                            Me.Foot(i, j).WriteXML(w, cnt, "Footing")
                            w.WriteEndElement()
                        End If
                    Next
                Next
                w.WriteEndElement()
            End If
            ' The Beams element is written even when there are no beams. nBeams holds the upper
            ' bound, so -1 means no beams and 0 means one beam. A zero-length array also yields
            ' -1.
            w.WriteStartElement("Beams")
            w.WriteAttributeString("ID", "array")
            If Me.Beams IsNot Nothing Then
                cnt = Me.Beams.GetUpperBound(0)
            Else
                cnt = -1
            End If
            w.WriteElementString("nBeams", cnt)
            If cnt >= 0 Then
                For i = 0 To cnt
                    ' Beams have no wrapper or index children; the loop index itself serves as
                    ' each beam's ID.
                    Me.Beams(i).WriteToXML(w, "Beam", i)
                Next
            End If
            w.WriteEndElement()
            ' Walls follow the same upper-bound scheme as Beams, using nWalls and the loop index
            ' as ID.
            w.WriteStartElement("Walls")
            w.WriteAttributeString("ID", "array")
            If Me.Walls IsNot Nothing Then
                cnt = Me.Walls.GetUpperBound(0)
            Else
                cnt = -1
            End If
            w.WriteElementString("nWalls", cnt)
            If cnt >= 0 Then
                For i = 0 To cnt
                    Me.Walls(i).WriteToXML(w, "Wall", i)
                Next
            End If
            w.WriteEndElement()
            w.WriteElementString("DamageAnalysisMode", Me.DamageAnalysisMode)
            w.WriteElementString("DSindex", Me.DSindex)
            w.WriteElementString("IncludeReliefLoad", Me.IncludeReliefLoad)
            w.WriteElementString("THETA", Me.THETA)
            w.WriteElementString("UseBaseSlab", Me.UseBaseSlab)
            If Me.BaseArea IsNot Nothing Then
                Me.BaseArea.WriteToXML(w, "BaseArea", "base")
            End If
            ' This closes the GENNAME element opened at the top of the method.
            w.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Writes a GENNAME element with an ID attribute and the five Section fields as text
        ''' children. These are the same names that ReadSectionToXML matches.
        ''' </summary>
        Public Shared Sub WriteSectionToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef C As Section, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("A", C.A)
            wn.WriteElementString("bx", C.bx)
            wn.WriteElementString("by", C.by)
            wn.WriteElementString("r", C.r)
            wn.WriteElementString("IsCircular", C.IsCircular)
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads back what WriteSectionToXML wrote. wn should be the section element itself, and
        ''' its ID attribute is not used. Children are matched by LocalName, unknown names are
        ''' ignored, and absent ones leave C's current values in place. InnerText is converted
        ''' implicitly to each field's type, so IsCircular expects text such as "True", and
        ''' unconvertible text raises an exception.
        ''' </summary>
        Public Shared Sub ReadSectionToXML(ByRef wn As Xml.XmlNode, ByRef C As Section)
            For Each chnode As Xml.XmlNode In wn.ChildNodes
                Select Case chnode.LocalName
                    Case "A"
                        C.A = chnode.InnerText
                    Case "bx"
                        C.bx = chnode.InnerText
                    Case "by"
                        C.by = chnode.InnerText
                    Case "r"
                        C.r = chnode.InnerText
                    Case "IsCircular"
                        C.IsCircular = chnode.InnerText
                End Select
            Next
        End Sub
    End Class

End Module
