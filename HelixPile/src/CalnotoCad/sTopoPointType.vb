Namespace CalnotoCad
    ''' <summary>
    ''' Survey point with a name and a point code. It is exported as two DXF TEXT entities rather
    ''' than a point.
    ''' </summary>
    Public Class sTopoPointType
        Inherits sEntityGeneric
        Implements searchableByPosition

        Public Property position As sVertexType 'x & y in table's unit, z-elevation in meters
        Public Property name As String
        Public Property pcode As String
        Public Property isHT As Boolean 'true if is hight stamp
        Public Property is_Station As Object

        Public Sub New()
            MyBase.New("0", "ByLayer")
            position = New sVertexType
        End Sub
        ''' <summary>
        ''' Coordinates are copied, so later changes to vert do not move this point.
        ''' </summary>
        Public Sub New(ByVal vert As sVertexType)
            MyBase.New("0", "ByLayer")
            position = New sVertexType
            position.x = vert.x
            position.y = vert.y
            position.z = vert.z
        End Sub
        ''' <summary>
        ''' Only the point fields are copied. The layer and colour from the base class stay at "0"
        ''' and "ByLayer".
        ''' </summary>
        Public Function clone() As sTopoPointType
            Dim p1 As New sTopoPointType
            With p1

                .position = position.clone()
                .name = name
                .pcode = pcode
                .isHT = isHT
                .is_Station = is_Station
            End With
            Return p1
        End Function
        ''' <summary>
        ''' The name goes on layer ONOM_SHM at the point, and the elevation on layer HT one unit
        ''' lower. Both use text height 0.5. Coordinates are formatted in the invariant culture; the
        ''' elevation text follows the current culture.
        ''' </summary>
        Public Function toDXF() As String

            Dim str1 As String
            Dim dl As String = Environment.NewLine

            str1 = ""
            str1 &= "  0" & dl & "TEXT" & dl
            str1 &= "  8" & dl & "ONOM_SHM" & dl 'layer
            str1 &= " 10" & dl & position.x.ToString(System.Globalization.CultureInfo.InvariantCulture) & dl
            str1 &= " 20" & dl & position.y.ToString(System.Globalization.CultureInfo.InvariantCulture) & dl
            str1 &= " 30" & dl & position.z.ToString(System.Globalization.CultureInfo.InvariantCulture) & dl
            str1 &= " 40" & dl & "0.5" & dl 'ύψος γράμματος
            str1 &= "  1" & dl & " " & name & dl 'απο εδώ και πέρα παίζει ρόλο το κενό

            str1 &= "  0" & dl & "TEXT" & dl
            str1 &= "  8" & dl & "HT" & dl 'layer
            str1 &= " 10" & dl & position.x.ToString(System.Globalization.CultureInfo.InvariantCulture) & dl
            str1 &= " 20" & dl & (position.y - 1).ToString(System.Globalization.CultureInfo.InvariantCulture) & dl 'μια μονάδα χαμηλότερα
            str1 &= " 30" & dl & position.z.ToString(System.Globalization.CultureInfo.InvariantCulture) & dl
            str1 &= " 40" & dl & "0.5" & dl
            str1 &= "  1" & dl & position.z.ToString & dl
            Return str1
        End Function

        ''' <summary>
        ''' Coordinates are copied into the existing position and the name is cleared. pp itself is
        ''' not kept.
        ''' </summary>
        Friend Overloads Sub importVertex(ByRef pp As sVertexType)
            Me.name = ""

            position.x = pp.x
            position.y = pp.y
            position.z = pp.z
        End Sub
        Public Overrides Function getBoundBox() As System.Drawing.RectangleF

            ' The box has zero size at the point and is refreshed on every call.
            boundBox = New RectangleF(position.x, position.y, 0, 0)
            Return boundBox
        End Function
        Friend Overrides Sub move(dx As Double, dy As Double, dz As Double)
            position.x += dx
            position.y += dy
            position.z += dz
        End Sub
        Friend Overrides Sub rotateDeg(angleDeg As Double)
            position.rotateDeg(angleDeg)
        End Sub

        Public Function getPosition() As sVertexType Implements searchableByPosition.getPosition
            Return position
        End Function


    End Class 'sTopoPointType
End Namespace
