' Defines the geometry behind a tunnel lining. PerimeterLine gets helpers for area, bounds,
' orientation and shifting a 2D section. PerimeterLine3D lifts such a section into 3D by moving
' its Y into Z, then scaling, turning in plan and translating it. It also measures length,
' vertical-section area, centroid and direction, reshapes the line, casts rays against it, and
' reads and writes it as XML. iXMin and iXMax are shared state, set by GenerateAndPosition or
' ReadXML and used by ReturnAngleXY, Resize and the elevation methods, so they must be set before
' those run. SectionForExtraction groups an outer perimeter, cuts and an optional centre line for
' unit conversion and XML lists.
Imports HelixPile.ModMain

Imports DeepEx.Combinatorics
Imports HelixPile.Mod_Analysis.DSEC_RESULTS
Imports HelixPile.FindPerimeterLineSoil
Imports HelixPile.GENERAL_GEOLOGY
Imports HelixPile.Sectra_Module
Imports HelixPile.MOD_3D_SECTION
Imports HelixPile.DSEC
Imports HelixPile.MOD_RC_SEC
Imports HelixPile.MODgraphs
Imports HelixPile.XLduct_MODULE
Imports HelixPile.GEOLOGY_CC
Imports System.Math
Imports HelixPile.ModBore
Imports HelixPile.Lining_3D_MODULE
Imports HelixPile.ABAQUS_MODULE
Imports DeepEx.MOD_IRREGULAR_SOIL
Imports HelixPile.Mod_Loads

Imports System.Xml

Imports DEEPEX

Imports HelixPile.MOD_FLEXIBLE
Imports Clipper2Lib
Imports HelixPile.MOD_RC_Slab
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_XML
Imports HelixPile.Mod_Constants
Imports HelixPile.MOD_TUNNELS

Imports System.Numerics
Imports HelixPile.MOD_STATIC_ALPHA_BETA
Imports ClipperLib
Imports HelixPile.MODD

Imports DeepEx.iHelixEngine

Partial Module MOD_Tunnels
 
 Partial Public Class PerimeterLine

    Public Function CalculateArea() As Double
        Return Region_Area(pt, True)
    End Function
    ''' <summary>
    ''' The four bound functions share one pattern: start from the first point and sweep the rest.
    ''' Return Nothing in a Double function yields 0, so a missing list reads as a bound of 0. A
    ''' non-null list needs at least one point.
    ''' </summary>
    Function GetMaxY() As Double
        If pt Is Nothing Then Return Nothing
        Dim ymax As Double = pt(0).Y
        For i = 1 To pt.Count - 1
            ymax = Max(pt(i).Y, ymax)
        Next
        Return ymax
    End Function
    Function GetMinY() As Double
        If pt Is Nothing Then Return Nothing
        Dim ymin As Double = pt(0).Y
        For i = 1 To pt.Count - 1
            ymin = Min(pt(i).Y, ymin)
        Next
        Return ymin
    End Function
    Function GetMaxX() As Double
        If pt Is Nothing Then Return Nothing
        Dim xmax As Double = pt(0).X
        For i = 1 To pt.Count - 1
            xmax = Max(pt(i).X, xmax)
        Next
        Return xmax
    End Function
    Function GetMinX() As Double
        If pt Is Nothing Then Return Nothing
        Dim xmin As Double = pt(0).X
        For i = 1 To pt.Count - 1
            xmin = Min(pt(i).X, xmin)
        Next
        Return xmin
    End Function
    Function IsClockWise() As Boolean
        Return Path_IsClockWise(pt)
    End Function
    ''' <summary>
    ''' Moves a Perimeter
    ''' </summary>
    Public Sub Move(ByRef DX As Double, ByRef DZ As Double)
        If pt Is Nothing Then Exit Sub
        For i = 0 To pt.Count - 1
            ' Each point is read, shifted and written back by index, so the list holds the moved
            ' value whether Dpoint is a structure or a class. DZ shifts Y because SetFrom2Dsection
            ' treats a section's Y as the vertical axis.
            Dim p As Dpoint = pt(i)
            p.X += DX
            p.Y += DZ
            pt(i) = p
        Next
    End Sub


 End Class

    ''' <summary>
    ''' defines a line at 3D to serve as the lining center line.
    ''' It may be defined from a 2D section or it may be defined independently
    ''' </summary>
    ''' <remarks>NEW</remarks>
    Public Class PerimeterLine3D
        Public Name As String
        Public PT As List(Of Node3D) = New List(Of Node3D)
        ''' <summary>
        ''' These are indices into PT of the nodes with the smallest and largest X of the source
        ''' perimeter. A value of -1 means unset: the elevation methods return 0 while either is
        ''' negative, and ReturnAngleXY falls back to other nodes.
        ''' </summary>
        Public iXMin As Integer = -1
        Public iXMax As Integer = -1

        ''' <summary>
        ''' Despite the names, SetMinYminYmax fills these with the indices of the lowest and highest
        ''' Z, which is the vertical axis after SetFrom2Dsection.
        ''' </summary>
        Public iYMIN As Integer = -1
        Public iYMAX As Integer = -1

        Sub New()
        End Sub
        Public Sub ModifyUnits(ByRef u As UnitConversion, DoRound As Boolean)
            For Each p In PT
                p.ModifyUnits(u, DoRound)

            Next
        End Sub
        ''' <summary>
        ''' Generates position and scale for a perimeterline 3D
        ''' </summary>
        Public Sub GenerateAndPosition(ByRef P As PerimeterLine, ByRef y As Double, ByRef DIR As sNodeCl, ByRef nC As sNodeCl, ByRef SCLX As Double, ByRef SCLY As Double)

            'finds imin and imax
            iXMin = 0
            ' Both searches start at index 0 and use strict comparisons, so on ties the first
            ' extreme point wins. P.pt must hold at least one point. The indices remain valid for
            ' PT because SetFrom2Dsection adds exactly one node per 2D point, in the same order.
            iXMax = 0
            Dim xMIN = P.pt(0).X

            Dim xMAX = P.pt(0).X
            For i = 0 To P.pt.Count - 1
                If P.pt(i).X > xMAX Then
                    iXMax = i
                    xMAX = P.pt(i).X
                End If
                If P.pt(i).X < xMIN Then
                    iXMin = i
                    xMIN = P.pt(i).X
                End If
            Next
            ' The order matters. Scaling acts about the origin before the plan rotation, and the
            ' translation to nC comes last, so nC itself is neither scaled nor rotated.
            SetFrom2Dsection(P, 0)
            ScaleXY(SCLX, SCLY)
            ' R is DIR's plan length. A zero-length direction skips the rotation and leaves the
            ' section in the plane Y = 0 until the translation. Subtracting 2π gives an equivalent
            ' angle, since a full turn changes no sine or cosine.
            Dim R As Double = Math.Sqrt(Math.Pow(DIR.x, 2) + Math.Pow(DIR.y, 2))
            If R <> 0 Then
                Dim AngleRadDirect As Double
                AngleRadDirect = Mod_Math.FindAnglefromX(DIR.x, DIR.y, 0, 0)
                Dim CNODE As New Node3D
                RotateInPlan(AngleRadDirect - Pi * 2, CNODE)
            End If
            Transpose(nC.x, nC.y, nC.z)
            SetMinYminYmax()
        End Sub
        Public Sub SetMinYminYmax()
            If PT Is Nothing Then Exit Sub
            If PT.Count = 0 Then Exit Sub
            ' Only Z is compared, and ties keep the first index. A missing or empty list returns
            ' before the indices are touched, so they keep their previous values.
            Dim ymin = PT(0).Z
            Dim ymax = PT(0).Z
            iYMIN = 0
            iYMAX = 0
            For i = 0 To PT.Count - 1
                If PT(i).Z > ymax Then
                    iYMAX = i
                    ymax = PT(i).Z
                End If
                If PT(i).Z < ymin Then
                    iYMIN = i
                    ymin = PT(i).Z
                End If
            Next
        End Sub
        Public Sub SetFrom2Dsection(ByRef P As PerimeterLine, ByRef y As Double)
            PT.Clear()
            For Each p2 In P.pt
                ' Each 2D point becomes a node on the plane Y = 0, with the section's vertical Y
                ' carried into Z.
                Dim P3 As New Node3D With {.X = p2.X, .Y = 0, .Z = p2.Y}
                PT.Add(P3)
            Next
        End Sub
        ''' <summary>
        ''' Only the plan coordinates are scaled and Z is left as it is, unlike Scale, which also
        ''' multiplies Z.
        ''' </summary>
        Public Sub ScaleXY(ByRef SCLx As Double, ByRef SCLy As Double)
            For Each p In PT
                p.X *= SCLx
                p.Y *= SCLy
            Next
        End Sub
        Public Sub Transpose(ByRef DX As Double, ByRef DY As Double, ByRef DZ As Double)
            For Each p In PT
                p.X += DX
                p.Y += DY
                p.Z += DZ
            Next
        End Sub

        ''' <summary>
        ''' Each node's X and Y are turned about NC's plan position through Rotate_Coordinates. Z is
        ''' never changed.
        ''' </summary>
        Public Sub RotateInPlan(ByRef THETArad As Double, ByRef NC As Node3D)
            For Each p In PT
                Rotate_Coordinates(p.X, p.Y, NC.X, NC.Y, THETArad)
            Next
        End Sub

        Public Sub Scale(ByRef SCLX As Double, ByRef SCLY As Double, ByRef SCLZ As Double)

            For Each p In PT
                p.X *= SCLX
                p.Y *= SCLY
                p.Z *= SCLZ
            Next

        End Sub

        ''' <summary>
        ''' This overload writes only the node list, without Name or the index fields. ReadXML
        ''' parses the layout written by the second overload.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter)
            WriteNode3DListToXML(w, PT, "PerimeterLine3D", "ALL")
        End Sub
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef GEN_NAME As String, ByRef ID As String)
            w.WriteStartElement(GEN_NAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("iXmin", iXMin)
            w.WriteElementString("iXmax", iXMax)
            w.WriteElementString("iYmax", iYMAX)
            w.WriteElementString("iYmin", iYMIN)
            WriteNode3DListToXML(w, PT, "NODES", "ALL")
            w.WriteEndElement()

        End Sub
        Public Sub ReadXML(ByRef wl As XmlNode)
            For Each w As XmlNode In wl.ChildNodes
                ' Children are matched by local name, so their order in the file does not matter
                ' and unknown elements are skipped.
                Select Case w.LocalName

                    Case "Name" : Name = w.InnerText
                    ' InnerText is converted to Integer implicitly, so a non-numeric value raises
                    ' a conversion error.
                    Case "iXmin" : iXMin = w.InnerText
                    Case "iXmax" : iXMax = w.InnerText
                    Case "iYmax" : iYMAX = w.InnerText
                    Case "iYmin" : iYMIN = w.InnerText
                    Case "NODES" : ReadNode3DListFromXML(w, PT)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' A Nothing argument returns Nothing. Otherwise the fields are copied and each node is
        ''' passed through Node3D.Clone into a new list.
        ''' </summary>
        Public Shared Function Clone(ByRef p1 As PerimeterLine3D) As PerimeterLine3D
            If p1 Is Nothing Then Return Nothing
            Dim p2 As New PerimeterLine3D
            p2.Name = p1.Name
            p2.iXMax = p1.iXMax
            p2.iXMin = p1.iXMin
            p2.iYMAX = p1.iYMAX
            p2.iYMIN = p1.iYMIN
            For Each n In p1.PT
                p2.PT.Add(n.Clone)
            Next
            Return p2
        End Function
        ''' <summary>
        ''' Sums the distance between each node and the next. A closed line adds the segment from
        ''' the last node back to the first. For four corners of a unit square this gives 3 when
        ''' open and 4 when closed. Zero or one node gives 0.
        ''' </summary>
        Function ReturnPerimeterLength(ByVal IsClosed As Boolean) As Double
            If PT Is Nothing Then Return 0
            If PT.Count <= 1 Then Return 0
            Dim Ln As Double
            Dim L As Double
            Dim XC As Integer = PT.Count - 1
            For i = 0 To XC - 1
                Ln = (Node_Distance(PT(i), PT(i + 1)))
                L += Ln

            Next
            If IsClosed = True Then
                L += (Node_Distance(PT(XC), PT(0)))
            End If
            Return L
        End Function

        Function ReturnElevationArea() As Double
            If iXMax < 0 Then Return 0
            If iXMin < 0 Then Return 0
            Dim NA As Node3D

            NA = PT(0).Clone
            Dim d1 As Double
            ' MaxDist starts at 0, so if every node coincides with PT(0), iAfar stays 0 and the
            ' chord has no length.
            Dim iAfar As Integer = 0
            Dim MaxDist As Double
            For i = 1 To PT.Count - 1
                d1 = Node_Distance(NA, PT(i))
                If d1 > MaxDist Then
                    iAfar = i
                    MaxDist = d1
                End If
            Next
            Dim NF As Node3D
            NF = PT(iAfar).Clone
            ' The chord runs from PT(0) to the node farthest from it. The clone is turned in plan
            ' about PT(0) by 2π minus the chord angle, which is minus that angle modulo a full
            ' turn. The area is then taken in the XZ plane. The work is done on a clone, so this
            ' line's own nodes are not moved.
            Dim AngleRAD As Double = Mod_Math.FindAnglefromX(NA, NF)
            Dim Cth = Clone(Me)
            Cth.RotateInPlan(2 * Math.PI - AngleRAD, NA)
            Return Region_AreaXZ(Cth.PT, True)

        End Function
        Function ReturnCentroidElevation() As Double
            If iXMax < 0 Then Return 0
            If iXMin < 0 Then Return 0
            Dim NA As Node3D

            NA = PT(0).Clone
            Dim d1 As Double
            Dim iAfar As Integer = 0
            Dim MaxDist As Double
            For i = 1 To PT.Count - 1
                d1 = Node_Distance(NA, PT(i))
                If d1 > MaxDist Then
                    iAfar = i
                    MaxDist = d1
                End If
            Next
            Dim NF As Node3D
            NF = PT(iAfar).Clone
            Dim AngleRAD As Double = Mod_Math.FindAnglefromX(NA, NF)
            ' The clone is turned the same way as in ReturnElevationArea. x first receives the
            ' area and is then passed with xC to Region_Area_Centroid_XZ. The value returned is x
            ' as it stands after that call.
            Dim Cth = Clone(Me)
            Cth.RotateInPlan(2 * Math.PI - AngleRAD, NA)
            Dim x As Double = Region_AreaXZ(Cth.PT, True)
            Dim xC As Double
            Region_Area_Centroid_XZ(Cth.PT, xC, x)
            Return x
        End Function

        Sub Resize(ByRef mx As Double, ByRef mz As Double, ByRef NodeREF As Node3D)
            ' THETAx1 is the plan angle from the min-X node to the max-X node, so iXMin and iXMax
            ' must be valid indices. Z is stretched about NodeREF.Z independently of the plan
            ' change, and a factor of 1 leaves that axis untouched.
            Dim THETAx1 As Double = Mod_Math.FindAnglefromX(PT(iXMin), PT(iXMax))
            For Each p In PT
                Dim d As Double = Mod_Math.Node_DistancePlan(p, NodeREF)
                Dim dy As Double = p.Z - NodeREF.Z
                Dim A As Double = Mod_Math.FindAnglefromX(NodeREF, p) - THETAx1
                ' Each node is placed on the line through NodeREF at angle THETAx1, at mx times
                ' its plan distance from NodeREF. Any sideways offset is dropped. For example,
                ' with NodeREF at the origin, THETAx1 = 0 and mx = 1.5: (2,0) has A = 0 and moves
                ' to X = 3, while (-2,0) takes the other branch and moves to X = -3.
                If mx <> 1 Then
                    If Math.Round(A, 3) = 0 Then
                        p.X = NodeREF.X + d * (Cos(THETAx1)) * mx
                        p.Y = NodeREF.Y + d * (Sin(THETAx1)) * mx
                    Else
                        p.X = NodeREF.X - d * (Cos(THETAx1)) * mx
                        p.Y = NodeREF.Y - d * (Sin(THETAx1)) * mx
                    End If
                End If
                If mz <> 1 Then
                    p.Z = NodeREF.Z + dy * mz

                End If

            Next

        End Sub
        Public Sub ProjectToDirectionAngle(ByVal AngleRAD As Double, ByRef NodeREF As Node3D)

            For Each p In PT


                Dim P3 As New Node3D

                ' Each node's X and Y are replaced by its projection onto the line through NodeREF
                ' at AngleRAD, and Z is kept. A node whose projection call returns False stays
                ' where it is.
                If FindProjectionPointToLineVector(NodeREF, AngleRAD, p, P3) = True Then
                    p.X = P3.X
                    p.Y = P3.Y
                End If
            Next

        End Sub
        Public Function ReturnAngleXY() As Double
            If PT.Count <= 1 Then Return 0
            If iXMax >= 0 And iXMin >= 0 Then
                Dim NA As Node3D
                Dim NF As Node3D
                Dim theta As Double
                Try
                    ' If reading these nodes throws, the Catch falls through and the function
                    ' returns the Double default, 0.
                    NA = PT(iXMin)
                    NF = PT(iXMax)
                    theta = Mod_Math.FindAnglefromX(NA, NF)
                    Return theta

                Catch ex As Exception

                End Try

            Else
                Dim NA As Node3D
                Dim NF As Node3D
                Dim thetax As Double
                NA = PT(0)
                ' PT.Count / 3 is a Double that is rounded when used as an index. For example, 5
                ' nodes give 1.667 and so index 2, while 4 nodes give 1.333 and so index 1.
                NF = PT(PT.Count / 3)
                thetax = Mod_Math.FindAnglefromX(NA, NF)
                Return thetax
            End If
        End Function


        Public Function FindIntersectionTraditional(referenceNode As Node3D, angleRadians As Double, ByRef NormalVector As Node3D) As Node3D
            ' The line's plan direction is used to turn every node about referenceNode into a
            ' vertical plane parallel to XZ. The search then becomes a 2D ray-and-segment test in
            ' that plane.
            Dim AngleOfFinalProuduct As Double = ReturnAngleXY()

            Dim A As New Node3D
            Dim B As New Node3D
            A = PT(0).Clone

            Rotate_Coordinates(A.X, A.Y, referenceNode.X, referenceNode.Y, -AngleOfFinalProuduct)

            Dim C As New Node3D
            Dim D As New Node3D
            D = referenceNode.Clone
            ' In the 2D test, each point's Y slot holds its Z. D is the ray origin, taken as
            ' referenceNode's X together with its elevation.
            D.Y = referenceNode.Z
            For i = 1 To PT.Count - 1
                B = PT(i).Clone

                Rotate_Coordinates(B.X, B.Y, referenceNode.X, referenceNode.Y, -AngleOfFinalProuduct)


                Dim Aclone As Node3D = A.Clone
                Dim BClone As Node3D = B.Clone
                BClone.Y = BClone.Z
                Aclone.Y = Aclone.Z
                ' Segments are tried in node order with no closing segment, and the first one the
                ' ray crosses wins.
                If VectorLineSegmentIntersect(D, angleRadians, Aclone, BClone, C, True) Then

                    Dim townsendanlge As Double

                    ' The segment's angle in the vertical plane plus π/2 gives the section normal.
                    ' Its vertical part goes to Z, and its horizontal part is split between X and
                    ' Y by the plan angle. NormalVector is written only on a hit.
                    townsendanlge = FindAnglefromX(A.X, A.Z, B.X, B.Z)

                    townsendanlge += 0.5 * Math.PI
                    NormalVector.Z = Math.Sin(townsendanlge)
                    NormalVector.X = Math.Cos(AngleOfFinalProuduct) * Math.Cos(townsendanlge)
                    NormalVector.Y = Math.Sin(AngleOfFinalProuduct) * Math.Cos(townsendanlge)
                    ' The 2D hit is rebuilt as a 3D node at referenceNode's Y, with its 2D Y
                    ' restored as Z. It is then turned back by the plan angle so it lies on the
                    ' original line.
                    C = New Node3D With {.X = C.X, .Y = referenceNode.Y, .Z = C.Y}
                    Rotate_Coordinates(C.X, C.Y, referenceNode.X, referenceNode.Y, AngleOfFinalProuduct)
                    Return C
                End If
                A = B.Clone
            Next
            ' No segment crossed the ray, so Nothing is returned and NormalVector keeps its
            ' previous values.
            Return Nothing
        End Function

        Public Function FindClosestPointIndex(ByRef N As Node3D) As Integer
            If PT Is Nothing Then Return -1
            If PT.Count = 0 Then Return -1
            ' Returns -1 for a missing or empty list. The strict comparison keeps the first node
            ' on ties.
            Dim mini As Integer = 0
            Dim d1 = Node_Distance(N, PT(0))
            Dim D2 As Double
            For i = 1 To PT.Count - 1
                D2 = Node_Distance(N, PT(i))
                If D2 < d1 Then
                    mini = i
                    d1 = D2

                End If

            Next
            Return mini
        End Function
    End Class

    ''' <summary>
    ''' Defines a section to be extracted from a 3D fully surrounded block...the tunnel
    ''' THe X -Y plane refers to the cut and the Z refers to the length of the lining .
    ''' Thus, the ExtractionPerimeter2DBox and the LiniginCenterLine defines the 3D lining
    ''' </summary>
    ''' <remarks>new class FOR DEEP</remarks>
    Partial Public Class SectionForExtraction
        Public Name As String = ""
        Public outer As New ExtractionPerimeter
        ''' <summary>
        ''' This may be Nothing. ModifyUnits and WriteToXML check it before use.
        ''' </summary>
        Public LiningCenterLine As PerimeterLine3D

        Public Cuts As New List(Of ExtractionPerimeter)
        Public Type As Integer
        Public MatIndex As Integer

        ''' <summary>
        ''' This index defaults to -1 until a lining section is chosen.
        ''' </summary>
        Public LiningSectionIndex As Integer = -1
        Public Sub ModifyUnits(ByRef u As UnitConversion, ByRef DoRound As Boolean)
            If Me.outer IsNot Nothing Then outer.ModifyUnits(u, DoRound)
            If LiningCenterLine IsNot Nothing Then LiningCenterLine.ModifyUnits(u, DoRound)
            If Cuts IsNot Nothing Then
                For Each c In Cuts
                    c.ModifyUnits(u, DoRound)
                Next
            End If
        End Sub
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of SectionForExtraction), ByRef GENNAME As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            If L Is Nothing = False Then
                Dim i As Integer = -1
                For Each l1 In L
                    i += 1
                    ' Each item is written with its zero-based position as its ID, so the IDs come
                    ' out as 0, 1, 2 and so on.
                    l1.WriteToXML(w, i, "SectionForExtraction")
                Next
            End If

            w.WriteEndElement()
        End Sub
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of SectionForExtraction))
            ' L is always replaced by a new list. Only SectionForExtraction elements are read, in
            ' file order, and their ID attributes are ignored.
            L = New List(Of SectionForExtraction)
            For Each w As XmlNode In wn
                Select Case w.LocalName

                    Case "SectionForExtraction"

                        Dim sfE As New SectionForExtraction
                        sfE.ReadXML(w.ChildNodes)
                        L.Add(sfE)

                End Select
            Next
        End Sub
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, ByRef GenName As String)

            w.WriteStartElement(GenName)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)

            w.WriteElementString("Type", Type)
            ' MatIndex is stored under the element name MaxIndex, so any reader must look for that
            ' tag.
            w.WriteElementString("MaxIndex", MatIndex)
            w.WriteElementString("MyVersion", MyVersion)


            outer.WriteToXML(w, "Outer", "OuterLine")
            w.WriteElementString("LiningSectionIndex", LiningSectionIndex)

            ' The centre line uses the overload that includes Name and the index fields, which is
            ' the layout PerimeterLine3D.ReadXML parses. Nothing is written when the line is
            ' absent.
            If LiningCenterLine Is Nothing = False Then LiningCenterLine.WriteToXML(w, "LiningCenterLine", "CTline")

            Dim i As Integer = -1
            For Each C1 In Cuts
                i += 1
                ' Each cut is written as a CutLine element whose ID is its zero-based position in
                ' Cuts.
                C1.WriteToXML(w, i, "CutLine")
            Next

            w.WriteEndElement()

        End Sub
    End Class

End Module
