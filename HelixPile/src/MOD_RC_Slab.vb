' Holds reinforced-concrete slab data in module-level arrays of sections and slab elements. It
' writes them to XML, reads them back, and deep-copies sections, slabs and their reinforcement.
' Each writer emits a count element holding the array's upper bound, then one child per item. Each
' section is followed by its own Rx and Ry elements. The readers size their arrays from that count
' and attach each Rx or Ry to the section read just before it, so write order is part of the
' format. The Slab_Section class draws its defaults from the shared Rebars, Concrete and
' RebarSteel tables, which must be filled before any section is constructed.
Option Explicit On
Option Infer Off
Imports System.Math
Imports System.Xml
Partial Module MOD_RC_Slab
    ''' <summary>
    ''' Position codes for a slab location, numbered 0 to 4.
    ''' </summary>
    Public Const SLAB_POS_CENTER As Integer = 0
    Public Const SLAB_POS_TOP As Integer = 1
    Public Const SLAB_POS_BOT As Integer = 2
    Public Const SLAB_POS_LEFT As Integer = 3
    Public Const SLAB_POS_RIGHT As Integer = 4

    ''' <summary>
    ''' Module-wide store of slab sections; WriteSlabSectionsToXML takes a parameter of the same
    ''' name, which hides this field inside that method.
    ''' </summary>
    Public Sections_Slabs() As Slab_Section
    ''' <summary>
    ''' Slab elements written by WriteSlabsToXML; Nothing means no slabs and yields an upper bound
    ''' of -1 in the file.
    ''' </summary>
    Public Elements_Slabs()
    ''' <summary>
    ''' Filled by SetDefaultSlabReinfStrings with eight entries at indexes 0 to 7.
    ''' </summary>
    Public SlabReinforcementDescritions() As String

    ''' <summary>
    ''' Display texts for the sixteen support layouts, in the same order as the Slab_Section type
    ''' constants 0 to 15, so Slab_Fixed_All pairs with this first string.
    ''' </summary>
    Public Slab_Fixed_All_Str As String = "Slab with all edges fixed"
    Public Slab_Free_bot_Str As String = "Slab with bottom edge free"
    Public Slab_Free_right_Str As String = "Slab with right edge free"
    Public Slab_Free_top_Str As String = "Slab with top edge free"
    Public Slab_Free_left_Str As String = "Slab with left edge free"
    Public Slab_Free_right_bot_Str As String = "Slab with right and bottom edges free"
    Public Slab_Free_right_top_Str As String = "Slab with right and top edges free"
    Public Slab_Free_left_top_Str As String = "Slab with left and top edges free"
    Public Slab_Free_left_bot_Str As String = "Slab with left and bottom edges free"
    Public Slab_Free_top_bot_Str As String = "Slab with top and bottom edges free"
    Public Slab_Free_left_right_Str As String = "Slab with left and right edges free"
    Public Slab_Fixed_left_Str As String = "Slab with left edge fixed"
    Public Slab_Fixed_bot_Str As String = "Slab with bottom edge fixed"
    Public Slab_Fixed_right_Str As String = "Slab with right edge fixed"
    Public Slab_Fixed_top_Str As String = "Slab with top edge fixed"
    Public Slab_Free_All_Str As String = "Slab with all edges free"

    'set the language strings
    Public Sub SLAB_PopulateLanguageStrings()
    End Sub

    ''' <summary>
    ''' Writes every section in the given array inside one Slab_Sections element. The count element
    ''' carries the upper bound, not the length: three sections write 2 and Nothing writes -1, and
    ''' ReadSlabSectionsXML turns either back into an array of the same size with ReDim.
    ''' </summary>
    Public Sub WriteSlabSectionsToXML(ByRef x As Xml.XmlWriter, ByRef id As String, ByRef Sections_Slabs() As Slab_Section)
        Dim i As Integer
        Dim UB As Integer
        x.WriteStartElement("Slab_Sections")
        x.WriteAttributeString("id", "All")
        'write total slab Sections number 
        If Sections_Slabs Is Nothing Then
            UB = -1
        Else
            UB = Sections_Slabs.GetUpperBound(0)
        End If
        x.WriteElementString("Number_of_Slab_Sections", CStr(UB))
        ' go through all slab sections and save them in tree
        If UB >= 0 Then
            For i = 0 To UB
                ' Each section is followed at once by its Rx and Ry elements as siblings, which is
                ' the order the reader relies on to attach rebars to the right section.
                Sections_Slabs(i).WriteSlabSectionToXML(x, i)
                WriteRebarsOfSlabsToXML(x, i, Sections_Slabs(i))
            Next i
        End If
        x.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Rebuilds the section array from a Slab_Sections node. Under On Error Resume Next any failing
    ''' statement is skipped and reading goes on, so a malformed child leaves a gap or default data
    ''' instead of stopping the load. SC is cleared first, so without a count element every later
    ''' assignment fails and SC stays Nothing. MyVER is only handed on to each section's reader.
    ''' </summary>
    Public Sub ReadSlabSectionsXML(ByRef xL As XmlNode, ByRef SC() As Slab_Section, ByRef MyVER As Double)
        On Error Resume Next
        Dim xNod As XmlNode
        SC = Nothing
        Dim i As Integer
        Dim n As Integer = -1
        For Each xNod In xL.ChildNodes
            Select Case xNod.LocalName
                Case "Number_of_Slab_Sections"
                    ' The stored value is an upper bound: 2 gives ReDim SC(2), three slots, and -1
                    ' gives an empty array.
                    i = CInt(xNod.InnerText)
                    ReDim SC(i)
                Case "Slab_Section"
                    ' n counts the Slab_Section nodes seen so far and is the index that the
                    ' following Rx and Ry nodes write into.
                    n = n + 1
                    SC(n) = New Slab_Section
                    SC(n).ReadSlabSectionXML(xNod, MyVER)
                Case "Rx"
                    ' Only the first rebar of each direction is restored. An Rx node ahead of any
                    ' section has n = -1, so the index fails and the node is skipped.
                    ReadRebarsXML(xNod, SC(n).Rx(0))
                Case "Ry"
                    ReadRebarsXML(xNod, SC(n).Ry(0))
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Writes only Rx(0) and Ry(0), each in its own element, passing ids 0 and 1 and the tag
    ''' Rebar_steel; further entries in Rx or Ry are not saved. SC.Rx and SC.Ry must hold at least
    ''' one element.
    ''' </summary>
    Public Sub WriteRebarsOfSlabsToXML(ByRef x As Xml.XmlWriter, ByRef id As String, ByRef SC As Slab_Section)
        x.WriteStartElement("Rx")
        x.WriteAttributeString("id", "All")
        WriteRebarToXML(x, CStr(0), SC.Rx(0), "Rebar_steel")
        x.WriteEndElement()
        x.WriteStartElement("Ry")
        x.WriteAttributeString("id", "All")
        WriteRebarToXML(x, CStr(1), SC.Ry(0), "Rebar_steel")
        x.WriteEndElement()
    End Sub

    'Copies Slab section
    Public Sub Copy_Slab_Sections(ByRef S1 As Slab_Section, ByRef S2 As Slab_Section)
        ' Copies one section field by field into another existing instance. S2's three spacing
        ' arrays are resized to S1's upper bounds before the copy loops below, so the index ranges
        ' match.
        Dim i As Integer
        Dim n_add As Integer
        Dim nX As Integer
        Dim nY As Integer
        Try
            ' If S_add, S_x or S_y is Nothing, GetUpperBound throws and control lands in the
            ' Catch, which also gives S1 one-element arrays so that index 0 can be read.
            n_add = S1.S_add.GetUpperBound(0)
            nX = S1.S_x.GetUpperBound(0)
            nY = S1.S_y.GetUpperBound(0)
        Catch ex As Exception
            ' On this path n_add is 0, so only S_add(0) is copied and S2.S_add is cut to one
            ' element.
            n_add = 0
            nX = 0
            nY = 0
            SlabResetReinforcementLayers_RC(S1, 0, 0, 0)
        End Try
        ' The resize uses Preserve, so S2 entries beyond the new bound are dropped and the
        ' remaining ones are overwritten by the loops below.
        SlabResetReinforcementLayers_RC(S2, n_add, nX, nY)
        S2.Name = S1.Name
        S2.Dx = S1.Dx
        S2.Dy = S1.Dy
        S2.Beff = S1.Beff
        S2.S_MaxPermitted = S1.S_MaxPermitted
        S2.Type = S1.Type
        S2.h = S1.h
        S2.d = S1.d
        S2.C = S1.C
        S2.Direction = S1.Direction
        S2.Edge_Is_Fixed = S1.Edge_Is_Fixed
        S2.Type = S1.Type
        S2.TypeStr = S1.TypeStr
        ' The rebar arrays are rebuilt at S1's size and filled four fields at a time (D, Ast,
        ' Standard, Name); a Nothing array in S1 stays Nothing in S2.
        If S1.Rx Is Nothing Then
            S2.Rx = Nothing
        Else
            Dim UB As Integer = S1.Rx.GetUpperBound(0)
            ReDim S2.Rx(UB)
            For i = 0 To UB
                S2.Rx(i).D = S1.Rx(i).D
                S2.Rx(i).Ast = S1.Rx(i).Ast
                S2.Rx(i).Standard = S1.Rx(i).Standard
                S2.Rx(i).Name = S1.Rx(i).Name
            Next i
        End If
        If S1.Ry Is Nothing Then
            S2.Ry = Nothing
        Else
            Dim UB As Integer = S1.Ry.GetUpperBound(0)
            ReDim S2.Ry(UB)
            For i = 0 To UB
                S2.Ry(i).D = S1.Ry(i).D
                S2.Ry(i).Ast = S1.Ry(i).Ast
                S2.Ry(i).Standard = S1.Ry(i).Standard
                S2.Ry(i).Name = S1.Ry(i).Name
            Next i
        End If

        For i = 0 To n_add
            S2.S_add(i) = S1.S_add(i)
        Next i
        For i = 0 To nX
            S2.S_x(i) = S1.S_x(i)
        Next i
        For i = 0 To nY
            S2.S_y(i) = S1.S_y(i)
        Next i
        ' Material indexes and strengths are copied as stored, not looked up again in the material
        ' tables.
        S2.RebarMatIndex = S1.RebarMatIndex
        S2.ConcMatIndex = S1.ConcMatIndex
        S2.Fc = S1.Fc
        S2.Fy = S1.Fy
        S2.Fcd = S1.Fcd
        S2.Fyd = S1.Fyd
    End Sub

    'Resets Slab reinforcement layers
    Public Sub SlabResetReinforcementLayers_RC(ByRef S As Slab_Section, ByRef n_add As Integer, ByRef nX As Integer, ByRef nY As Integer)
        ' Clamps each bound to at least 0 and writes it back through ByRef, then resizes the three
        ' spacing arrays with Preserve. Example: S_x holding 4 values with nX = 1 keeps the first
        ' two; nX = -3 becomes 0 and keeps one. New slots start at 0.
        n_add = Max(n_add, 0)
        nX = Max(nX, 0)
        nY = Max(nY, 0)
        ReDim Preserve S.S_add(n_add)
        ReDim Preserve S.S_x(nX)
        ReDim Preserve S.S_y(nY)
    End Sub

    ''' <summary>
    ''' Writes the module-level Elements_Slabs inside a Slabs element, using the same upper-bound
    ''' count convention as the section writer.
    ''' </summary>
    Public Sub WriteSlabsToXML(ByRef x As XmlWriter, ByRef id As String)
        Dim i As Integer
        Dim UB As Integer
        x.WriteStartElement("Slabs")
        If Elements_Slabs Is Nothing Then
            UB = -1
        Else
            UB = Elements_Slabs.GetUpperBound(0)
        End If
        x.WriteElementString("Number_of_Slabs", CStr(UB))
        If UB >= 0 Then
            For i = 0 To UB
                ' Each element writes itself with its index as the id.
                Elements_Slabs(i).WriteSlabToXML(x, i)
            Next i
        End If
        x.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Mirrors ReadSlabSectionsXML for slab elements: it clears SC, sizes it from Number_of_Slabs
    ''' and fills the slots in document order. Because errors are skipped, a Slab node beyond the
    ''' declared count is dropped, and missing ones leave Nothing slots.
    ''' </summary>
    Public Sub ReadSlabsXML(ByRef xL As XmlNode, ByRef SC() As Slab_RC)
        On Error Resume Next
        Dim xNod As XmlNode
        SC = Nothing
        Dim i As Integer
        Dim n As Integer = -1
        For Each xNod In xL.ChildNodes
            Select Case xNod.LocalName
                Case "Number_of_Slabs"
                    i = CInt(xNod.InnerText)
                    ReDim SC(i)
                Case "Slab"
                    n = n + 1
                    SC(n) = New Slab_RC
                    SC(n).ReadSlabXML(xNod)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Deep-copies one slab into another existing instance. Sections are rebuilt as new objects
    ''' through Copy_Slab_Sections, and reinforcement through Copy_Slab_Reinforcements. S1.Sections,
    ''' Slab_Reinf, Mx, Myy, Vx and Vy must all be non-Nothing.
    ''' </summary>
    Public Sub Copy_Slab_RC(ByRef S1 As Slab_RC, ByRef S2 As Slab_RC)
        S2.Type = S1.Type
        S2.Lx = S1.Lx
        S2.Ly = S1.Ly
        S2.Loads_Defined_Slab = S1.Loads_Defined_Slab
        Dim i As Integer
        Dim UBSecs As Integer = S1.Sections.GetUpperBound(0)
        S2.Node_index1 = S1.Node_index1
        S2.Node_index2 = S1.Node_index2
        S2.Node_index3 = S1.Node_index3
        S2.Node_index4 = S1.Node_index4
        S2.X_Edges = S1.X_Edges
        S2.Y_Edges = S1.Y_Edges
        S2.MainDirection = S1.MainDirection
        S2.Sec_Index = S1.Sec_Index
        ReDim S2.Sections(UBSecs)
        For i = 0 To UBSecs
            S2.Sections(i) = New Slab_Section
            Copy_Slab_Sections(S1.Sections(i), S2.Sections(i))
        Next i
        Copy_Slab_Reinforcements(S1.Slab_Reinf, S2.Slab_Reinf)
        S2.IsCalculated = S1.IsCalculated
        ' Mx, Myy, Vx and Vy are copied into S2's existing arrays without resizing, so each S2
        ' array must be at least as long as S1's, or the index goes out of range.
        Dim UBmx As Integer = S1.Mx.GetUpperBound(0)
        Dim UBmy As Integer = S1.Myy.GetUpperBound(0)
        Dim UBVx As Integer = S1.Vx.GetUpperBound(0)
        Dim UBVy As Integer = S1.Vy.GetUpperBound(0)
        For i = 0 To UBmx
            S2.Mx(i) = S1.Mx(i)
        Next i
        For i = 0 To UBmy
            S2.Myy(i) = S1.Myy(i)
        Next i
        For i = 0 To UBVx
            S2.Vx(i) = S1.Vx(i)
        Next i
        For i = 0 To UBVy
            S2.Vy(i) = S1.Vy(i)
        Next i

        ' Exactly four corner points are rebuilt as new Node3D objects with copied X, Y and Z.
        ' S1.Points needs at least four entries, and any extra ones are not carried over.
        ReDim S2.Points(3)
        For i = 0 To 3
            S2.Points(i) = New Node3D
            S2.Points(i).X = S1.Points(i).X
            S2.Points(i).Y = S1.Points(i).Y
            S2.Points(i).Z = S1.Points(i).Z
        Next i
    End Sub

    ' Sets default slab reinforcement strings
    Public Sub SetDefaultSlabReinfStrings(ByRef SlabReinforcementDescritions() As String)
        ' Replaces the passed array with eight texts: straight and inclined bars per direction at
        ' 0 to 3, then extra bars on the top, bottom, left and right edges at 4 to 7.
        ReDim SlabReinforcementDescritions(7)
        SlabReinforcementDescritions(0) = "X-Direction straight reinforcement"
        SlabReinforcementDescritions(1) = "X-Direction inclined reinforcement"
        SlabReinforcementDescritions(2) = "Y-Direction straight reinforcement"
        SlabReinforcementDescritions(3) = "Y-Direction inclined reinforcement"
        SlabReinforcementDescritions(4) = "Extra reinforcement on top edge (Y-Direction)"
        SlabReinforcementDescritions(5) = "Extra reinforcement on bottom edge (Y-Direction)"
        SlabReinforcementDescritions(6) = "Extra reinforcement on left edge (X-Direction)"
        SlabReinforcementDescritions(7) = "Extra reinforcement on right edge (X-Direction)"
    End Sub

    ''' <summary>
    ''' Copies every field of one bar from SR1 into SR2: its lengths, group, placement flags and
    ''' point list.
    ''' </summary>
    Public Sub Copy_SL_Reinf(ByRef SR1 As Slab_Reinforcement, ByVal SR2 As Slab_Reinforcement)
        SR2.R = SR1.R
        SR2.L1 = SR1.L1
        SR2.L2 = SR1.L2
        SR2.L3 = SR1.L3
        SR2.L4 = SR1.L4
        SR2.L5 = SR1.L5
        SR2.L = SR1.L
        SR2.Group = SR1.Group

        Dim i As Integer
        ' SR2.Points is resized to SR1's bound and each slot is filled from the matching SR1
        ' point; SR1.Points must not be Nothing.
        Dim UB As Integer = SR1.Points.GetUpperBound(0)
        ReDim SR2.Points(UB)
        For i = 0 To UB
            SR2.Points(i) = New Node3D
            SR2.Points(i) = SR1.Points(i)
        Next i
        SR2.Is_Inclined = SR1.Is_Inclined
        SR2.Dist = SR1.Dist
        SR2.Distanse = SR1.Distanse
        SR2.Is_Extra = SR1.Is_Extra
        SR2.IsDefined = SR1.IsDefined
        SR2.Is_X_direction = SR1.Is_X_direction
        SR2.Place = SR1.Place
        SR2.Is_main = SR1.Is_main
    End Sub

    ''' <summary>
    ''' Resizes SR2 to SR1's upper bound and fills each slot with a new Slab_Reinforcement copied
    ''' from SR1, which discards the target's earlier contents. SR1 must not be Nothing.
    ''' </summary>
    Public Sub Copy_Slab_Reinforcements(ByRef SR1() As Slab_Reinforcement, ByRef SR2() As Slab_Reinforcement)
        Dim i As Integer
        Dim UB As Integer = SR1.GetUpperBound(0)
        ReDim SR2(UB)
        For i = 0 To UB
            SR2(i) = New Slab_Reinforcement
            Copy_SL_Reinf(SR1(i), SR2(i))
        Next
    End Sub

    'Creates number of identical bars Arrays
    Public Sub CreatNumberOfIdenticalBarsArray(ByRef SlabReinfs() As Slab_Reinforcement, ByRef N_Bars_X_Array() As Integer, ByRef N_Bars_Y_Array() As Integer)
        ' Counts how many bars fall in each reinforcement group, per direction. CreateGroupArrays
        ' supplies the group ids, and each count scans all of SlabReinfs matching on Group alone,
        ' so bars of either direction that share an id are counted. Example: X bars in groups 1, 1
        ' and 2, plus a Y bar in group 3; if groupX comes back as {1, 2}, N_Bars_X_Array becomes
        ' {2, 1}.
        Dim groupX() As Integer = Nothing
        Dim groupY() As Integer = Nothing
        Dim j As Integer
        Dim i As Integer
        CreateGroupArrays(SlabReinfs, groupX, groupY)
        ' Unlike CreateGroupArrays, this line needs SlabReinfs to be non-Nothing.
        Dim L As Integer = SlabReinfs.GetUpperBound(0)
        ' With no bars in a direction, that output array is left as the caller passed it.
        If Not groupX Is Nothing Then
            Dim ublidar As Integer = groupX.GetUpperBound(0)
            ReDim N_Bars_X_Array(ublidar)
            For j = 0 To ublidar
                N_Bars_X_Array(j) = 0
                For i = 0 To L
                    If SlabReinfs(i).Group = groupX(j) Then
                        N_Bars_X_Array(j) = N_Bars_X_Array(j) + 1
                    End If
                Next i
            Next j
        End If
        If Not groupY Is Nothing Then
            Dim ublidar As Integer = groupY.GetUpperBound(0)
            ReDim N_Bars_Y_Array(ublidar)
            For j = 0 To ublidar
                N_Bars_Y_Array(j) = 0
                For i = 0 To L
                    If SlabReinfs(i).Group = groupY(j) Then
                        N_Bars_Y_Array(j) = N_Bars_Y_Array(j) + 1
                    End If
                Next i
            Next j
        End If
    End Sub

    'Creates Rebar Groups
    Public Sub CreateGroupArrays(ByRef SlabReinfs() As Slab_Reinforcement, ByRef X_dir_Groups() As Integer, ByRef Y_dir_groups() As Integer)
        ' Splits the bars by Is_X_direction, appends each bar's Group to the X or Y list, then
        ' hands each non-empty list to Array_removeDuplicates. The lists grow one slot at a time
        ' from index 0 with ReDim Preserve, so a caller's non-Nothing array is overwritten from
        ' the start. An array with no bars in its direction comes back unchanged;
        ' CreatNumberOfIdenticalBarsArray passes Nothing.
        Dim i As Integer
        Dim GroupX As Integer = -1
        Dim GroupY As Integer = -1
        If SlabReinfs IsNot Nothing Then
            For i = 0 To SlabReinfs.GetUpperBound(0)
                If SlabReinfs(i).Is_X_direction = True Then
                    GroupX = GroupX + 1                                 ' increase X direction Number of bars
                    ReDim Preserve X_dir_Groups(GroupX)
                    X_dir_Groups(GroupX) = SlabReinfs(i).Group
                Else
                    GroupY = GroupY + 1                                 ' increse Y direction Number of bars
                    ReDim Preserve Y_dir_groups(GroupY)
                    Y_dir_groups(GroupY) = SlabReinfs(i).Group
                End If
            Next i
            If Not X_dir_Groups Is Nothing Then
                Array_removeDuplicates(X_dir_Groups)
            End If
            If Not Y_dir_groups Is Nothing Then
                Array_removeDuplicates(Y_dir_groups)
            End If
        End If
    End Sub

    ' Copies node3C
    Public Sub Copy_Node3DC(ByRef N1 As Node3D, ByRef N2 As Node3D)
        ' Copies the coordinates field by field into N2, which must already exist.
        N2.X = N1.X
        N2.Y = N1.Y
        N2.Z = N1.Z
    End Sub


#Region "Structures"

    Partial Public Class Slab_Section
        ' Slabs
        Public Name As String
        ''' <summary>
        ''' Type holds one of the layout codes 0 to 15 declared below, and TypeStr is set alongside
        ''' it to the matching module text.
        ''' </summary>
        Public Type As Integer
        Public TypeStr As String
        Public h As Double
        Public d As Double
        Public Dx As Double
        Public Dy As Double
        Public Beff As Double
        ''' <summary>
        ''' Rx and Ry hold rebars per direction; only element 0 is written to and read from XML.
        ''' </summary>
        Public Rx() As Rebar
        Public Ry() As Rebar
        Public C As Double
        Public Edge_Is_Fixed As Boolean
        Public Direction As Integer
        Public Fc As Double
        Public Fy As Double
        Public Fcd As Double
        Public Fyd As Double
        Public ConcMatIndex As Integer
        Public RebarMatIndex As Integer
        ''' <summary>
        ''' Spacing arrays sized by SlabResetReinforcementLayers_RC; the constructor and the
        ''' defaults give each one element.
        ''' </summary>
        Public S_add() As Double
        Public S_x() As Double
        Public S_y() As Double
        Public S_MaxPermitted As Double
        ''' <summary>
        ''' Each edge state uses 0 for fixed and 1 for free, the same pair for all four edges.
        ''' </summary>
        Public Const Slab_Edge_Top_Fixed As Integer = 0
        Public Const Slab_Edge_Top_Free As Integer = 1
        Public Const Slab_Edge_Bot_Fixed As Integer = 0
        Public Const Slab_Edge_Bot_Free As Integer = 1
        Public Const Slab_Edge_Left_Fixed As Integer = 0
        Public Const Slab_Edge_Left_Free As Integer = 1
        Public Const Slab_Edge_Right_Fixed As Integer = 0
        Public Const Slab_Edge_Right_Free As Integer = 1
        ''' <summary>
        ''' Support layouts numbered 0 to 15, in the same order as the module's display strings.
        ''' </summary>
        Public Const Slab_Fixed_All As Integer = 0
        Public Const Slab_Free_bot As Integer = 1
        Public Const Slab_Free_right As Integer = 2
        Public Const Slab_Free_top As Integer = 3
        Public Const Slab_Free_left As Integer = 4
        Public Const Slab_Free_right_bot As Integer = 5
        Public Const Slab_Free_right_top As Integer = 6
        Public Const Slab_Free_left_top As Integer = 7
        Public Const Slab_Free_left_bot As Integer = 8
        Public Const Slab_Free_top_bot As Integer = 9
        Public Const Slab_Free_left_right As Integer = 10
        Public Const Slab_Fixed_left As Integer = 11
        Public Const Slab_Fixed_bot As Integer = 12
        Public Const Slab_Fixed_right As Integer = 13
        Public Const Slab_Fixed_top As Integer = 14
        Public Const Slab_Free_All As Integer = 15
        ''' <summary>
        ''' Defaults are all edges fixed, the first Rebars entry in both directions, and the first
        ''' concrete and rebar steel. Fcd and Fyd are set equal to Fc and Fy, with no factor
        ''' applied. Concrete, RebarSteel and Rebars must each hold at least one entry before any
        ''' section is created.
        ''' </summary>
        Public Sub New()
            Me.Name = "Slab Section"
            Me.h = 0.2
            Me.d = 150
            Me.C = 50
            Me.Beff = 1
            Me.Type = Slab_Fixed_All
            Me.TypeStr = Slab_Fixed_All_Str
            ReDim Me.Rx(0)
            Me.Rx(0) = Rebars(0)
            Me.Edge_Is_Fixed = True
            ReDim Me.Ry(0)
            Me.Ry(0) = Rebars(0)
            Me.Dx = 0
            ReDim Me.S_add(0)
            Me.S_add(0) = 0
            ReDim Me.S_x(0)
            Me.S_x(0) = 0
            ReDim Me.S_y(0)
            Me.S_y(0) = 0
            Me.Direction = 0
            Me.RebarMatIndex = 0
            Me.ConcMatIndex = 0
            Me.Fc = Concrete(Me.ConcMatIndex).Fc
            Me.Fy = RebarSteel(Me.RebarMatIndex).Ft(0)
            Me.Fcd = Concrete(Me.ConcMatIndex).Fc
            Me.Fyd = RebarSteel(Me.RebarMatIndex).Ft(0)
        End Sub

        ' Sets default Slab Sections
        Public Sub SetDefaultSlabSectionsRC(ByRef SL() As Slab_Section)
            ' Replaces SL with three default sections of h 15, 17 and 20, with d 10, 12 and 15 and
            ' cover 5. Both rebar directions use Rebars(Slab_Fixed_right), index 13, so Rebars
            ' needs at least 14 entries. The interim RebarMatIndex of 1 requires at least two
            ' RebarSteel entries while the fields are filled.
            Dim i As Integer
            ReDim SL(2)
            For i = 0 To 2
                SL(i) = New Slab_Section
                SL(i).RebarMatIndex = 1
            Next i
            ' Slab section 0
            SL(0).Name = "Slab section: h= 15cm"
            SL(0).h = 15
            SL(0).d = 10
            SL(0).C = 5
            SL(0).Beff = 1
            SL(0).Dx = 0
            SL(0).Dy = 0
            SL(0).Edge_Is_Fixed = True
            SL(0).Type = 0
            SL(0).TypeStr = Slab_Fixed_All_Str
            SL(0).Direction = 0
            ReDim SL(0).Rx(0)
            SL(0).Rx(0) = Rebars(Slab_Fixed_right)
            ReDim SL(0).Ry(0)
            SL(0).Ry(0) = Rebars(Slab_Fixed_right)
            ReDim SL(0).S_add(0)
            SL(0).S_add(0) = 0
            ReDim SL(0).S_x(0)
            SL(0).S_x(0) = 0
            ReDim SL(0).S_y(0)
            SL(0).S_y(0) = 0
            SL(0).ConcMatIndex = 0
            SL(0).Fc = Concrete(SL(0).ConcMatIndex).Fc
            SL(0).Fy = RebarSteel(SL(0).RebarMatIndex).Ft(0)
            SL(0).Fcd = Concrete(SL(0).ConcMatIndex).Fc
            SL(0).Fyd = RebarSteel(SL(0).RebarMatIndex).Ft(0)
            ' Slab section 1
            SL(1).Name = "Slab section: h= 17cm"
            SL(1).h = 17
            SL(1).d = 12
            SL(1).C = 5
            SL(1).Beff = 1
            SL(1).Edge_Is_Fixed = True
            SL(1).Type = 0
            SL(1).TypeStr = Slab_Fixed_All_Str
            SL(1).Direction = 0
            ReDim SL(1).Rx(0)
            SL(1).Rx(0) = Rebars(Slab_Fixed_right)
            ReDim SL(1).Ry(0)
            SL(1).Ry(0) = Rebars(Slab_Fixed_right)
            ReDim SL(1).S_add(0)
            SL(1).S_add(0) = 0
            ReDim SL(1).S_x(0)
            SL(1).S_x(0) = 0
            ReDim SL(1).S_y(0)
            SL(1).S_y(0) = 0
            SL(1).ConcMatIndex = 0
            ' Sections 1 and 2 read their materials through SL(0)'s indexes, which at this point
            ' equal their own (0 and 1).
            SL(1).Fc = Concrete(SL(0).ConcMatIndex).Fc
            SL(1).Fy = RebarSteel(SL(0).RebarMatIndex).Ft(0)
            SL(1).Fcd = Concrete(SL(0).ConcMatIndex).Fc
            SL(1).Fyd = RebarSteel(SL(0).RebarMatIndex).Ft(0)
            ' Slab section 2
            SL(2).Name = "Slab section: h= 20cm"
            SL(2).h = 20
            SL(2).d = 15
            SL(2).C = 5
            SL(2).Beff = 1
            SL(2).Type = 0
            SL(2).TypeStr = Slab_Fixed_All_Str
            SL(2).Direction = 0
            ReDim SL(2).Rx(0)
            SL(2).Rx(0) = Rebars(Slab_Fixed_right)
            ReDim SL(2).Ry(0)
            SL(2).Ry(0) = Rebars(Slab_Fixed_right)
            ReDim SL(2).S_add(0)
            SL(2).S_add(0) = 0
            ReDim SL(2).S_x(0)
            SL(2).S_x(0) = 0
            ReDim SL(2).S_y(0)
            SL(2).S_y(0) = 0
            SL(2).Edge_Is_Fixed = True
            SL(2).ConcMatIndex = 0
            SL(2).Fc = Concrete(SL(0).ConcMatIndex).Fc
            SL(2).Fy = RebarSteel(SL(0).RebarMatIndex).Ft(0)
            SL(2).Fcd = Concrete(SL(0).ConcMatIndex).Fc
            SL(2).Fyd = RebarSteel(SL(0).RebarMatIndex).Ft(0)

            For i = 0 To SL.GetUpperBound(0)
                ' The cap is 2, or the last steel index when fewer exist. An upper bound of 5
                ' gives 2, and 1 gives 1. Fy and Fyd are then taken again from the chosen steel.
                SL(i).RebarMatIndex = System.Math.Min(2, Project3D.RebarSteel.GetUpperBound(0))
                SL(i).Fy = RebarSteel(SL(i).RebarMatIndex).Ft(0)
                SL(i).Fyd = RebarSteel(SL(i).RebarMatIndex).Ft(0)
            Next i
        End Sub


        ''' <summary>
        ''' Writes the scalar properties under a Slab_Section element with the given id. Rebars,
        ''' spacing arrays, Direction and S_MaxPermitted are not written here; the rebars follow as
        ''' sibling elements from WriteRebarsOfSlabsToXML. CStr formats the Double values with the
        ''' current culture.
        ''' </summary>
        Public Sub WriteSlabSectionToXML(ByRef x As XmlWriter, ByRef id As String)

            x.WriteStartElement("Slab_Section")
            x.WriteAttributeString("id", id)

            x.WriteElementString("Name", Me.Name)
            x.WriteElementString("Type", CStr(Me.Type))
            x.WriteElementString("TypeString", Me.TypeStr)
            x.WriteElementString("Edge_Is_Fixed", CStr(Me.Edge_Is_Fixed))
            x.WriteElementString("h", CStr(Me.h))
            x.WriteElementString("d", CStr(Me.d))
            x.WriteElementString("Dx", CStr(Me.Dx))
            x.WriteElementString("Dy", CStr(Me.Dy))
            x.WriteElementString("Beff", CStr(Me.Beff))
            x.WriteElementString("C", CStr(Me.C))
            x.WriteElementString("Fc", CStr(Me.Fc))
            x.WriteElementString("Fy", CStr(Me.Fy))
            x.WriteElementString("Fcd", CStr(Me.Fcd))
            x.WriteElementString("Fyd", CStr(Me.Fyd))
            x.WriteElementString("ConcMatIndex", CStr(Me.ConcMatIndex))
            x.WriteElementString("RebarMatIndex", CStr(Me.RebarMatIndex))

            x.WriteEndElement()
        End Sub

    End Class

#End Region

End Module
