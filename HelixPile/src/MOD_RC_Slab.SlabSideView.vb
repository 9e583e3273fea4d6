' Reads a reinforced-concrete slab from XML, sizes and draws its side view with dimensions and one
' bar line per reinforcement group, builds the slab's detailed design sections, and tabulates its
' bar sets for a grid. The drawing methods share one world-to-pixel mapping:
' SetScaleAndInfoSideView returns the scale and writes the visible window into the
' ProjectInformation, and DrawSideView_Slab needs that same scale and window to turn Points and
' bar coordinates into pixels. GenerateLongBarGrid fills a DataGridView from the string table that
' PopulateLongBarTable builds from Slab_Reinf.
Imports DevExpress.Utils.MVVM.Services
Imports HelixPile.MOD_ConcreteDetailSection
Imports HelixPile.MODeta_Data
Imports HelixPile.MODprojectInfo
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Module MOD_RC_Slab

    Partial Public Class Slab_RC

        'rectabgle

        'Masive slabs

        'Reinforcement

        Public Sub ReadSlabXML(ByRef xL As Xml.XmlNode)
            ' Any failed conversion or bad array access is skipped and reading goes on with the
            ' next statement, so a malformed node leaves that field at its previous value instead
            ' of stopping the load.
            On Error Resume Next

            Dim xW As Xml.XmlNode
            Dim indexP As Integer
            Dim N_Points As Integer

            For Each xW In xL.ChildNodes
                Select Case xW.LocalName
                    Case "Slab_Name"
                        Me.Name_Elem = xW.InnerText
                    Case "Type"
                        Me.Type = CInt(xW.InnerText)
                    Case "Lx"
                        Me.Lx = CDbl(xW.InnerText)
                    Case "Ly"
                        Me.Ly = CDbl(xW.InnerText)
                    Case "Section_index"
                        Me.Sec_Index = CInt(xW.InnerText)
                    Case "Loads_Defined_Slab"
                        Me.Loads_Defined_Slab = CBool(xW.InnerText)
                    Case "Node_index1"
                        Me.Node_index1 = CInt(xW.InnerText)
                    Case "Node_index2"
                        Me.Node_index2 = CInt(xW.InnerText)
                    Case "Node_index3"
                        Me.Node_index3 = CInt(xW.InnerText)
                    Case "Node_index4"
                        Me.Node_index4 = CInt(xW.InnerText)
                    Case "X_Edges"
                        Me.X_Edges = CInt(xW.InnerText)
                    Case "Y_Edges"
                        Me.Y_Edges = CInt(xW.InnerText)
                    Case "MainDirection"
                        Me.MainDirection = CInt(xW.InnerText)
                    Case "Is_Calculated"
                        Me.IsCalculated = CBool(xW.InnerText)
                    Case "Left_moment_x"
                        ' Each of Mx, Vx, Myy and Vy holds three values: index 0 is the left end,
                        ' 1 the centre and 2 the right end.
                        Me.Mx(0) = CDbl(xW.InnerText)
                    Case "Center_moment_x"
                        Me.Mx(1) = CDbl(xW.InnerText)
                    Case "Right_moment_x"
                        Me.Mx(2) = CDbl(xW.InnerText)

                    Case "Left_shear_x"
                        Me.Vx(0) = CDbl(xW.InnerText)
                    Case "Center_shear_x"
                        Me.Vx(1) = CDbl(xW.InnerText)
                    Case "Right_shear_x"
                        Me.Vx(2) = CDbl(xW.InnerText)

                    Case "Left_moment_y"
                        Me.Myy(0) = CDbl(xW.InnerText)
                    Case "Center_moment_y"
                        Me.Myy(1) = CDbl(xW.InnerText)
                    Case "Right_moment_y"
                        Me.Myy(2) = CDbl(xW.InnerText)


                    Case "Left_shear_y"
                        Me.Vy(0) = CDbl(xW.InnerText)
                    Case "Center_shear_y"
                        Me.Vy(1) = CDbl(xW.InnerText)
                    Case "Right_shear_y"
                        Me.Vy(2) = CDbl(xW.InnerText)


                    Case "N_points"
                        N_Points = CInt(xW.InnerText)
                        ' The array runs from 0 to N_Points, so it holds N_Points + 1 nodes, and
                        ' every existing point is replaced.
                        ReDim Points(N_Points)
                        For indexP = 0 To N_Points
                            Points(indexP) = New Node3D
                        Next
                End Select
                ' Each child is also checked against every point tag, so the N_points node must
                ' come before the X_Point_/Y_Point_/Z_Point_ nodes; coordinates read earlier are
                ' matched against index 0 alone.
                For indexP = 0 To N_Points
                    Select Case xW.LocalName
                        Case "X_Point_" & CStr(indexP)
                            Points(indexP).X = CDbl(xW.InnerText)
                        Case "Y_Point_" & CStr(indexP)
                            Points(indexP).Y = CDbl(xW.InnerText)
                        Case "Z_Point_" & CStr(indexP)
                            Points(indexP).Z = CDbl(xW.InnerText)
                    End Select
                Next
            Next
        End Sub

        ''' <summary>
        ''' Returns pixels per length unit and writes the world window (Top, Left, Bottom, Right)
        ''' into MyG, which DrawSideView_Slab then uses for its mapping.
        ''' </summary>
        Public Function SetScaleAndInfoSideView(ByRef Width As Integer, ByRef Height As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Offset As Integer,
                                                ByRef MyG As MODprojectInfo.ProjectInformation) As Double

            Dim W As Double
            Dim H As Double
            Dim Scl As Double

            Dim Scl1 As Double
            Dim Scl2 As Double

            Dim Center As Double
            Dim xC As Double

            ' Usable drawing size in pixels, after the origin shift and an Offset margin on both
            ' sides.
            W = Width - Xo - (Offset * 2)
            H = Height - Yo - (Offset * 2)

            Scl1 = W / Me.Lx
            Scl2 = H / Me.Ly

            ' The smaller scale is used so the whole slab fits both ways: Width 500, Height 400,
            ' Xo = Yo = 0, Offset 50, Lx 4, Ly 2 gives 400/4 = 100 and 300/2 = 150, so the scale
            ' is 100.
            Scl = Math.Min(Scl2, Scl1)

            Center = Me.Ly
            xC = Me.Lx / 2

            ' The window starts Offset pixels beyond the slab on the top and left; with the
            ' numbers above, Top = 2.5, Left = -0.5, Bottom = 2.5 - 4 = -1.5 and Right = -0.5 + 5
            ' = 4.5.
            MyG.Top = Center + (Offset / Scl)
            MyG.Left = -Offset / Scl
            MyG.Bottom = MyG.Top - ((Height - Yo) / Scl)
            MyG.Right = MyG.Left + ((Width - Xo) / Scl)

            Return Scl

        End Function

        ''' <summary>
        ''' Maps the bar height range onto Wpixel pixels, for example 60 pixels over Zmax 0.3 and
        ''' Zmin 0 gives 200.
        ''' </summary>
        Public Function SetReinforcementSlab_Scale(ByRef Wpixel As Integer, ByRef Zmax As Double, ByRef Zmin As Double) As Double

            Dim Scl As Double = 1

            If Zmax - Zmin = 0 Then 'This part will set the scale to 1 if all the reinforcement has the same z
                Scl = 1
            Else
                Scl = Wpixel / (Zmax - Zmin)
            End If

            Return Scl

        End Function

        Public Sub DrawSideView_Slab(ByRef g As Graphics, ByRef SCL As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As MODprojectInfo.ProjectInformation,
                                     ByRef OptPlotShearPos As Boolean, ByRef OptPlotLongBars As Boolean)


            Dim scale As Double = 1

            Dim X1, Y1, X2, Y2 As Integer
            Dim index As Integer

            scale = SCL


            Pass_Points()

            ' World to pixel: x is measured from MyG.Left and y downward from MyG.Top, because
            ' screen y grows downward.
            X1 = CInt(Xo + (Points(0).X - MyG.Left) * SCL)
            Y1 = CInt(Yo + (MyG.Top - Points(0).Y) * SCL)

            Dim MyPath As New Drawing2D.GraphicsPath

            ' Joins the points in array order into one outline, and CloseFigure adds the edge from
            ' the last point back to the first.
            For index = 1 To Points.GetUpperBound(0)

                X2 = CInt(Xo + (Points(index).X - MyG.Left) * SCL)
                Y2 = CInt(Yo + (MyG.Top - Points(index).Y) * SCL)

                MyPath.AddLine(X1, Y1, X2, Y2)

                X1 = X2
                Y1 = Y2

            Next

            MyPath.CloseFigure()

            scale = SCL
            g.FillPath(Brushes.LightGray, MyPath)
            g.DrawPath(Pens.DarkGray, MyPath)

            ' Points(3) and Points(2) are read here, so the outline needs at least four points;
            ' the edge from 3 to 2 gets the Lx dimension and the edge from 0 to 3 gets the Ly
            ' dimension.
            X1 = CInt(Xo + (Points(3).X - MyG.Left) * SCL)
            Y1 = CInt(Yo + (MyG.Top - Points(3).Y) * SCL)
            X2 = CInt(Xo + (Points(2).X - MyG.Left) * SCL)
            Y2 = CInt(Yo + (MyG.Top - Points(2).Y) * SCL)

            DrawDimension(g, X1, Y1, X2, Y2, 10, -10, CStr(Math.Round(Me.Lx, 3)) & " " & GeneralInfo.UnitL, Color.Black, MyFontMedium)

            X1 = CInt(Xo + (Points(0).X - MyG.Left) * SCL)
            Y1 = CInt(Yo + (MyG.Top - Points(0).Y) * SCL)
            X2 = CInt(Xo + (Points(3).X - MyG.Left) * SCL)
            Y2 = CInt(Yo + (MyG.Top - Points(3).Y) * SCL)

            DrawDimension(g, X1, Y1, X2, Y2, 10, -10, CStr(Math.Round(Me.Ly, 3)) & " " & GeneralInfo.UnitL, Color.Black, MyFontMedium)

            'Rebar section
            Dim IsXgroup() As Integer
            Dim IsYGroup() As Integer

            CreateGroupArrays(Slab_Reinf, IsXgroup, IsYGroup)

            Dim IP As Integer
            Dim IB As Integer
            Dim MaxPoint As Integer
            Dim Maxgroup As Integer

            Dim pen As Pen = New Pen(Color.Black)

            Dim DescriptionText As String

            ' Both limits start at 0, so the bar height range always includes 0 even when every
            ' bar lies above or below it.
            Dim Zmax As Double = 0
            Dim Zmin As Double = 0


            If Slab_Reinf Is Nothing Then

                MaxPoint = -1
            Else

                MaxPoint = Slab_Reinf.GetUpperBound(0)

                For IB = 0 To MaxPoint
                    For IP = 0 To Slab_Reinf(IB).Points.GetUpperBound(0)
                        Zmax = Math.Max(Slab_Reinf(IB).Points(IP).Z, Zmax)
                        Zmin = Math.Min(Slab_Reinf(IB).Points(IP).Z, Zmin)
                    Next
                Next

            End If
            Dim Margin As Integer
            Dim CurrentShift As Integer

            ' With no reinforcement the pen is disposed before the early exit, since the normal
            ' dispose at the end is skipped.
            If Slab_Reinf Is Nothing Then
                MaxPoint = -1
                pen.Dispose()
                Exit Sub
            Else

                Margin = 20

                MaxPoint = Slab_Reinf.GetUpperBound(0)

                CurrentShift = 0
                If IsXgroup IsNot Nothing Then

                    Maxgroup = IsXgroup.GetUpperBound(0)

                    ' For each X group, only the first bar of that group running in X is drawn,
                    ' because Exit For leaves the search after it.
                    For IP = 0 To Maxgroup
                        For IB = 0 To MaxPoint
                            If Slab_Reinf(IB).Group = IsXgroup(IP) And Slab_Reinf(IB).Is_X_direction = True Then

                                DescriptionText = Slab_Reinf(IB).R.Name & "/" & Slab_Reinf(IB).Distanse

                                If Slab_Reinf(IB).Is_Extra = True Then
                                    ' An extra layer is pushed by two section depths on top of the
                                    ' shift left by the previous group.
                                    CurrentShift = CurrentShift + (2 * Sections(0).d * scale * GeneralInfo.ConvDX)
                                Else
                                    IB = IB 'The first layer for group is always placed at the surface
                                End If

                                ' X-direction bars are shifted in y by -CurrentShift, while
                                ' Y-direction bars below are shifted in x.
                                DrawSlabReinforcementLine(g, Slab_Reinf(IB), Xo, Yo, MyG, SCL, scale, 0, -CurrentShift, -1, pen, True, False, True, DescriptionText)

                                CurrentShift = 0
                                For IC = 0 To Slab_Reinf(IB).Points.GetUpperBound(0)
                                    ' After drawing, the shift becomes the bar's highest point
                                    ' above Zmin in pixels, but at least Margin (20), and is
                                    ' carried to the next X group.
                                    CurrentShift = Math.Max(((Slab_Reinf(IB).Points(IC).Z - Zmin) * scale * GeneralInfo.ConvDX), CurrentShift)
                                Next
                                CurrentShift = Math.Max(CurrentShift, Margin)
                                Exit For
                            End If
                        Next IB
                    Next IP
                End If

                If IsYGroup IsNot Nothing Then

                    Maxgroup = IsYGroup.GetUpperBound(0)

                    For IP = 0 To Maxgroup
                        ' Each Y group starts from one section depth of shift instead of a value
                        ' carried from the previous group.
                        CurrentShift = Sections(0).d * scale * GeneralInfo.ConvDX
                        For IB = 0 To MaxPoint
                            If Slab_Reinf(IB).Group = IsYGroup(IP) And Slab_Reinf(IB).Is_X_direction = False Then

                                DescriptionText = Slab_Reinf(IB).R.Name & "/" & Slab_Reinf(IB).Distanse

                                If Slab_Reinf(IB).Is_Extra = True Then
                                    CurrentShift = CurrentShift + (Sections(0).d * scale * 2 * GeneralInfo.ConvDX)
                                Else
                                    IB = IB 'The first layer for group is always placed at the surface
                                End If

                                DrawSlabReinforcementLine(g, Slab_Reinf(IB), Xo, Yo, MyG, SCL, scale, CurrentShift, 0, -1, pen, True, True, False, DescriptionText)

                                CurrentShift = Sections(0).d * scale * GeneralInfo.ConvDX
                                For IC = 0 To Slab_Reinf(IB).Points.GetUpperBound(0)
                                    CurrentShift = Math.Max(((Slab_Reinf(IB).Points(IC).Z - Zmin) * scale), CurrentShift)
                                Next
                                CurrentShift = Math.Max(CurrentShift, Margin)
                                Exit For
                            End If
                        Next IB
                    Next IP
                End If
            End If
            pen.Dispose()
        End Sub

        ''' <summary>
        ''' Builds a DX by DY rectangle centred on the origin and hands it to classPolygonSlice,
        ''' with the smaller side as the last size argument.
        ''' </summary>
        Public Sub SetFromRectangle_Slab(ByRef S As Slab_Section, ByRef DY As Double, ByRef DX As Double,
                                         ByRef OptSetReinforcement As Boolean, ByRef OptReSlice As Boolean)
            Dim Lx As Double
            Dim Ly As Double

            Dim MaxDimention As Double

            Dim Xc() As Double
            Dim Yc() As Double

            Dim NX As Integer

            Lx = DX / 2
            Ly = DY / 2

            MaxDimention = 2 * Math.Min(Lx, Ly)

            ReDim Xc(3)
            ReDim Yc(3)

            ' Corners run top-left, top-right, bottom-right, bottom-left; DX 4 and DY 2 give (-2,
            ' 1), (2, 1), (2, -1), (-2, -1) and a MaxDimention of 2.
            Xc(0) = -Lx
            Yc(0) = Ly
            Xc(1) = Lx
            Yc(1) = Ly
            Xc(2) = Lx
            Yc(2) = -Ly
            Xc(3) = -Lx
            Yc(3) = -Ly

            NX = Xc.GetUpperBound(0)

            MyPoly = New classPolygonSlice(Xc, Yc, 0, MaxDimention, OptReSlice)

            If OptSetReinforcement = True Then

            End If

        End Sub

        ''' <summary>
        ''' Builds one ConcreteDetailedSection per entry of Me.Sections, replacing any earlier
        ''' DetailSec array.
        ''' </summary>
        Public Sub Generate_DetailedSections_Slabs(ByRef MySEC() As Slab_Section, ByRef Typ As Integer, ByRef OptReslice As Boolean, ByRef RCS As RCsolver, ByRef CurrentConcreteCode As Integer, ByRef P3 As Project3D_Deep)

            Dim n As Integer
            Dim IndexSec As Integer

            n = Me.Sections.GetUpperBound(0)

            ReDim Me.DetailSec(n)

            Dim PointLoad As New PointLoading

            Dim AuxIndex As Object
            Dim kt As Double
            ' kt depends only on the general settings and the chosen code, so it is worked out
            ' once before the loop.
            kt = RCS.Return_kt(GeneralInfo, ConcreteCodes(CurrentConcreteCode))


            For IndexSec = 0 To n
                Me.DetailSec(IndexSec) = New ConcreteDetailedSection
                ' Every section takes its concrete and steel strengths from the same catalogue
                ' entry MySEC(Me.Sec_Index), not from an entry per section index.
                Me.Sections(IndexSec).Fcd = RCS.Return_Fcd(MySEC(Me.Sec_Index).Fc,
                           ConcreteCodes(CurrentConcreteCode).gConc,
                           ConcreteCodes(CurrentConcreteCode).acc, kt)
                Me.Sections(IndexSec).Fyd = RCS.Return_Fyd(ConcreteCodes(CurrentConcreteCode), MySEC(Me.Sec_Index).Fy, ConcreteCodes(CurrentConcreteCode).gSteel, Project3D.GeneralInfo)

                Me.Sections(IndexSec).ConcMatIndex = MySEC(Me.Sec_Index).ConcMatIndex
                Me.Sections(IndexSec).RebarMatIndex = MySEC(Me.Sec_Index).RebarMatIndex
                Me.Sections(IndexSec).Type = MySEC(Me.Sec_Index).Type

                ' Material indices, type and design strengths are set first, since
                ' SetFromSlabSection receives the filled Slab_Section.
                Me.DetailSec(IndexSec).SetFromSlabSection(Me.Sections(IndexSec), Me.DetailSec(IndexSec).Incline, True, OptReslice,
                                                          True, AuxIndex, RCS.GeneralMode, P3)
            Next


        End Sub


        Public Sub GenerateLongBarGrid(ByRef D As Windows.Forms.DataGridView, ByRef RCS As RCsolver)

            ' Errors in building or showing the table are skipped, so the grid may be left empty
            ' or partly filled.
            On Error Resume Next

            D.Rows.Clear()

            Dim MyTable(,) As String

            Call PopulateLongBarTable(MyTable, Slab_Reinf, True, RCS)

            Call GenerateGridFromStringNoRowHeader(D, MyTable, True)

        End Sub

        ''' <summary>
        ''' Fills s as s(column, row) with five columns: set number, description, bar count, bar
        ''' name and length in millimetres; when L is Nothing, s is left as passed in.
        ''' </summary>
        Public Sub PopulateLongBarTable(ByRef s(,) As String, ByRef L() As Slab_Reinforcement, optAddHeaders As Boolean, ByRef RCS As RCsolver)

            Dim upper As Integer
            If L Is Nothing Then
                upper = -1
            Else
                upper = L.GetUpperBound(0)
            End If

            Dim I As Integer
            Dim index As Integer

            Dim Xg As Integer
            Dim Yg As Integer

            Dim MaxX As Integer
            Dim MaxY As Integer

            Dim IsXgroup() As Integer
            Dim IsYGroup() As Integer

            Dim No_X_Identical() As Integer
            Dim No_Y_Identical() As Integer
            Dim RowOffset As Integer = 0

            index = -1 'reset group marker
            MaxX = -1

            If Not L Is Nothing Then

                Call CreateGroupArrays(L, IsXgroup, IsYGroup)
                Call CreatNumberOfIdenticalBarsArray(L, No_X_Identical, No_Y_Identical)

                ' One row is always made, so with headers off row 0 is the first set, or stays
                ' empty if there are no groups.
                ReDim s(4, 0)

                If optAddHeaders = True Then
                    s(0, 0) = "Set"
                    s(1, 0) = "Description"
                    s(2, 0) = "No. Bars"
                    s(3, 0) = "Bar"
                    s(4, 0) = "Length (mm)"
                    RowOffset = 1
                    index = 0
                End If
                If Not IsXgroup Is Nothing And Not No_X_Identical Is Nothing Then

                    MaxX = IsXgroup.GetUpperBound(0)

                    ' The array grows to one row per X group plus the header row, and Preserve
                    ' keeps the headers.
                    ReDim Preserve s(4, MaxX + RowOffset)

                    For Xg = 0 To MaxX
                        index = Xg + RowOffset
                        For I = 0 To upper
                            ' The first bar whose Group matches supplies the row; only the group
                            ' is compared here, not the direction.
                            If L(I).Group = IsXgroup(Xg) Then
                                s(0, index) = CStr(Xg + 1)
                                s(1, index) = SlabReinforcementDescritions(L(I).Group)
                                s(2, index) = CStr(No_X_Identical(Xg))
                                s(3, index) = L(I).R.Name
                                ' Length is stored in metres and shown in millimetres, so 2.35
                                ' becomes "2350".
                                s(4, index) = CStr(Math.Round(L(I).L * 1000.0#, 0))
                                Exit For
                            End If
                        Next
                    Next

                End If

                If Not IsYGroup Is Nothing And Not No_Y_Identical Is Nothing Then

                    MaxY = IsYGroup.GetUpperBound(0)
                    If MaxX >= 0 Then
                        ' Total last row for X and Y together: with headers, two X groups (MaxX =
                        ' 1) and three Y groups (MaxY = 2), Yg = 4 and s grows to rows 0 to 5.
                        Yg = MaxX + MaxY + 1
                    Else
                        Yg = MaxY
                    End If

                    ReDim Preserve s(4, Yg + RowOffset)

                    For Yg = 0 To MaxY
                        ' index carries on from the last X row, or from the header row (or -1)
                        ' when there are no X groups, so the first Y set lands straight after the X sets.
                        index = index + 1
                        For I = 0 To upper
                            If L(I).Group = IsYGroup(Yg) Then
                                ' Set numbers continue after the X sets: in the example above the
                                ' Y rows are 3, 4 and 5 and are numbered 3, 4 and 5.
                                s(0, index) = CStr(index + 1 - RowOffset)
                                s(1, index) = SlabReinforcementDescritions(L(I).Group)
                                s(2, index) = CStr(No_Y_Identical(Yg))
                                s(3, index) = L(I).R.Name
                                s(4, index) = CStr(Math.Round(L(I).L * 1000.0#, 0))
                                Exit For
                            End If
                        Next
                    Next

                End If

            End If


        End Sub

    End Class

End Module
