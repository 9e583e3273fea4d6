' Holds slab data for a reinforced concrete model. Slab_Section carries one section's geometry,
' material strengths and rebar arrays. Slab_RC carries a rectangular slab with edge conditions,
' five sections, action arrays and corner points. Sections are read from XML, copied into other
' instances, scaled between unit systems and snapped to bars from a rebar table, while slabs are
' built with defaults and written to XML. Pass_Points must run after Lx, Ly and the four node
' indices are set, since it derives the corner coordinates from them.
Option Explicit On
Imports System.Xml

Partial Module MOD_RC_Slab

    Partial Public Class Slab_Section


        'Solaio (monodirezionale o bidirezionale tramite smf)


        '---------IN DEBUG MODE---------
        '-------------------------------

        Public Sub ReadSlabSectionXML(ByRef xL As XmlNode, ByRef MyVER As Double)
            ' e flags files with version 2 or lower, whose lengths are rescaled after all children
            ' have been read.
            Dim e As Boolean
            ' With On Error Resume Next, a child whose text fails to convert (for example
            ' non-numeric text for ConcMatIndex) leaves that field unchanged, and reading moves on
            ' to the next child.
            On Error Resume Next
            If (MyVER <= 2) Then e = True
            Dim xCLD As XmlNode
            ' Children are matched by local name and unknown names are ignored. If a name repeats,
            ' the last value wins, and fields with no matching child keep their current values.
            For Each xCLD In xL.ChildNodes
                Select Case xCLD.LocalName
                    Case "Name" : Name = xCLD.InnerText
                    Case "Type" : Type = xCLD.InnerText
                    Case "TypeString" : TypeStr = xCLD.InnerText
                    Case "Edge_Is_Fixed" : Edge_Is_Fixed = xCLD.InnerText
                    Case "h" : h = xCLD.InnerText
                    Case "d" : d = xCLD.InnerText
                    Case "Dx" : Dx = xCLD.InnerText
                    Case "Dy" : Dy = xCLD.InnerText
                    Case "Beff" : Beff = xCLD.InnerText
                    Case "C" : C = xCLD.InnerText
                    Case "Fc" : Fc = xCLD.InnerText
                    Case "Fy" : Fy = xCLD.InnerText
                    Case "Fcd" : Fcd = xCLD.InnerText
                    Case "Fyd" : Fyd = xCLD.InnerText
                    Case "ConcMatIndex" : ConcMatIndex = CInt(xCLD.InnerText)
                    Case "RebarMatIndex" : RebarMatIndex = CInt(xCLD.InnerText)
                End Select
            Next

            ' Rescaling runs after the loop, so it applies once whatever the child order. h is
            ' multiplied by 100 and d and C by 0.1, so h = 0.25 becomes 25 and d = 220 becomes 22;
            ' Dx, Dy and Beff are left as read.
            If (e = True) Then ' Converti da : [m] A [cm]

                h = h * 100
                d = d * (0.1)
                C = C * (0.1)


            End If


        End Sub

        ''' <summary>
        ''' Copies this section into S2 field by field, so S2 must already exist. Array fields get
        ''' new arrays in S2 with the same upper bound, filled element by element, so a later ReDim
        ''' on either side does not resize the other; a Nothing array stays Nothing.
        ''' </summary>
        Public Sub Copy(ByRef S2 As Slab_Section)
            Dim N As Integer
            Dim i As Integer
            S2.Name = Name
            S2.Type = Type
            S2.TypeStr = TypeStr



            S2.h = h
            S2.d = d
            S2.Dx = Dx
            S2.Dy = Dy
            S2.Beff = Beff
            S2.C = C
            S2.Edge_Is_Fixed = Edge_Is_Fixed
            S2.Direction = Direction

            S2.Fc = Fc
            S2.Fy = Fy
            S2.Fcd = Fcd
            S2.Fyd = Fyd
            S2.ConcMatIndex = ConcMatIndex
            S2.RebarMatIndex = RebarMatIndex

            '-------------------------------------
            If (Rx Is Nothing = True) Then
                S2.Rx = Nothing
            Else
                ' GetUpperBound gives the last index, so an array of 6 bars gives N = 5 and the
                ' loop copies indices 0 through 5.
                N = Rx.GetUpperBound(0)
                ReDim S2.Rx(N)
                For i = 0 To N
                    S2.Rx(i) = Rx(i)
                Next
            End If

            If (Ry Is Nothing = True) Then
                S2.Ry = Nothing
            Else
                N = Ry.GetUpperBound(0)
                ReDim S2.Ry(N)
                For i = 0 To N
                    S2.Ry(i) = Ry(i)
                Next
            End If

            '--------------------------------------

            '--------------IN DEBUG MODE -----------------
            '--------------------------------------------
            If (S_add Is Nothing = True) Then
                S2.S_add = Nothing
            Else
                N = S_add.GetUpperBound(0)
                ReDim S2.S_add(N)
                For i = 0 To N
                    S2.S_add(i) = S_add(i)
                Next
            End If

            If (S_x Is Nothing = True) Then
                S2.S_x = Nothing
            Else
                N = S_x.GetUpperBound(0)
                ReDim S2.S_x(N)
                For i = 0 To N
                    S2.S_x(i) = S_x(i)
                Next
            End If

            If (S_y Is Nothing = True) Then
                S2.S_y = Nothing
            Else
                N = S_y.GetUpperBound(0)
                ReDim S2.S_y(N)
                For i = 0 To N
                    S2.S_y(i) = S_y(i)
                Next
            End If


        End Sub

        ''' <summary>
        ''' Every length (h, d, Dx, Dy, Beff, C and the S_add, S_x, S_y arrays) is multiplied by U.D
        ''' and every stress by U.fc. For example, with U.D = 0.01, h = 25 becomes 0.25. Rounding,
        ''' when asked, comes after all scaling: U.rD decimals for lengths and U.rfc for stresses.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            'Da[N],[compression+] e [cm] 
            'A [N], [compression+] e [m]
            h = h * U.D
            d = d * U.D
            Dx = Dx * U.D
            Dy = Dy * U.D
            Beff = Beff * U.D
            C = C * U.D

            'SMF(bidirectional)
            MOD_Concrete.ModifyUnits_Rebar(Rx, U, DoRound)
            ' Both rebar arrays go through MOD_Concrete.ModifyUnits_Rebar with the same U and
            ' DoRound as the scalar fields.
            MOD_Concrete.ModifyUnits_Rebar(Ry, U, DoRound)


            Fc = Fc * U.fc
            Fy = Fy * U.fc
            Fcd = Fcd * U.fc
            Fyd = Fyd * U.fc
            ModMain.UnitsConvertArray(S_add, U.D, U.rD, DoRound)
            ModMain.UnitsConvertArray(S_x, U.D, U.rD, DoRound)
            ModMain.UnitsConvertArray(S_y, U.D, U.rD, DoRound)


            'ROUND
            If (DoRound = True) Then

                h = Math.Round(h, U.rD)
                d = Math.Round(d, U.rD)

                Dx = Math.Round(Dx, U.rD)
                Dy = Math.Round(Dy, U.rD)
                Beff = Math.Round(Beff, U.rD)



                C = Math.Round(C, U.rD)


                Fc = Math.Round(Fc, U.rfc)
                Fy = Math.Round(Fy, U.rfc)
                Fcd = Math.Round(Fcd, U.rfc)
                Fyd = Math.Round(Fyd, U.rfc)

            End If


        End Sub

        ''' <summary>
        ''' Replaces each bar in Rx and Ry in place with the bar that a throwaway ConcreteSection
        ''' picks from RBARS for mySTANDARD; a Nothing array is skipped. On Error Resume Next means
        ''' a failing lookup leaves that bar unchanged and the loop continues.
        ''' </summary>
        Public Sub PassClosestUSbars(ByRef RBARS() As MOD_Concrete.Rebar, ByRef mySTANDARD As Integer)
            On Error Resume Next
            Dim i As Integer
            Dim N As Integer
            Dim SECTION As New MOD_ConcreteSections.ConcreteSection(0)

            If (Rx Is Nothing = False) Then
                N = Rx.GetUpperBound(0)
                For i = 0 To N
                    Rx(i) = SECTION.ReturnClosestBar(Rx(i), RBARS, mySTANDARD)
                Next
            End If
            If (Ry Is Nothing = False) Then
                N = Ry.GetUpperBound(0)
                For i = 0 To N
                    Ry(i) = SECTION.ReturnClosestBar(Ry(i), RBARS, mySTANDARD)
                Next
            End If

        End Sub


        ''' <summary>
        ''' Math.Round without a mode rounds halves to the even number, so 2.5 becomes 2 and 3.5
        ''' becomes 4. Dx, Dy and Beff are not rounded here.
        ''' </summary>
        Public Sub RoundSectionToZeroDecimals()

            d = Math.Round(d, 0)
            h = Math.Round(h, 0)
            C = Math.Round(C, 0)

        End Sub



    End Class

    Partial Public Class Slab_RC


        'SLAB INPUT-------------------

        Public Const POS_CENTER As Integer = 0
        ''' <summary>
        ''' The POS_, At_ and Slab_Sec_ constants all run from 0 to 4 and match the five slots of
        ''' Sections.
        ''' </summary>
        Public Const POS_TOP As Integer = 1
        Public Const POS_BOT As Integer = 2
        Public Const POS_LEFT As Integer = 3
        Public Const POS_RIGHT As Integer = 4

        Public Type As Integer
        Public Lx As Double
        Public Ly As Double
        Public Sec_Index As Integer
        Public Name_Elem As String
        Public Node_index1 As Integer
        Public Node_index2 As Integer
        Public Node_index3 As Integer
        Public Node_index4 As Integer
        Public Loads_Defined_Slab As Boolean
        ''' <summary>
        ''' X_Edges takes the X_dir_ codes 0 to 3 and Y_Edges the Y_dir_ codes 4 to 7, so the two
        ''' ranges never overlap.
        ''' </summary>
        Public X_Edges As Integer
        Public Y_Edges As Integer
        ''' <summary>
        ''' Holds X_dir or Y_dir.
        ''' </summary>
        Public MainDirection As Integer
        Public MyPoly As New classPolygonSlice

        'SLAB SECTIONS (Each Slab Element Has 5: 1 Center  1 Main_Top   1 Main_Bot  1 Side_Top   1_Side_Bot
        Public Const At_Full As Integer = 0
        Public Const At_Top As Integer = 1
        Public Const At_Bot As Integer = 2
        Public Const At_Left As Integer = 3
        Public Const At_Right As Integer = 4
        Public Const Slab_Sec_Center As Integer = 0
        Public Const Slab_Sec_Top As Integer = 1
        Public Const Slab_Sec_Bot As Integer = 2
        Public Const Slab_Sec_Left As Integer = 3
        Public Const Slab_Sec_Right As Integer = 4
        Public Sections() As Slab_Section
        ''' <summary>
        ''' Four corners, indexed through the Node_index fields; Pass_Points rebuilds them.
        ''' </summary>
        Public Points() As Node3D = New Node3D(3) {}


        Public Const X_dir_all_fixed = 0
        Public Const X_dir_left_fixed_right_free = 1
        Public Const X_dir_left_free_right_fixed = 2
        Public Const X_dir_all_free = 3
        Public Const Y_dir_all_fixed = 4
        Public Const Y_dir_top_fixed_bot_free As Integer = 5
        Public Const Y_dir_top_free_bot_fixed As Integer = 6
        Public Const Y_dir_all_free As Integer = 7
        'FEM BOUNDARY CONDITIONS
        Public Const X_dir As Integer = 0
        Public Const Y_dir As Integer = 1
        ''' <summary>
        ''' One_way and Two_way share the values 0 and 1 with X_dir and Y_dir, so a stored integer
        ''' alone does not tell which set it belongs to.
        ''' </summary>
        Public Const One_way As Integer = 0
        Public Const Two_way As Integer = 1

        'SLAB CALCULATION IN CASE OF X_FIXED AND Y_FIXED WITH 5 SECTIONS (1 Only in case of FULL)
        Public Mx() As Double
        ''' <summary>
        ''' Mx, Myy, Vx and Vy each get three entries in New. WriteSlabToXML writes index 0 as left,
        ''' 1 as center and 2 as right, and fails if any array has fewer than three.
        ''' </summary>
        Public Myy() As Double
        Public Vx() As Double
        Public Vy() As Double
        Public DetailSec() As MOD_ConcreteDetailSection.ConcreteDetailedSection

        Public IsCalculated As Boolean = False
        Public Const Group_X_Straight As Integer = 0
        Public Const Group_X_Broken As Integer = 1
        Public Const Group_Y_Straight As Integer = 2
        Public Const Group_Y_Broken As Integer = 3
        Public Const Group_Extra_Top As Integer = 4
        Public Const Group_Extra_Bot As Integer = 5
        Public Const Group_Extra_Left As Integer = 6
        Public Const Group_Extra_Right As Integer = 7
        Public Const Group_X_Straight_CenterExtra As Integer = 8
        Public Const Group_Y_Straight_CenterExtra As Integer = 9

        ''' <summary>
        ''' Starts with one Slab_Reinforcement created in New.
        ''' </summary>
        Public Slab_Reinf() As Slab_Reinforcement


        ''' <summary>
        ''' Sets a 3 by 4 slab with fixed edges in both directions, five fresh sections and zeroed
        ''' actions. Pass_Points is called last so the corners use these values.
        ''' </summary>
        Public Sub New()

            Name_Elem = "Slab"
            Type = 1
            Lx = 3
            Ly = 4
            Sec_Index = 0
            Node_index1 = 0
            Node_index2 = 1
            Node_index3 = 2
            Node_index4 = 3
            X_Edges = X_dir_all_fixed
            Y_Edges = Y_dir_all_fixed
            MainDirection = X_dir


            ' ReDim Sections(4) makes five slots, 0 to 4, one per Slab_Sec_ constant.
            ReDim Sections(4)
            For i = 0 To 4
                Sections(i) = New Slab_Section()

            Next


            Loads_Defined_Slab = False


            ReDim Mx(2)
            ReDim Myy(2)
            ReDim Vx(2)
            ReDim Vy(2)
            For i = 0 To Mx.GetUpperBound(0)
                Mx(i) = 0
                Myy(i) = 0
                Vx(i) = 0
                Vy(i) = 0
            Next

            IsCalculated = False


            ReDim Slab_Reinf(0)
            Slab_Reinf(0) = New Slab_Reinforcement

            Pass_Points()

        End Sub


        ''' <summary>
        ''' Fills SL with N_slabs + 1 new slabs, indices 0 through N_slabs, replacing whatever SL
        ''' held. For example, N_slabs = 2 gives three slabs named "Slab 0", "Slab 1" and "Slab 2",
        ''' while a value of -1 gives an empty array.
        ''' </summary>
        Public Sub SetDefaultSlabs(ByRef SL() As Slab_RC, ByRef N_slabs As Integer)

            ReDim SL(N_slabs)
            For i = 0 To N_slabs

                SL(i) = New Slab_RC
                SL(i).Name_Elem = "Slab " & i.ToString
                SL(i).Type = 1
                SL(i).Lx = 3
                SL(i).Ly = 4
                SL(i).Sec_Index = 0

                SL(i).Node_index1 = 0
                SL(i).Node_index2 = 1
                SL(i).Node_index3 = 2
                SL(i).Node_index4 = 3
                SL(i).X_Edges = X_dir_all_fixed
                SL(i).Y_Edges = Y_dir_all_fixed
                SL(i).MainDirection = X_dir

                ' The five sections New created are replaced, then each is filled from
                ' Sections_Slabs(1) by Copy_Slab_Sections.
                ReDim SL(i).Sections(4)
                For j = 0 To 4
                    SL(i).Sections(j) = New Slab_Section()
                Next
                SL(0).IsCalculated = False
                For j = 0 To 4
                    Copy_Slab_Sections(Sections_Slabs(1), SL(i).Sections(j))
                Next


                SL(i).Loads_Defined_Slab = False
                ReDim SL(i).Mx(2)
                ReDim SL(i).Myy(2)
                ReDim SL(i).Vx(2)
                ReDim SL(i).Vy(2)

                For j = 0 To 2
                    SL(i).Mx(j) = 0
                    SL(i).Myy(j) = 0
                    SL(i).Vx(j) = 0
                    SL(i).Vy(j) = 0
                Next


                ' Corners are recomputed after Lx, Ly and the node indices are set. For Lx = 3 and
                ' Ly = 4 this gives the points (0,0), (3,0), (3,4) and (0,4).
                SL(i).Pass_Points()

            Next


        End Sub


        ''' <summary>
        ''' Builds four new corner nodes at Z = 0 on an Lx by Ly rectangle in the XY plane. Each
        ''' Node_index must lie in 0 to 3, or an index error is raised. Two equal indices make the
        ''' later With overwrite the earlier one, leaving one corner at the coordinates a new Node3D
        ''' starts with.
        ''' </summary>
        Public Sub Pass_Points()

            ReDim Points(3)
            For i = 0 To Points.GetUpperBound(0)
                Points(i) = New Node3D
                Points(i).Z = 0
            Next


            '------Def-----Rx----Ry

            'P0-------------P1
            '|                |
            'P3-------------P2
            With Points(Node_index1)
                .X = 0
                .Y = 0
            End With
            With Points(Node_index2)
                .X = Lx
                .Y = 0
            End With
            With Points(Node_index3)
                .X = Lx
                .Y = Ly
            End With
            With Points(Node_index4)
                .X = 0
                .Y = Ly
            End With


        End Sub


        ''' <summary>
        ''' Writes one Slab element with the given id attribute and closes it; the caller opens and
        ''' closes the surrounding document. Numbers and Booleans are turned into text by implicit
        ''' conversion.
        ''' </summary>
        Public Sub WriteSlabToXML(ByRef x As XmlWriter, ByRef id As String)

            x.WriteStartElement("Slab")
            x.WriteAttributeString("id", id)
            x.WriteElementString("Slab_Name", Name_Elem)
            x.WriteElementString("Type", Type)
            x.WriteElementString("Lx", Lx)
            x.WriteElementString("Ly", Ly)
            x.WriteElementString("Section_index", Sec_Index)
            x.WriteElementString("Loads_Defined_Slab", Loads_Defined_Slab)

            x.WriteElementString("Node_index1", Node_index1)
            x.WriteElementString("Node_index2", Node_index2)
            x.WriteElementString("Node_index3", Node_index3)
            x.WriteElementString("Node_index4", Node_index4)


            x.WriteElementString("X_Edges", X_Edges)
            x.WriteElementString("Y_Edges", Y_Edges)
            x.WriteElementString("MainDirection", MainDirection)

            'ACTIONS
            x.WriteElementString("Left_moment_x", Mx(0))
            x.WriteElementString("Center_moment_x", Mx(1))
            x.WriteElementString("Right_moment_x", Mx(2))

            x.WriteElementString("Left_shear_x", Vx(0))
            x.WriteElementString("Center_shear_x", Vx(1))
            x.WriteElementString("Right_shear_x", Vx(2))


            x.WriteElementString("Left_moment_y", Myy(0))
            x.WriteElementString("Center_moment_y", Myy(1))
            x.WriteElementString("Right_moment_y", Myy(2))
            x.WriteElementString("Left_shear_y", Vy(0))
            x.WriteElementString("Center_shear_y", Vy(1))
            x.WriteElementString("Right_shear_y", Vy(2))

            x.WriteElementString("Is_Calculated", IsCalculated)

            Dim i As Integer
            Dim N As Integer
            ' N_points is the upper bound (3 for four corners), not the count, so a reader must
            ' loop from 0 through N_points inclusive.
            N = Points.GetUpperBound(0)
            x.WriteElementString("N_points", N)
            For i = 0 To N


                x.WriteElementString("X_Point_" & i.ToString, Points(i).X)
                x.WriteElementString("Y_Point_" & i.ToString, Points(i).Y)
                x.WriteElementString("Z_Point_" & i.ToString, Points(i).Z)


            Next

            ' Closes the Slab element opened at the start, so every child written above sits
            ' inside it.
            x.WriteEndElement()


        End Sub


    End Class

End Module
