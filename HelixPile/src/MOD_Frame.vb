''' <summary>
''' Saves and restores frame joints and per-item Frame_External_Resistance values as XML, copies
''' them, and converts their units. Throughout, each count written is an array upper bound, with -1
''' for Nothing, and readers pass it straight to ReDim. A joint's beam and column links are
''' index/IsAtEnd pairs, written as numbered element names after their count element. The
''' array-level methods of Frame_External_Resistance are instance methods that work on the array
''' passed in, not on the object they are called on.
''' </summary>
Module MOD_Frame
    Public Frame_Analysis_Type As Integer
    Public Const Frame_Analysis_ProvideMrd As Integer = 0
    Public Const Frame_Analysis_ProvideAst As Integer = 1
    Public Const Frame_Analysis_ProvideLoads As Integer = 2


    ''' <summary>
    ''' Writes the program-wide Joints array; the wrapper's id attribute is always the fixed text
    ''' All, and the id argument is not written.
    ''' </summary>
    Public Sub WriteJointsToXML(ByRef x As Xml.XmlWriter, ByRef id As String)

        x.WriteStartElement("Joints")
        x.WriteAttributeString("id", "All")

        Dim cc As Integer
        ' This is an upper bound, not a count: three joints give N = 2 and no array gives -1, and
        ' Number_of_Joints stores that value.
        Dim N As Integer = If(Joints Is Nothing = True, -1, Joints.GetUpperBound(0))

        'number of joints
        x.WriteElementString("Number_of_Joints", N)

        If N >= 0 Then
            For cc = 0 To N
                ' Each joint's array position becomes its id attribute.
                Joints(cc).WriteJointToXML(x, cc)
            Next
        End If

        x.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Rebuilds a joint array from a Joints element. SC is cleared first, so without a
    ''' Number_of_Joints child the caller gets Nothing, and On Error Resume Next skips any failing
    ''' statement instead of stopping.
    ''' </summary>
    Public Sub ReadJointssXML(ByRef xL As Xml.XmlNode, ByRef SC() As Joint)

        On Error Resume Next

        SC = Nothing
        Dim N As Integer
        Dim Ncc As Integer = -1

        For Each xCh As Xml.XmlNode In xL.ChildNodes
            Select Case xCh.LocalName
                Case "Number_of_Joints"
                    N = CInt(xCh.InnerText)
                    ' ReDim with the stored upper bound: 2 gives three slots and -1 gives an empty
                    ' array. This must come before any Joint child, which is the order the writer
                    ' uses.
                    ReDim SC(N)
                Case "Joint"
                    ' Joints are placed in document order; their id attributes are not read.
                    Ncc += 1
                    SC(Ncc) = New Joint
                    SC(Ncc).ReadJointXML(xCh)
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Copies J1 into J2 field by field. J2 gets a new Node3D instance, and the connection arrays
    ''' are rebuilt entry by entry; MemberConnection is a structure, so each entry is copied by
    ''' value. When an array of J1 is Nothing, J2 keeps whatever array it already had.
    ''' </summary>
    Public Sub Copy_Joints(ByRef J1 As Joint, ByRef J2 As Joint)
        J2.Name = J1.Name
        J2.Joint_node = New Node3D
        Copy_Node3D(J1.Joint_node, J2.Joint_node)
        J2.Is_External_joint = J1.Is_External_joint
        J2.Max_bar_diameter = J1.Max_bar_diameter
        Dim cc As Integer

        If J1.Beam_indexes IsNot Nothing Then
            Dim N2 = J1.Beam_indexes.GetUpperBound(0)
            ReDim J2.Beam_indexes(N2)
            For cc = 0 To N2
                J2.Beam_indexes(cc) = J1.Beam_indexes(cc)
            Next
        End If

        If J1.Column_indexes IsNot Nothing Then
            Dim N2 = J1.Column_indexes.GetUpperBound(0)
            ReDim J2.Column_indexes(N2)
            For cc = 0 To N2
                J2.Column_indexes(cc) = J1.Column_indexes(cc)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Αντιστοιχίζει ένα κόμβο δομήσιμου πλαισίου σε κατασκευαστικά στοιχεία
    ''' </summary>
    Public Class Joint
        Public Name As String = "Joint"
        ''' <summary>
        ''' A new joint starts with one zeroed entry rather than Nothing.
        ''' </summary>
        Public Beam_indexes(0) As MemberConnection '' o arithmos toy kombou sto pinaka doka
        Public Column_indexes(0) As MemberConnection '' o arithmos toy kombou sto pinaka dokwn

        Public Joint_node As New Node3D 'mpori kai null na einai an einai eksoterikos
        Public Is_External_joint As Boolean = False
        Public Max_bar_diameter As Double = 90

        ''' <summary>
        ''' Writes one Joint element. Callers pass an Integer position, which is converted to String
        ''' for id, and Doubles and Booleans become text by implicit conversion, which ReadJointXML
        ''' parses back with CDbl and CBool.
        ''' </summary>
        Public Sub WriteJointToXML(ByRef x As Xml.XmlWriter, ByRef id As String)

            x.WriteStartElement("Joint")
            x.WriteAttributeString("id", id)

            'name
            x.WriteElementString("Name", Name)

            'Joint_node
            x.WriteElementString("Joint_node_x", Joint_node.X)
            x.WriteElementString("Joint_node_y", Joint_node.Y)
            x.WriteElementString("Joint_node_z", Joint_node.Z)

            'Is_External_joint
            x.WriteElementString("Is_External_joint", Is_External_joint)

            'Max_bar_diameter
            x.WriteElementString("Max_bar_diameter", Max_bar_diameter)

            'Beam_indexes
            Dim cc As Integer
            Dim Nx As Integer
            If Beam_indexes IsNot Nothing Then
                ' The count element holds the upper bound, and each entry then becomes two
                ' elements named by its position: two beams write beam_indexes_index0,
                ' beam_indexes_IsAtEnd0, beam_indexes_index1 and beam_indexes_IsAtEnd1.
                Nx = Beam_indexes.GetUpperBound(0)
                x.WriteElementString("number_of_beam_indexes", Nx)
                For cc = 0 To Nx
                    x.WriteElementString("beam_indexes_index" & cc, CStr(Beam_indexes(cc).index))
                    x.WriteElementString("beam_indexes_IsAtEnd" & cc, CStr(Beam_indexes(cc).IsAtEnd))
                Next
            Else
                ' -1 marks a Nothing array.
                x.WriteElementString("number_of_beam_indexes", CStr(-1))
            End If

            'Column_indexes
            If Column_indexes IsNot Nothing Then
                Nx = Column_indexes.GetUpperBound(0)
                x.WriteElementString("number_of_Column_indexes", Nx)
                For cc = 0 To Nx
                    x.WriteElementString("column_indexes_index" & cc, CStr(Column_indexes(cc).index))
                    x.WriteElementString("column_indexes_IsAtEnd" & cc, CStr(Column_indexes(cc).IsAtEnd))
                Next
            Else
                x.WriteElementString("number_of_Column_indexes", CStr(-1))
            End If

            x.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Fills this joint from a Joint element, one child at a time. On Error Resume Next skips
        ''' any failing statement, such as text that won't convert, and leaves that field at its
        ''' prior value.
        ''' </summary>
        Public Sub ReadJointXML(ByRef xL As Xml.XmlNode)

            On Error Resume Next

            ' Both bounds start at 0, so before a count element is seen the blocks below still run
            ' with one slot and can fill entry 0.
            Dim Beam_LB As Integer
            Dim Col_LB As Integer

            For Each xCh As Xml.XmlNode In xL.ChildNodes
                Select Case xCh.LocalName
                    'name
                    Case "Name" : Name = xCh.InnerText

                    'Joint_node
                    Case "Joint_node_x" : Joint_node.X = CDbl(xCh.InnerText)
                    Case "Joint_node_y" : Joint_node.Y = CDbl(xCh.InnerText)
                    Case "Joint_node_z" : Joint_node.Z = CDbl(xCh.InnerText)

                    'Is_External_joint
                    Case "Is_External_joint" : Is_External_joint = CBool(xCh.InnerText)

                    'Beam_indexes
                    Case "number_of_beam_indexes" : Beam_LB = CInt(xCh.InnerText)

                    'Column_indexes
                    Case "number_of_Column_indexes" : Col_LB = CInt(xCh.InnerText)

                    'Max_bar_diameter
                    Case "Max_bar_diameter" : Max_bar_diameter = CDbl(xCh.InnerText)

                End Select

                'Beam_indexes
                If Beam_LB > -1 Then
                    ' This runs after every child, not just after the count. The array is resized
                    ' to the last count read, keeping earlier entries, and the child's name is
                    ' then tested against each numbered name; with count 1, beam_indexes_index1
                    ' sets entry 1. A count of -1 skips the block, so the array is not resized.
                    ReDim Preserve Beam_indexes(Beam_LB)
                    Dim cc As Integer
                    For cc = 0 To Beam_LB
                        Select Case xCh.LocalName
                            ' An array element of a structure is a variable, so its field is
                            ' changed in place.
                            Case "beam_indexes_index" & cc : Beam_indexes(cc).index = CInt(xCh.InnerText)
                            Case "beam_indexes_IsAtEnd" & cc : Beam_indexes(cc).IsAtEnd = CBool(xCh.InnerText)
                        End Select
                    Next
                End If

                'Column_indexes
                If Col_LB > -1 Then
                    ' Columns use the same scheme, matched by the lowercase column_ prefix, while
                    ' their count element is number_of_Column_indexes.
                    ReDim Preserve Column_indexes(Col_LB)
                    Dim cc As Integer
                    For cc = 0 To Col_LB
                        Select Case xCh.LocalName
                            Case "column_indexes_index" & cc : Column_indexes(cc).index = CInt(xCh.InnerText)
                            Case "column_indexes_IsAtEnd" & cc : Column_indexes(cc).IsAtEnd = CBool(xCh.InnerText)
                        End Select
                    Next
                End If
            Next

        End Sub

        ''' <summary>
        ''' Converts the node, if there is one, and the bar diameter; the diameter is only scaled by
        ''' U.Dmm and is never rounded, whatever DoRound says.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)

            If Joint_node IsNot Nothing Then Joint_node.ModifyUnits(U, DoRound)

            Max_bar_diameter *= U.Dmm

        End Sub

        Public Structure MemberConnection
            Dim index As Integer
            Dim IsAtEnd As Boolean
        End Structure

    End Class

    ''' <summary>
    ''' Αντίσταση δομήσιμου πλαισίου
    ''' </summary>
    Public Class Frame_External_Resistance

        Public Mrd_Top As Double
        Public Mrd_Bot As Double

        ''' <summary>
        ''' ID is the item's array position, which Read_From_Xml uses to place it.
        ''' </summary>
        Public Sub Write_To_XML(ByRef x As Xml.XmlWriter, ID As Integer)
            x.WriteStartElement("Frame_resistance")
            x.WriteAttributeString("id", ID)
            x.WriteElementString("Mrd_Top", Mrd_Top)
            x.WriteElementString("Mrd_Bot", Mrd_Bot)
            x.WriteEndElement()
        End Sub

        Public Sub ReadFromXML(ByRef xL As Xml.XmlNode)

            On Error Resume Next

            For Each xCh As Xml.XmlNode In xL.ChildNodes
                Select Case xCh.LocalName
                    Case "Mrd_Top" : Mrd_Top = CDbl(xCh.InnerText)
                    Case "Mrd_Bot" : Mrd_Bot = CDbl(xCh.InnerText)
                End Select
            Next

        End Sub

        ''' <summary>
        ''' F2 is ByRef, so a caller that passes Nothing receives the new instance.
        ''' </summary>
        Public Sub CopyTo(ByRef F2 As Frame_External_Resistance)

            If F2 Is Nothing Then F2 = New Frame_External_Resistance
            F2.Mrd_Bot = Mrd_Bot
            F2.Mrd_Top = Mrd_Top

        End Sub

        ''' <summary>
        ''' Writes the whole array F, not this object. Items holds the upper bound, with -1 for
        ''' Nothing.
        ''' </summary>
        Public Sub Write_To_XML(ByRef x As Xml.XmlWriter, ByRef F() As Frame_External_Resistance, ByRef ID As String)

            x.WriteStartElement("Frame_External_Resistance")
            x.WriteAttributeString("id", ID)

            'Frame_resistance
            Dim cc As Integer
            Dim N As Integer = -1
            If F IsNot Nothing Then N = F.GetUpperBound(0)

            x.WriteElementString("Items", N)

            If N >= 0 Then
                For cc = 0 To N
                    F(cc).Write_To_XML(x, cc)
                Next
            End If

            x.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Unlike the joint reader this has no error suppression, so Items must come before any
        ''' Frame_resistance child, and an id outside 0 to Items throws. A negative Items sets F to
        ''' Nothing, and a later Frame_resistance then fails on F(ID).
        ''' </summary>
        Public Sub Read_From_Xml(ByRef xL As Xml.XmlNode, ByRef F() As Frame_External_Resistance)
            For Each xM As Xml.XmlNode In xL.ChildNodes
                Select Case xM.LocalName
                    Case "Items"
                        Dim l As Integer = CInt(xM.InnerText)
                        If l >= 0 Then
                            ReDim F(l)
                        Else
                            F = Nothing
                        End If

                    Case "Frame_resistance"
                        ' Placement follows the id attribute, not document order, so once Items is
                        ' read the items can come in any order.
                        Dim ID As Integer = CInt(xM.Attributes("id").Value)
                        F(ID) = New Frame_External_Resistance
                        F(ID).ReadFromXML(xM)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Scales both values by U.M and, when DoRound is True, rounds them to U.rM decimal places
        ''' with the default round-half-to-even of Math.Round: 2.5 at zero places becomes 2.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)

            Mrd_Bot *= U.M
            Mrd_Top *= U.M

            If DoRound = True Then
                Mrd_Bot = Math.Round(Mrd_Bot, U.rM)
                Mrd_Top = Math.Round(Mrd_Top, U.rM)
            End If

        End Sub

        ''' <summary>
        ''' Nothing arrays and Nothing entries are skipped, so an array that Read_From_Xml only
        ''' partly filled still converts.
        ''' </summary>
        Public Sub ModifyUnits(ByRef F() As Frame_External_Resistance, ByRef U As UnitConversion, ByRef DoRound As Boolean)

            If F IsNot Nothing Then
                For i As Integer = 0 To F.GetUpperBound(0)
                    If F(i) IsNot Nothing Then F(i).ModifyUnits(U, DoRound)
                Next
            End If

        End Sub

    End Class


End Module
