' Holds slab reinforcement bar data and a 3D point class used to build and edit rebar paths.
' Node3D supplies vector arithmetic, moves, rotations, offsets, unit scaling, plan (X-Y) matching
' and distance searches, and XML writing and reading. Slab_Reinforcement keeps its path as an
' array of Node3D, and its ModifyUnits scales lengths the same way Node3D.ModifyUnits scales
' coordinates. WriteListToXML writes list items as "Node3D" elements, and ReadXMLlist reads only
' elements with that name, so the two are used as a pair.
Option Strict Off
Option Explicit On

Imports HelixPile.MOD_NodeClass
Imports System.Xml

Partial Module MOD_RC_Slab


    Partial Public Class Slab_Reinforcement


        ''' <summary>
        ''' Evaluated as each instance is created, so MOD_3D_Project.Rebars must already hold at
        ''' least one rebar by then.
        ''' </summary>
        Public R As MOD_Concrete.Rebar = MOD_3D_Project.Rebars(0)
        Public L1 As Double = 0
        Public L2 As Double = 0
        Public L3 As Double = 0
        Public L4 As Double = 0
        Public L5 As Double = 0
        Public L As Double = 0

        Public Group As Integer = 0

        'REBAR PATH COODINATES FOR 3D MODELING
        Public Points() As Node3D = {New Node3D} ' for 3D modeling....

        'Additional
        Public Is_Extra As Boolean = False
        Public Is_Inclined As Boolean = False
        Public Dist As Double = 0 'dist of only X* VALUE from the origin
        Public Distanse As Double = 0 'DISTANCE FROM THE ORIGIN

        ' Used When Automatic Is defined
        Public IsDefined As Boolean = False
        Public Is_X_direction As Boolean = True
        Public Place As Integer = 0 '0 certer 1 at coner 2 at Edge


        Public Is_main As Boolean = True


        ''' <summary>
        ''' Scales the rebar through ModifyUnits_Rebar and each length by U.L; when DoRound is set,
        ''' L1 to L5 are rounded to U.rL decimals.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            ModifyUnits_Rebar(R, U, DoRound)
            L1 *= U.L
            L2 *= U.L
            L3 *= U.L
            L4 *= U.L
            L5 *= U.L
            L *= U.L
            If DoRound = True Then
                L1 = Math.Round(L1, U.rL)
                L2 = Math.Round(L2, U.rL)
                L3 = Math.Round(L3, U.rL)
                L4 = Math.Round(L4, U.rL)
                L5 = Math.Round(L5, U.rL)
            End If

        End Sub

    End Class


    ''' <summary>
    ''' A mutable 3D point that also serves as a vector; operators and helper functions return new
    ''' instances, while Move, ModifyUnits, Rotate and SetZ change points in place.
    ''' </summary>
    Public Class Node3D

        Public Name As String
        Public TAG As String
        Public X As Double = 0
        Public Y As Double = 0
        Public Z As Double = 0


        Public Sub New()
        End Sub

        Public Sub New(xValue As Double, yValue As Double, zValue As Double)
            X = xValue
            Y = yValue
            Z = zValue
        End Sub

        Public Shared Operator -(ByVal node1 As Node3D, ByVal node2 As Node3D) As Node3D
            Return New Node3D(node1.X - node2.X, node1.Y - node2.Y, node1.Z - node2.Z)
        End Operator
        Public Shared Operator +(ByVal node1 As Node3D, ByVal node2 As Node3D) As Node3D
            Return New Node3D(node1.X + node2.X, node1.Y + node2.Y, node1.Z + node2.Z)
        End Operator

        ''' <summary>
        ''' Only node-times-scalar is defined, so the scalar must be the right operand.
        ''' </summary>
        Public Shared Operator *(ByVal node1 As Node3D, ByVal m As Double) As Node3D
            Return New Node3D(node1.X * m, node1.Y * m, node1.Z * m)
        End Operator

        Public Shared Function DotProduct(ByVal node1 As Node3D, ByVal node2 As Node3D) As Double
            Return node1.X * node2.X + node1.Y * node2.Y + node1.Z * node2.Z
        End Function

#Region "Simple Node"
        ''' <summary>
        ''' Copies coordinates only; Name and TAG of the result stay Nothing.
        ''' </summary>
        Public Shared Function FromNode(ByRef MyNode As NODE) As Node3D
            Return New Node3D With {.X = MyNode.X, .Y = MyNode.Y, .Z = MyNode.Z}
        End Function

        Public Function ToNode() As MOD_NodeClass.NODE
            Return New MOD_NodeClass.NODE(False) With {.X = X, .Y = Y, .Z = Z, .Name = Me.Name}
        End Function
#End Region

        ''' <summary>
        ''' Null lists and null entries are skipped, so a partly filled list can still be converted.
        ''' </summary>
        Public Shared Sub ModifyUnitsList(ByRef L As List(Of Node3D), ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            If L IsNot Nothing Then
                For Each n In L
                    If n IsNot Nothing Then n.ModifyUnits(U, DoRound)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Multiplies by U.L, then rounds to U.rL decimals if asked; for example, X = 1.23456 with
        ''' U.L = 1000 and U.rL = 1 gives 1234.6.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)

            X *= U.L
            Y *= U.L
            Z *= U.L

            If DoRound = True Then
                X = Math.Round(X, U.rL)
                Y = Math.Round(Y, U.rL)
                Z = Math.Round(Z, U.rL)
            End If
        End Sub

        Public Function Clone() As Node3D
            Dim NODE = New Node3D
            ' Comparing Nothing to "" is true in VB, so an unset or empty TAG or Name stays
            ' Nothing in the copy.
            If Me.TAG <> "" Then NODE.TAG = TAG
            If Me.Name <> "" Then NODE.Name = Me.Name
            NODE.X = Me.X
            NODE.Y = Me.Y
            NODE.Z = Me.Z
            Return NODE

        End Function

        ''' <summary>
        ''' Makes a deep copy, so later moves on the result leave the source points unchanged; L
        ''' must not be Nothing.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of Node3D)) As List(Of Node3D)
            Dim R As New List(Of Node3D)
            For Each n In L
                R.Add(n.Clone)
            Next

            Return R
        End Function


        Public Sub Move(ByRef DX As Double, ByRef DY As Double, ByRef DZ As Double)
            X += DX
            Y += DY
            Z += DZ
        End Sub
        Public Shared Sub MoveList(ByRef pl As List(Of Node3D), ByRef DX As Double, ByRef DY As Double, ByRef DZ As Double)
            For Each n In pl
                n.Move(DX, DY, DZ)
            Next
        End Sub

        ''' <summary>
        ''' Gives the same result as ReturnMidNode.
        ''' </summary>
        Public Shared Function NodeMiddle(ByRef N1 As Node3D, ByRef N2 As Node3D) As Node3D
            Return New Node3D With {.X = 0.5 * (N1.X + N2.X), .Y = 0.5 * (N1.Y + N2.Y), .Z = 0.5 * (N1.Z + N2.Z)}
        End Function


        Public Shared Sub SetZ(ByRef pl As List(Of Node3D), ByRef ZVAL As Double)
            For Each n In pl
                n.Z = ZVAL
            Next
        End Sub


        ''' <summary>
        ''' Each child's ID is its zero-based index in the list, turned into text because Option
        ''' Strict is Off; a Nothing list still writes an empty wrapper element.
        ''' </summary>
        Public Shared Sub WriteListToXML(ByRef x As XmlWriter, ByRef L As List(Of Node3D), ByRef GENNAME As String, ID As String)
            x.WriteStartElement(GENNAME)
            x.WriteAttributeString("ID", ID)

            If L IsNot Nothing Then
                Dim I As Integer = -1
                For Each itm In L
                    I += 1
                    itm.WriteXML(x, "Node3D", I)
                Next
            End If
            x.WriteEndElement() 'AS list
        End Sub

        Public Sub WriteXML(ByRef x As XmlWriter, ByRef GenName As String, ByRef ID As String)


            x.WriteStartElement(GenName)
            x.WriteAttributeString("ID", ID)

            x.WriteElementString("NAME", Name)
            x.WriteElementString("TAG", TAG)
            ' Doubles are written through implicit conversion to string, which ReadFromXML
            ' reverses with CDbl.
            x.WriteElementString("X", Me.X)
            x.WriteElementString("Y", Y)
            x.WriteElementString("Z", Z)

            x.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Expects the child nodes of the wrapper written by WriteListToXML, and appends to an
        ''' existing list rather than replacing it.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef xl As XmlNodeList, ByRef L As List(Of Node3D))
            If L Is Nothing Then L = New List(Of Node3D)

            For Each N As XmlNode In xl
                Select Case N.LocalName

                    Case "Node3D"
                        Dim I As New Node3D
                        I.ReadFromXML(N)
                        L.Add(I)
                End Select
            Next
        End Sub
        Public Sub ReadFromXML(ByRef xl As XmlNode)


            For Each N As XmlNode In xl.ChildNodes
                Select Case N.LocalName
                    Case "NAME"
                        Name = N.InnerText
                    Case "TAG"
                        TAG = N.InnerText
                    Case "X"
                        X = CDbl(N.InnerText)
                    Case "Y"
                        Y = CDbl(N.InnerText)
                    ' Accepts a lower-case "z" element as well as the "Z" that WriteXML writes.
                    Case "z", "Z"
                        Z = CDbl(N.InnerText)
                End Select
            Next

        End Sub


        ''' <summary>
        ''' Compares only X and Y after rounding both points to iRound decimals and ignores Z, so
        ''' points stacked vertically count as a match.
        ''' </summary>
        Public Function NodeMatchesToPlan(ByRef n2 As Node3D, ByRef iRound As Integer) As Boolean
            If Math.Round(n2.X, iRound) = Math.Round(Me.X, iRound) AndAlso
                Math.Round(n2.Y, iRound) = Math.Round(Me.Y, iRound) Then

                Return True

            Else
                Return False


            End If

        End Function

        ''' <summary>
        ''' Compares distances with Node_DistancePlan; because the test is a strict less-than, ties
        ''' keep the earliest index, so distances 3, 2, 2 give index 1.
        ''' </summary>
        Public Function FindClosestPlanNodeIndex(ByRef L As List(Of Node3D)) As Integer
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1
            If L.Count = 1 Then Return 0


            Dim DIstLast As Double = Node_DistancePlan(L(0), Me)
            Dim RR As Integer = 0
            For I = 1 To L.Count - 1
                Dim Di As Double = Node_DistancePlan(L(I), Me)
                If Di < DIstLast Then
                    DIstLast = Di
                    RR = I
                End If
            Next
            Return RR

        End Function

        Public Function ToSimpleNode() As NODE
            Dim N As New NODE(False)

            If Me.Name <> "" Then N.Name = Me.Name
            N.X = Me.X
            N.Y = Me.Y
            N.Z = Me.Z

            Return N
        End Function

        ''' <summary>
        ''' The horizontal part is OFFset times |cos AZrad|, laid along AlphaXYrad, and the vertical
        ''' part is OFFset times sin AZrad; for example, OFFset 10, AZrad 0 and AlphaXYrad π/2 move
        ''' the point 10 along +Y, while AZrad π/2 moves it 10 up.
        ''' </summary>
        Public Function OffsetNode(ByRef OFFset As Double, ByRef AlphaXYrad As Double,
                                   ByRef AZrad As Double) As Node3D

            Dim hz As Double = OFFset * Math.Abs(Math.Cos(AZrad))

            Return New Node3D With {
                        .X = X + hz * Math.Cos(AlphaXYrad),
                        .Y = Y + hz * Math.Sin(AlphaXYrad),
                        .Z = Z + OFFset * Math.Sin(AZrad)}


        End Function


        Public Shared Function ReturnMidNode(ByRef n1 As Node3D, ByRef n2 As Node3D) As Node3D
            Return New Node3D With {.X = 0.5 * (n1.X + n2.X), .Y = 0.5 * (n1.Y + n2.Y), .Z = 0.5 * (n1.Z + n2.Z)}
        End Function
        ''' <summary>
        ''' Returns the first match found by NodesMatchPlan, or -1 for a null list, an empty list or
        ''' no match.
        ''' </summary>
        Public Shared Function FindNodeIndexInPathPlan(ByRef L As List(Of Node3D), ByRef n As Node3D, DoRound As Boolean) As Integer
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1


            For I = 0 To L.Count - 1
                If NodesMatchPlan(L(I), n, DoRound) = True Then Return I
            Next

            Return -1

        End Function
        ''' <summary>
        ''' Adds Node_DistancePlan between each pair of neighbours from i1 to i2; if i2 ≤ i1 the
        ''' result is 0, and any exception ends the loop and returns the total so far.
        ''' </summary>
        Public Shared Function PathLengthPlan(ByRef L As List(Of Node3D), ByRef i1 As Integer, ByRef i2 As Integer) As Double

            Try
                For I = i1 To i2 - 1
                    PathLengthPlan += Node_DistancePlan(L(I), L(I + 1))
                Next
            Catch ex As Exception
            End Try

        End Function
        ''' <summary>
        ''' Multiplies the point by a 3x3 matrix; all three new values come from the old coordinates
        ''' before any is stored, so the results do not mix old and new values.
        ''' </summary>
        Public Sub Rotate(rotationMatrix As Double(,))
            Dim newX As Double = rotationMatrix(0, 0) * Me.X + rotationMatrix(0, 1) * Me.Y + rotationMatrix(0, 2) * Me.Z
            Dim newY As Double = rotationMatrix(1, 0) * Me.X + rotationMatrix(1, 1) * Me.Y + rotationMatrix(1, 2) * Me.Z
            Dim newZ As Double = rotationMatrix(2, 0) * Me.X + rotationMatrix(2, 1) * Me.Y + rotationMatrix(2, 2) * Me.Z

            ' Update the coordinates of the current node
            Me.X = newX
            Me.Y = newY
            Me.Z = newZ
        End Sub
        ''' <summary>
        ''' Passes the point to Rotate_Coordinates with zero for the second and third arguments and
        ''' the plan angle in radians.
        ''' </summary>
        Public Sub RotatePlan(ByRef THETArad As Double)
            Rotate_Coordinates(Me, 0, 0, THETArad)
        End Sub

        ''' <summary>
        ''' Distance from the origin, which is the vector's magnitude when the node is used as a
        ''' direction.
        ''' </summary>
        Public Function Length() As Double
            Return Math.Sqrt((Math.Pow(X, 2) + Math.Pow(Y, 2) + Math.Pow(Z, 2)))
        End Function

    End Class



End Module
