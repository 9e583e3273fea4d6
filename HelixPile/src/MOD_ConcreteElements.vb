' Holds reinforced-concrete beam and column elements and the work the interface does with them:
' XML save and load, deep copying, building detailed cross-sections and interaction envelopes,
' choosing bars for a required area, chaining bars into longitudinal runs, and drawing side views
' and internal-force diagrams. ConcreteElement is the centre. Its Sections array is the editable
' input. Generate_DetailedSections turns Sections into DetailSec, and
' DetermineLongBarForAllSections then links bars across neighbouring DetailSec entries into
' LongBars. The drawing, graph and table routines therefore expect DetailSec to exist, and the
' long-bar table also expects LongBars. Load_Max and Load_Min hold one PointLoading per section
' position and feed envelopes, diagrams and the per-point XML tags. The module-level routines
' dispatch by element type to Elements_Beams and Elements_Columns and fill DataGridView and
' correlation-graph controls from the results.
Imports DeepEx.ModDeepEx
Imports ParallelOperationsInterface
Imports System.Drawing.Drawing2D
Imports System.Math
Imports correlationControl
Imports ZedGraph
Module MOD_ConcreteElements
    ''' <summary>
    ''' When True, DrawElementSideViewAndDiagrams labels the side-view segments with their real
    ''' lengths instead of the tags L1, L2 and so on.
    ''' </summary>
    Public OptionShowRealElementDimensions As Boolean

    ''' <summary>
    ''' Writes the beams and then the columns as two sibling elements. Each count tag holds the
    ''' array upper bound, not the length: three beams write 2, and a Nothing array writes -1.
    ''' ReadConcreteElementsXML resizes with the same convention. Each element is written with its
    ''' array index as its id attribute.
    ''' </summary>
    Public Sub WriteConcreteElementsToXML(ByRef x As Xml.XmlWriter, ByRef id As String)
        Dim i As Integer

        x.WriteStartElement("Beam_Elements")
        Dim Nitms As Integer
        ' Writing -1 for a Nothing array lets the reader see an empty list instead of failing on
        ' GetUpperBound.
        If Elements_Beams Is Nothing Then
            Nitms = -1
        Else
            Nitms = Elements_Beams.GetUpperBound(0)
        End If
        x.WriteElementString("Number_of_Beam_Elements", CStr(Nitms))
        If Nitms >= 0 Then

            For i = 0 To Nitms
                Elements_Beams(i).WriteConcreteElementToXML(x, i)
            Next
        End If
        x.WriteEndElement()
        x.WriteStartElement("Column_Elements")
        ' Only the column group carries an id attribute; the beam group is written without one.
        x.WriteAttributeString("id", "All")
        If Elements_Columns Is Nothing Then
            Nitms = -1
        Else
            Nitms = Elements_Columns.GetUpperBound(0)
        End If
        x.WriteElementString("Number_of_Column_Elements", CStr(Nitms))
        If Nitms >= 0 Then
            For i = 0 To Nitms
                Elements_Columns(i).WriteConcreteElementToXML(x, i)
            Next
        End If
        x.WriteEndElement()

    End Sub
    ''' <summary>
    ''' Rebuilds one element array from a Beam_Elements or Column_Elements node. The count tag only
    ''' preallocates. Each Concrete_Beam or Concrete_Column child then grows SC by one slot with
    ''' ReDim Preserve, so the final length follows the number of element nodes found. Under On
    ''' Error Resume Next, a bad value or a failing child read skips that statement and parsing
    ''' carries on, which can leave partly filled elements.
    ''' </summary>
    Public Sub ReadConcreteElementsXML(ByRef xL As Xml.XmlNode, ByRef SC() As ConcreteElement, ByRef MyVER As Double) 'Returns array of profiles
        On Error Resume Next
        Dim i As Integer
        ' Starting from Nothing means a node with neither a count tag nor element children leaves
        ' the caller's array Nothing.
        SC = Nothing
        Dim x As Xml.XmlNode
        Dim ndims As Integer
        ndims = -1

        For Each x In xL.ChildNodes

            Select Case x.LocalName

                Case "Number_of_Beam_Elements", "Number_of_Column_Elements"
                    ' InnerText is converted implicitly to Integer. A count of 2 gives SC(0..2),
                    ' which the element nodes then overwrite slot by slot from index 0.
                    i = x.InnerText
                    ReDim SC(i)
                Case "Concrete_Beam"
                    ' ndims starts at -1, so the first element read lands in slot 0.
                    ndims += 1
                    ReDim Preserve SC(ndims)
                    SC(ndims) = New ConcreteElement(ENUM_BEAM_ELEMENT)
                    SC(ndims).ReadConcreteElementXML(x, MyVER)
                    ' Type is set again after reading because ReadConcreteElementXML may overwrite
                    ' it from the stored Type tag; the node name decides in the end.
                    SC(ndims).Type = ENUM_BEAM_ELEMENT
                Case "Concrete_Column"
                    ndims += 1
                    ReDim Preserve SC(ndims)
                    SC(ndims) = New ConcreteElement(ENUM_COLUMN_ELEMENT)
                    SC(ndims).ReadConcreteElementXML(x, MyVER)
                    SC(ndims).Type = ENUM_COLUMN_ELEMENT
            End Select

        Next
    End Sub
    ''' <summary>
    ''' Refills the correlation graph for section indx of beam or column itm. The curves come from
    ''' that element's DetailSec envelope, so Generate_DetailedSections must have run with envelopes
    ''' switched on. A Ptype that matches neither case leaves the graph cleared but still sets the
    ''' axis titles.
    ''' </summary>
    Public Sub GenerateEnvelopeGraphsBasedOnProblemType(ByRef C As CorrelationValuePicker, ByRef Ptype As Integer, ByRef itm As Integer, ByRef indx As Integer, ByRef AddImg As Boolean, ByRef IsCalculated As Boolean)
        C.clearCurves()

        Select Case Ptype
            Case GlobalVariables.ENUM_BEAM_ELEMENT
                ' IsCalculated goes into the AddLoadsB slot, so the applied load points are
                ' overlaid only when the caller reports that results exist.
                Elements_Beams(itm).GenerateCorrelationGraph(C, indx, IsCalculated, AddImg)
            Case GlobalVariables.ENUM_COLUMN_ELEMENT
                Elements_Columns(itm).GenerateCorrelationGraph(C, indx, IsCalculated, AddImg)
        End Select
        C.XAxisTitle = "Bending moment, M (" & GeneralInfo.UnitM & ")"
        C.YAxisTitle = "Axial + Compression, N (" & GeneralInfo.UnitF & ")"
        C.GraphControl.GraphPane.Title.FontSpec.Size = 14
    End Sub
    ''' <summary>
    ''' Shows the load-and-check table of one detailed section. S stays Nothing when the element
    ''' type is not matched or the section yields no table, and the grid is then hidden. On Error
    ''' Resume Next skips index errors such as a missing DetailSec entry.
    ''' </summary>
    Public Sub GenerateLoadRatTable(ByRef D As DataGridView, ByRef Ptype As Integer, ByRef itm As Integer, ByRef indx As Integer)
        On Error Resume Next
        D.Rows.Clear()
        Dim S(,) As String
        Select Case Ptype
            Case GlobalVariables.ENUM_BEAM_ELEMENT
                Elements_Beams(itm).DetailSec(indx).GenerateLoadAndCheckTable(True, S)
            Case GlobalVariables.ENUM_COLUMN_ELEMENT
                Elements_Columns(itm).DetailSec(indx).GenerateLoadAndCheckTable(True, S)

        End Select
        ' A table was produced, so the grid is built with S row 0 as the column headers.
        If S Is Nothing = False Then
            GenerateGridFromStringNoRowHeader(D, S, True)
            ' Columns 2 and 3 are narrowed after the grid is built. If the table has fewer
            ' columns, the error is skipped by On Error Resume Next.
            D.Columns(2).Width = 40
            D.Columns(3).Width = 40
            D.Visible = True
        Else
            D.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Beams and columns list their LongBars in D1, while slabs use their own routine on D2 with
    ''' the solver. Both grids are cleared first, so the grid that is not refilled is left empty
    ''' rather than showing an earlier table.
    ''' </summary>
    Public Sub GenerateLongBarTable(ByRef D1 As DataGridView, ByRef D2 As DataGridView, ByRef Ptype As Integer, ByRef itm As Integer, ByRef indx As Integer, ByRef RCS As RCsolver)
        On Error Resume Next
        D1.Rows.Clear()
        D2.Rows.Clear()
        Select Case Ptype
            Case GlobalVariables.ENUM_BEAM_ELEMENT
                Elements_Beams(itm).GenerateLongBarGrid(D1)
            Case GlobalVariables.ENUM_COLUMN_ELEMENT
                Elements_Columns(itm).GenerateLongBarGrid(D1)
            Case GlobalVariables.ENUM_SLAB_ELEMENT
                Elements_Slabs(itm).GenerateLongBarGrid(D2, RCS)


        End Select
    End Sub
    ''' <summary>
    ''' Copies C1 into C2, creating C2 with C1's Type when it is Nothing. Arrays are rebuilt with
    ''' new objects so that later edits to one element do not reach the other; scalar fields are
    ''' assigned directly. C1.Sections and C1.Frame_Res must be non-null, and Frame_Res needs at
    ''' least as many entries as Sections. DetailSec, LongBars, Load_Envelope, the Rebar fields,
    ''' IsTopReinforcement and Column_Reinf_Type are not assigned here, so C2 keeps what it already
    ''' held for them.
    ''' </summary>
    Public Sub Copy_Concrete_Elements(ByRef C1 As ConcreteElement, ByRef C2 As ConcreteElement)
        If C2 Is Nothing Then
            C2 = New ConcreteElement(C1.Type)
        End If
        C2.Name_Elem = C1.Name_Elem
        C2.Type = C1.Type
        C2.L = C1.L
        C2.Lcrit_Start = C1.Lcrit_Start
        C2.Lcrit_End = C1.Lcrit_End
        C2.L_first_bar_End = C1.L_first_bar_End
        C2.L_first_bar_Start = C1.L_first_bar_Start
        C2.L_offser_Start = C1.L_offser_Start
        C2.L_offset_End = C1.L_offset_End
        C2.Sec_Index = C1.Sec_Index
        C2.Node_index1 = C1.Node_index1
        C2.Node_index2 = C1.Node_index2
        Copy_Node3DC(C1.P0, C2.P0)
        Copy_Node3DC(C1.P1, C2.P1)
        C2.Loads_Defined = C1.Loads_Defined
        C2.Rotation = C1.Rotation
        ' C1's section count sizes both Sections and Frame_Res in the copy. A beam with
        ' Sections(0..2) gets three new ConcreteSection objects and three new
        ' Frame_External_Resistance objects.
        Dim n As Integer = C1.Sections.GetUpperBound(0)
        ReDim C2.Sections(n)
        ReDim C2.Frame_Res(n)
        Dim I, J As Integer
        For I = 0 To n
            C2.Sections(I) = New ConcreteSection(1)
            CopySections(C1.Sections(I), C2.Sections(I))
            C2.Frame_Res(I) = New Frame_External_Resistance
            C1.Frame_Res(I).CopyTo(C2.Frame_Res(I))

        Next

        Dim n1, n2, n3 As Integer
        ' LocalAxes is a two-dimensional string table. It is copied cell by cell with both bounds
        ' kept, and a Nothing source makes the copy Nothing as well.
        If C1.LocalAxes Is Nothing = False Then
            n1 = C1.LocalAxes.GetUpperBound(0)
            n2 = C1.LocalAxes.GetUpperBound(1)
            ReDim C2.LocalAxes(n1, n2)
            For I = 0 To n1
                For J = 0 To n2
                    C2.LocalAxes(I, J) = C1.LocalAxes(I, J)
                Next
            Next
        Else
            C2.LocalAxes = Nothing
        End If
        ' Stirrup positions are copied value by value; a Nothing source gives Nothing in the copy.
        If C1.ShearReinfPosition Is Nothing = False Then
            n3 = C1.ShearReinfPosition.GetUpperBound(0)
            ReDim C2.ShearReinfPosition(n3)
            For I = 0 To n3
                C2.ShearReinfPosition(I) = C1.ShearReinfPosition(I)
            Next
        Else
            C2.ShearReinfPosition = Nothing
        End If
        ' -1 marks an absent load array, so the copy becomes Nothing rather than an empty array,
        ' mirroring C1.
        Dim N_maxload, N_Minload As Integer
        N_maxload = -1
        N_Minload = -1
        If C1.Load_Max Is Nothing = False Then
            N_maxload = C1.Load_Max.GetUpperBound(0)
        End If
        If C1.Load_Min Is Nothing = False Then
            N_Minload = C1.Load_Min.GetUpperBound(0)
        End If
        If N_maxload >= 0 Then
            ReDim C2.Load_Max(N_maxload)
            For I = 0 To N_maxload
                C2.Load_Max(I) = New PointLoading
                C1.Load_Max(I).CopyTo(C2.Load_Max(I))
            Next
        Else
            C2.Load_Max = Nothing
        End If
        If N_Minload >= 0 Then
            ReDim C2.Load_Min(N_Minload)
            For I = 0 To N_Minload
                C2.Load_Min(I) = New PointLoading
                C1.Load_Min(I).CopyTo(C2.Load_Min(I))
            Next
        Else
            C2.Load_Min = Nothing
        End If
        ' The six named point loads are copied into C2's existing objects, so both elements need
        ' them non-null. The constructor creates them.
        C1.StartLoad_Max.CopyTo(C2.StartLoad_Max)
        C1.StartLoad_Min.CopyTo(C2.StartLoad_Min)
        C1.MiddleLoad_Min.CopyTo(C2.MiddleLoad_Min)
        C1.MiddleLoad_Max.CopyTo(C2.MiddleLoad_Max)
        C1.EndLoad_Min.CopyTo(C2.EndLoad_Min)
        C1.EndLoad_max.CopyTo(C2.EndLoad_max)
        ' Required areas, stirrup spacing, flags and the member index are copied, so the copy
        ' reports the same calculated and selection state as C1.
        C2.As_required_start = C1.As_required_start
        C2.As_required_middle = C1.As_required_middle
        C2.As_required_End = C1.As_required_End
        C2.ShearReinfSpacing_NotCritical = C1.ShearReinfSpacing_NotCritical
        C2.ReiforcementIsDefined = C1.ReiforcementIsDefined
        C2.IsCalculated = C1.IsCalculated
        C2.Is_Selected = C1.Is_Selected
        C2.Member_Index = C1.Member_Index
        C2.Is_Active = C1.Is_Active
    End Sub
    ''' <summary>
    ''' Fills a grid from S(column, row), where row 0 holds the column headers and column 0 holds
    ''' the row headers. With S(3,5), three data columns (1..3) and five rows (1..5) are shown, each
    ''' row headed by S(0,row). When UpdateHeader is False the existing columns are kept, and there
    ''' must be at least nC of them.
    ''' </summary>
    Public Sub GenerateGridFromStringWithRowHeader(ByRef D As DataGridView, ByRef S(,) As String, ByRef UpdateHeader As Boolean)
        Dim nC As Integer = S.GetUpperBound(0)
        Dim nR As Integer = S.GetUpperBound(1)
        D.Rows.Clear()
        Dim I, J, IROW As Integer

        ' Headers are rebuilt only on request. Columns are read-only and unsortable, so the grid
        ' rows stay in the order of S.
        If UpdateHeader = True Then
            D.Columns.Clear()
            For I = 0 To nC - 1
                D.Columns.Add("col" & CStr(I), S(I + 1, 0))
                D.Columns(I).Width = 60
                D.Columns(I).ReadOnly = True
                D.Columns(I).SortMode = DataGridViewColumnSortMode.NotSortable
            Next I
        End If
        ' Rows.Add(n) appends n blank rows in one call; the cells are then written by index.
        D.Rows.Add(nR)
        ' Users cannot add or delete rows, which keeps the grid the same shape as S.
        D.AllowUserToAddRows = False
        D.AllowUserToDeleteRows = False
        For I = 1 To nR

            IROW = I - 1
            D.Rows(IROW).HeaderCell.Value = S(0, I)
            For J = 1 To nC
                D.Item(J - 1, IROW).Value = S(J, I)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Same as the row-header version, except that S column 0 is an ordinary data column. With
    ''' UpdateHeader True, S row 0 becomes the header texts and rows 1..nR become the data. With
    ''' False, the current columns stay and every row of S, starting at row 0, is written as data.
    ''' </summary>
    Public Sub GenerateGridFromStringNoRowHeader(ByRef D As DataGridView, ByRef S(,) As String, ByRef UpdateHeader As Boolean)
        Dim nC As Integer = S.GetUpperBound(0)
        Dim nR As Integer = S.GetUpperBound(1)
        D.Rows.Clear()
        Dim I, J, IROW As Integer

        If UpdateHeader = True Then
            D.Columns.Clear()
            For I = 0 To nC
                D.Columns.Add("col" & CStr(I), S(I, 0))
                D.Columns(I).Width = 60
                D.Columns(I).ReadOnly = True
                D.Columns(I).SortMode = DataGridViewColumnSortMode.NotSortable
            Next I
        Else
            ' Without a header row in S, row 0 is data too, so one more grid row is needed. S(2,4)
            ' then gives five rows.
            nR = nR + 1
        End If
        D.Rows.Add(nR)
        D.AllowUserToAddRows = False
        D.AllowUserToDeleteRows = False
        If UpdateHeader = True Then
            For I = 1 To nR
                IROW = I - 1
                For J = 0 To nC
                    D.Item(J, IROW).Value = S(J, I)
                Next
            Next
        Else
            For I = 1 To nR
                IROW = I - 1
                For J = 0 To nC
                    D.Item(J, IROW).Value = S(J, IROW)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' A beam or column element. It holds the geometry (L, P0, P1 and the zone lengths), the
    ''' editable Sections at its positions, their detailed counterparts in DetailSec, the
    ''' per-position loads, and the longitudinal bar runs derived from DetailSec. The constructor
    ''' gives Sections, Load_Max, Load_Min and Frame_Res the same length: three for beams (start,
    ''' middle, end) and two otherwise.
    ''' </summary>
    Public Class ConcreteElement
        ''' <summary>
        ''' Compared against ENUM_BEAM_ELEMENT and ENUM_COLUMN_ELEMENT throughout. It selects the
        ''' XML tag names, the mapping of loads to indexes, and which diagram routine runs.
        ''' </summary>
        Public Type As Integer
        Public Name_Elem As String
        Public Member_Index As Integer

        Public L As Double
        Public IsCalculated As Boolean
        ''' <summary>
        ''' End zones labelled with Shear_Spacing_Critical in the side views; the stretch between
        ''' them is labelled with ShearReinfSpacing_NotCritical.
        ''' </summary>
        Public Lcrit_Start, Lcrit_End As Double
        ''' <summary>
        ''' The side views start each critical zone at the end offset plus this distance.
        ''' </summary>
        Public L_first_bar_Start, L_first_bar_End As Double
        ''' <summary>
        ''' End offsets used with L_first_bar_Start and L_first_bar_End by the side views. The XML
        ''' tag uses the same spelling, L_offser_Start, so saved files depend on that string.
        ''' </summary>
        Public L_offser_Start, L_offset_End As Double
        ''' <summary>
        ''' One editable section per position. Sec_Index picks the library entry whose Fc and Fy
        ''' Generate_DetailedSections uses.
        ''' </summary>
        Public Sections() As ConcreteSection
        ''' <summary>
        ''' Detailed sections built from Sections. The drawings, graphs and long-bar routines read
        ''' their polygons, bars and envelopes.
        ''' </summary>
        Public DetailSec() As ConcreteDetailedSection
        Public Frame_Res() As Frame_External_Resistance
        Public Sec_Index As Integer
        Public Node_index1, Node_index2 As Integer
        Public P0, P1 As Node3D
        Public LocalAxes(,) As String

        ''' <summary>
        ''' Minimum and maximum loads per position, indexed like Sections. Columns use index 1 for
        ''' the top (start) and index 0 for the bottom (end).
        ''' </summary>
        Public Load_Min() As PointLoading
        Public Load_Max() As PointLoading
        ''' <summary>
        ''' Read by GenerateLoadMomentAxialArrays when the general mode is 2, in place of the
        ''' per-position loads.
        ''' </summary>
        Public Load_Envelope() As PointLoading
        Public StartLoad_Min, StartLoad_Max As PointLoading
        Public MiddleLoad_Min, MiddleLoad_Max As PointLoading
        Public EndLoad_Min, EndLoad_max As PointLoading

        Public Loads_Defined As Boolean
        Public As_required_start, As_required_middle, As_required_End As Double
        Public ShearReinfPosition() As Double
        Public ShearReinfSpacing_NotCritical As Double
        Public ReiforcementIsDefined As Boolean
        Public IsTopReinforcement() As Boolean
        ''' <summary>
        ''' Set to Rebars(0) by the constructor and converted in ModifyUnits.
        ''' </summary>
        Public Rmax, Rmin, RmaxTOP, RmaxBOT As Rebar
        ''' <summary>
        ''' Longitudinal runs built by DetermineLongBarsForAllSections; Nothing until then, or when
        ''' no section has bars.
        ''' </summary>
        Public LongBars() As LongBar
        Public Is_Selected As Boolean
        Public Is_Active As Boolean
        Public Rotation As Double
        ''' <summary>
        ''' Compared with the constructor argument; any value other than Element_Beam gets the
        ''' column layout.
        ''' </summary>
        Public Const Element_Beam As Integer = 0
        Public Const Element_Column As Integer = 1
        Public Const Element_Slab As Integer = 2

        ''' <summary>
        ''' Load indexes. Beams use Left, Middle and Right (0, 1, 2). Columns use Top = 1 and Bottom
        ''' = 0, so Point_Middle and Point_Top share the value 1.
        ''' </summary>
        Public Const Point_Left As Integer = 0
        Public Const Point_Middle As Integer = 1
        Public Const Point_Right As Integer = 2
        Public Const Point_Top As Integer = 1
        Public Const Point_Bottom As Integer = 0
        ''' <summary>
        ''' Column_Reinf_Type values. ReturnRequiredBars uses them to choose between four corner
        ''' bars and bars spread along the faces.
        ''' </summary>
        Public Const Reinf_Type_Corner As Integer = 0
        Public Const Reinf_Type_Continuous As Integer = 1
        Public Column_Reinf_Type As Integer
        ''' <summary>
        ''' Builds a default element with L = 3. Beams get three sections and lie along X, from -1.5
        ''' to 1.5. Any other type gets two sections and lies along Z, from 1.5 down to -1.5.
        ''' Sections_Beams or Sections_Columns, and Rebars, must be non-null before construction,
        ''' because their bounds and first entry are read. Load_Max, Load_Min and Frame_Res are then
        ''' sized to the section count.
        ''' </summary>
        Public Sub New(ByRef Element_Type As Integer)
            IsCalculated = False
            Column_Reinf_Type = Reinf_Type_Corner
            Rotation = 0
            Dim i As Integer
            If Element_Type = Element_Beam Then
                IsCalculated = False
                L = 3
                L_first_bar_Start = 0.05
                L_first_bar_End = 0.05
                L_offser_Start = 0
                L_offset_End = 0
                Lcrit_Start = 0
                Lcrit_End = 0
                Member_Index = 0
                ' Clamps the default section index to 1 when two or more beam sections exist and
                ' to 0 otherwise: with one section, Max(Min(1, 0), 0) = 0.
                Sec_Index = Max(Min(1, Sections_Beams.GetUpperBound(0)), 0) 'THIS IS THE DEFAULT FROM BEAMS
                Type = Element_Type
                Node_index1 = 0
                Node_index2 = 1
                Loads_Defined = False
                As_required_start = 0
                As_required_middle = 0
                As_required_End = 0
                ReiforcementIsDefined = False
                StartLoad_Min = New PointLoading
                StartLoad_Max = New PointLoading
                MiddleLoad_Min = New PointLoading
                MiddleLoad_Max = New PointLoading
                EndLoad_Min = New PointLoading
                EndLoad_max = New PointLoading

                ' Three positions for beams. Only the middle one is given Position 1 and reinf_pos
                ' 1; the two ends keep the ConcreteSection defaults.
                ReDim Sections(2)
                Sections(0) = New ConcreteSection(Element_Type)
                Sections(1) = New ConcreteSection(Element_Type)
                Sections(1).Position = 1
                Sections(1).reinf_pos = 1
                Sections(2) = New ConcreteSection(Element_Type)
                ReDim LocalAxes(0, 0)
                Name_Elem = "Beam 0"
                ReDim ShearReinfPosition(0)
                ShearReinfPosition(0) = 0
                ReDim IsTopReinforcement(2)
                IsTopReinforcement(0) = False
                IsTopReinforcement(1) = False
                IsTopReinforcement(2) = False
                P0 = New Node3D
                P1 = New Node3D
                ' Centres the beam on the origin: with L = 3, P0.X = -1.5 and P1.X = 1.5.
                P0.X = -L / 2
                P1.X = L / 2
                P0.Y = 0
                P1.Y = 0
                P0.Z = 0
                P1.Z = 0

            Else
                IsCalculated = False
                L = 3
                L_first_bar_Start = 0.05
                L_first_bar_End = 0.05
                L_offser_Start = 0
                L_offset_End = 0
                Lcrit_Start = 0
                Lcrit_End = 0

                ' Min(0, ...) clamped at 0 gives index 0 for columns, whatever the length of the
                ' list.
                Sec_Index = Max(Min(0, Sections_Columns.GetUpperBound(0)), 0)
                Type = Element_Type
                Node_index1 = 0
                Node_index2 = 1
                Loads_Defined = False
                As_required_start = 0
                As_required_middle = 0
                As_required_End = 0
                ReiforcementIsDefined = False
                StartLoad_Min = New PointLoading
                StartLoad_Max = New PointLoading
                MiddleLoad_Min = New PointLoading
                MiddleLoad_Max = New PointLoading
                EndLoad_Min = New PointLoading
                EndLoad_max = New PointLoading
                ' Two positions for this layout, and Sections(1) is marked Position 1.
                ReDim Sections(1)
                Sections(0) = New ConcreteSection(Element_Type)
                Sections(1) = New ConcreteSection(Element_Type)
                Sections(1).Position = 1
                Sections(1).reinf_pos = 1

                ReDim LocalAxes(0, 0)
                Name_Elem = "Column 0"
                ReDim ShearReinfPosition(0)
                ShearReinfPosition(0) = 0
                ReDim IsTopReinforcement(1)
                IsTopReinforcement(0) = False
                IsTopReinforcement(1) = False
                P0 = New Node3D
                P1 = New Node3D
                ' P0 is the upper end: with L = 3, P0.Z = 1.5 and P1.Z = -1.5.
                P0.Z = L / 2
                P1.Z = -L / 2
                P0.Y = 0
                P1.Y = 0
                P0.X = 0
                P1.X = 0
            End If

            Is_Active = False
            ' The first entry of Rebars is the starting value for all four Rebar fields.
            Rmax = Rebars(0)
            Rmin = Rebars(0)
            RmaxTOP = Rebars(0)
            RmaxBOT = Rebars(0)
            ShearReinfSpacing_NotCritical = 0
            Is_Selected = False
            ' Sizes the load and resistance arrays from the section count, so index i in each one
            ' matches Sections(i). ReturnCurrentPointLoad and the XML writer index them that way.
            Dim nsections As Integer = Sections.GetUpperBound(0)

            ReDim Load_Max(nsections)
            ReDim Load_Min(nsections)
            ReDim Frame_Res(nsections)
            For i = 0 To nsections

                Load_Max(i) = New PointLoading
                Load_Min(i) = New PointLoading
                Frame_Res(i) = New Frame_External_Resistance
            Next
        End Sub
        ''' <summary>
        ''' Writes one element as Concrete_Beam or Concrete_Column. Scalars come first. Per-point
        ''' loads follow, with tag prefixes mapped to load indexes: beam Start, Middle and End go to
        ''' 0, 1 and 2, column Start and End go to 1 and 0. Then come the frame resistances and, for
        ''' each section, a Concrete_Section element followed by a SectionReinforcement element with
        ''' the same id. ReadConcreteElementXML needs Type and Nsections before the section
        ''' elements, and this order provides that.
        ''' </summary>
        Public Sub WriteConcreteElementToXML(ByRef x As Xml.XmlWriter, ByRef id As String)
            Dim N As Integer
            Select Case Type
                Case ENUM_BEAM_ELEMENT
                    x.WriteStartElement("Concrete_Beam")
                Case ENUM_COLUMN_ELEMENT
                    x.WriteStartElement("Concrete_Column")
            End Select
            x.WriteAttributeString("id", id)
            x.WriteElementString("Element_Name", Name_Elem)
            ' Type is written early, as a number, so the reader knows it before it builds the
            ' sections.
            x.WriteElementString("Type", CStr(Type))

            x.WriteElementString("L", CStr(L))

            x.WriteElementString("L_first_bar_Start", CStr(L_first_bar_Start))
            x.WriteElementString("L_first_bar_End", CStr(L_first_bar_End))
            x.WriteElementString("L_offser_Start", CStr(L_offser_Start))
            x.WriteElementString("L_offset_End", CStr(L_offset_End))
            x.WriteElementString("Lcrit_Start", CStr(Lcrit_Start))
            x.WriteElementString("Lcrit_End", CStr(Lcrit_End))
            x.WriteElementString("Section_index", CStr(Sec_Index))
            x.WriteElementString("Node_index1", CStr(Node_index1))
            x.WriteElementString("Node_index2", CStr(Node_index2))
            x.WriteElementString("P0x", CStr(P0.X))
            x.WriteElementString("P0y", CStr(P0.Y))
            x.WriteElementString("P0z", CStr(P0.Z))
            x.WriteElementString("P1x", CStr(P1.X))
            x.WriteElementString("P1y", CStr(P1.Y))
            x.WriteElementString("P1z", CStr(P1.Z))
            x.WriteElementString("Reinf_Type", CStr(Column_Reinf_Type))
            ' Booleans go out through CStr as True or False text, which the reader converts back
            ' implicitly.
            x.WriteElementString("Is_Selected", CStr(Is_Selected))
            x.WriteElementString("Member_index", CStr(Member_Index))
            x.WriteElementString("Is_Active", CStr(Is_Active))
            x.WriteElementString("Rotation", CStr(Rotation))
            Select Case Type
                Case ENUM_BEAM_ELEMENT
                    x.WriteElementString("Start_point_maximum_moment_x", CStr(Load_Max(Point_Left).Mxx))
                    x.WriteElementString("Start_point_maximum_moment_y", CStr(Load_Max(Point_Left).Myy))
                    x.WriteElementString("Start_point_maximum_torsion_z", CStr(Load_Max(Point_Left).Tzz))
                    x.WriteElementString("Start_point_maximum_shear_x", CStr(Load_Max(Point_Left).Vxx))
                    x.WriteElementString("Start_point_maximum_shear_y", CStr(Load_Max(Point_Left).Vyy))
                    x.WriteElementString("Start_point_maximum_Axial", CStr(Load_Max(Point_Left).N))
                    x.WriteElementString("Start_point_minimum_moment_x", CStr(Load_Min(Point_Left).Mxx))
                    x.WriteElementString("Start_point_minimum_moment_y", CStr(Load_Min(Point_Left).Myy))
                    x.WriteElementString("Start_point_minimum_torsion_z", CStr(Load_Min(Point_Left).Tzz))
                    x.WriteElementString("Start_point_minimum_shear_x", CStr(Load_Min(Point_Left).Vxx))
                    x.WriteElementString("Start_point_minimum_shear_y", CStr(Load_Min(Point_Left).Vyy))
                    x.WriteElementString("Start_point_minimum_Axial", CStr(Load_Min(Point_Left).N))
                    x.WriteElementString("Middle_point_maximum_moment_x", CStr(Load_Max(Point_Middle).Mxx))
                    x.WriteElementString("Middle_point_maximum_moment_y", CStr(Load_Max(Point_Middle).Myy))
                    x.WriteElementString("Middle_point_maximum_torsion_z", CStr(Load_Max(Point_Middle).Tzz))
                    x.WriteElementString("Middle_point_maximum_shear_x", CStr(Load_Max(Point_Middle).Vxx))
                    x.WriteElementString("Middle_point_maximum_shear_y", CStr(Load_Max(Point_Middle).Vyy))
                    x.WriteElementString("Middle_point_maximum_Axial", CStr(Load_Max(Point_Middle).N))
                    x.WriteElementString("Middle_point_minimum_moment_x", CStr(Load_Min(Point_Middle).Mxx))
                    x.WriteElementString("Middle_point_minimum_moment_y", CStr(Load_Min(Point_Middle).Myy))
                    x.WriteElementString("Middle_point_minimum_torsion_z", CStr(Load_Min(Point_Middle).Tzz))
                    x.WriteElementString("Middle_point_minimum_shear_x", CStr(Load_Min(Point_Middle).Vxx))
                    x.WriteElementString("Middle_point_minimum_shear_y", CStr(Load_Min(Point_Middle).Vyy))
                    x.WriteElementString("Middle_point_minimum_Axial", CStr(Load_Min(Point_Middle).N))
                    x.WriteElementString("End_point_maximum_moment_x", CStr(Load_Max(Point_Right).Mxx))
                    x.WriteElementString("End_point_maximum_moment_y", CStr(Load_Max(Point_Right).Myy))
                    x.WriteElementString("End_point_maximum_torsion_z", CStr(Load_Max(Point_Right).Tzz))
                    x.WriteElementString("End_point_maximum_shear_x", CStr(Load_Max(Point_Right).Vxx))
                    x.WriteElementString("End_point_maximum_shear_y", CStr(Load_Max(Point_Right).Vyy))
                    x.WriteElementString("End_point_maximum_Axial", CStr(Load_Max(Point_Right).N))
                    x.WriteElementString("End_point_minimum_moment_x", CStr(Load_Min(Point_Right).Mxx))
                    x.WriteElementString("End_point_minimum_moment_y", CStr(Load_Min(Point_Right).Myy))
                    x.WriteElementString("End_point_minimum_torsion_z", CStr(Load_Min(Point_Right).Tzz))
                    x.WriteElementString("End_point_minimum_shear_x", CStr(Load_Min(Point_Right).Vxx))
                    x.WriteElementString("End_point_minimum_shear_y", CStr(Load_Min(Point_Right).Vyy))
                    x.WriteElementString("End_point_minimum_Axial", CStr(Load_Min(Point_Right).N))
                Case ENUM_COLUMN_ELEMENT

                    ' The column start is the top, stored at Point_Top (index 1); the end is
                    ' Point_Bottom (index 0).
                    x.WriteElementString("Start_point_maximum_moment_x", CStr(Load_Max(Point_Top).Mxx))
                    x.WriteElementString("Start_point_maximum_moment_y", CStr(Load_Max(Point_Top).Myy))
                    x.WriteElementString("Start_point_maximum_torsion_z", CStr(Load_Max(Point_Top).Tzz))
                    x.WriteElementString("Start_point_maximum_shear_x", CStr(Load_Max(Point_Top).Vxx))
                    x.WriteElementString("Start_point_maximum_shear_y", CStr(Load_Max(Point_Top).Vyy))
                    x.WriteElementString("Start_point_maximum_Axial", CStr(Load_Max(Point_Top).N))
                    x.WriteElementString("Start_point_minimum_moment_x", CStr(Load_Min(Point_Top).Mxx))
                    x.WriteElementString("Start_point_minimum_moment_y", CStr(Load_Min(Point_Top).Myy))
                    x.WriteElementString("Start_point_minimum_torsion_z", CStr(Load_Min(Point_Top).Tzz))
                    x.WriteElementString("Start_point_minimum_shear_x", CStr(Load_Min(Point_Top).Vxx))
                    x.WriteElementString("Start_point_minimum_shear_y", CStr(Load_Min(Point_Top).Vyy))
                    x.WriteElementString("Start_point_minimum_Axial", CStr(Load_Min(Point_Top).N))

                    x.WriteElementString("End_point_maximum_moment_x", CStr(Load_Max(Point_Bottom).Mxx))
                    x.WriteElementString("End_point_maximum_moment_y", CStr(Load_Max(Point_Bottom).Myy))
                    x.WriteElementString("End_point_maximum_torsion_z", CStr(Load_Max(Point_Bottom).Tzz))
                    x.WriteElementString("End_point_maximum_shear_x", CStr(Load_Max(Point_Bottom).Vxx))
                    x.WriteElementString("End_point_maximum_shear_y", CStr(Load_Max(Point_Bottom).Vyy))
                    x.WriteElementString("End_point_maximum_Axial", CStr(Load_Max(Point_Bottom).N))
                    x.WriteElementString("End_point_minimum_moment_x", CStr(Load_Min(Point_Bottom).Mxx))
                    x.WriteElementString("End_point_minimum_moment_y", CStr(Load_Min(Point_Bottom).Myy))
                    x.WriteElementString("End_point_minimum_torsion_z", CStr(Load_Min(Point_Bottom).Tzz))
                    x.WriteElementString("End_point_minimum_shear_x", CStr(Load_Min(Point_Bottom).Vxx))
                    x.WriteElementString("End_point_minimum_shear_y", CStr(Load_Min(Point_Bottom).Vyy))
                    x.WriteElementString("End_point_minimum_Axial", CStr(Load_Min(Point_Bottom).N))

            End Select
            x.WriteElementString("Loads_Defined", CStr(Loads_Defined))
            x.WriteElementString("Is_Calculated", CStr(IsCalculated))
            ' A separate instance is created only to call the array writer for Frame_Res.
            Dim FRF As New Frame_External_Resistance
            FRF.Write_To_XML(x, Frame_Res, "ALL")
            N = -1
            If Sections Is Nothing = False Then
                N = Sections.GetUpperBound(0)
            End If

            ' Nsections is the upper bound, so a beam writes 2 and a column writes 1.
            x.WriteElementString("Nsections", CStr(N))
            If N >= 0 Then
                For i = 0 To N
                    Sections(i).WriteConcreteSectionToXML(x, i, "Concrete_Section")
                    ' Bars go in a separate element with the same id, so the reader can attach
                    ' them to Sections(id) after the section itself is loaded.
                    x.WriteStartElement("SectionReinforcement")
                    x.WriteAttributeString("id", CStr(i))
                    WriteRebarsToXML(x, i, Sections(i))
                    x.WriteEndElement()
                Next
            End If

            x.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Fills this element from its XML node in two passes. The first pass reads the scalars,
        ''' frame resistances and sections. Each section node also rebuilds DetailSec(i), so the
        ''' element can be drawn without a later Generate_DetailedSections call. The second pass
        ''' reads the loads once Type is known, because the same tag maps to different indexes for
        ''' beams and columns. P0, P1, Load_Max and Load_Min must already exist from the
        ''' constructor. On Error Resume Next skips any failing statement, such as a non-numeric
        ''' value or an id beyond the Nsections bound.
        ''' </summary>
        Public Sub ReadConcreteElementXML(ByRef xL As Xml.XmlNode, ByRef MyVER As Double)
            On Error Resume Next
            Dim i As Integer
            Dim x As Xml.XmlNode
            Dim N As Integer
            N = -1
            For Each x In xL.ChildNodes

                Select Case x.LocalName
                    Case "Element_Name"
                        Name_Elem = x.InnerText
                    Case "Type"
                        ' Implicit string-to-Integer conversion. A non-numeric value raises an
                        ' error that is skipped, leaving the constructor's Type in place.
                        Type = x.InnerText
                    Case "L"
                        L = x.InnerText

                    Case "L_first_bar_Start"
                        L_first_bar_Start = x.InnerText
                    Case "L_first_bar_End"
                        L_first_bar_End = x.InnerText
                    Case "L_offser_Start"
                        L_offser_Start = x.InnerText
                    Case "L_offset_End"
                        L_offset_End = x.InnerText
                    Case "Lcrit_Start"
                        Lcrit_Start = x.InnerText
                    Case "Lcrit_End"
                        Lcrit_End = x.InnerText
                    Case "Section_index"
                        Sec_Index = x.InnerText
                    Case "Node_index1"
                        Node_index1 = x.InnerText
                    Case "Node_index2"
                        Node_index2 = x.InnerText
                    Case "P0x"
                        P0.X = x.InnerText
                    Case "P0y"
                        P0.Y = x.InnerText
                    Case "P0z"
                        P0.Z = x.InnerText
                    Case "P1x"
                        P1.X = x.InnerText
                    Case "P1y"
                        P1.Y = x.InnerText
                    Case "P1z"
                        P1.Z = x.InnerText
                    Case "Reinf_Type"
                        Column_Reinf_Type = x.InnerText
                    Case "Loads_Defined"
                        Loads_Defined = x.InnerText
                    Case "Is_Calculated"
                        IsCalculated = x.InnerText

                    Case "Is_Selected"
                        Is_Selected = x.InnerText
                    Case "Member_index"
                        Member_Index = x.InnerText
                    Case "Is_Active"
                        Is_Active = x.InnerText
                    Case "Rotation"
                        Rotation = x.InnerText
                    Case "Frame_External_Resistance"
                        Dim FR As New Frame_External_Resistance
                        FR.Read_From_Xml(x, Frame_Res)
                    ' Nsections must come before the section nodes because the arrays are resized
                    ' here. A negative count leaves the constructor's arrays in place.
                    Case "Nsections"
                        N = x.InnerText
                        If N >= 0 Then
                            ReDim Sections(N)
                            ReDim DetailSec(N)
                        End If
                    Case "Concrete_Section"
                        ' The id attribute selects the slot, so the order of sections in the file
                        ' does not matter as long as each id is within bounds.
                        i = x.Attributes("id").Value
                        Sections(i) = New ConcreteSection(Type)
                        Sections(i).ReadConcreteSectionXML(x, MyVER)
                        ' A fresh detailed section replaces whatever was stored at this index.
                        DetailSec(i) = New ConcreteDetailedSection

                        ' Columns pass False as the TOP flag to SetFromConcreteSection, beams pass
                        ' True.
                        Dim TOP As Boolean = True
                        If Type = ENUM_COLUMN_ELEMENT Then
                            TOP = False
                        End If
                        ' Built with zero inclination and with the section index as the position
                        ' argument, using the materials and settings held by Project3D.
                        DetailSec(i).SetFromConcreteSection(Sections(i), 0, True, False, False, i, TOP, MyRCsolver.GeneralMode, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
                    ' Bars arrive after their Concrete_Section node, so the detailed section is
                    ' rebuilt here to include them.
                    Case "SectionReinforcement"
                        i = x.Attributes("id").Value
                        ReadSectionRebarsXML(x, Sections(i))
                        DetailSec(i) = New ConcreteDetailedSection

                        Dim TOP As Boolean = True
                        If Type = ENUM_COLUMN_ELEMENT Then
                            TOP = False
                        End If
                        DetailSec(i).SetFromConcreteSection(Sections(i), 0, True, False, False, i, TOP, MyRCsolver.GeneralMode, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
                End Select

            Next
            ' Second pass over the same children: each load tag is applied with the index mapping
            ' that matches Type.
            Select Case Type
                Case ENUM_BEAM_ELEMENT
                    For Each x In xL.ChildNodes

                        Select Case x.LocalName
                            Case "Start_point_maximum_moment_x"
                                Load_Max(Point_Left).Mxx = x.InnerText
                            Case "Start_point_maximum_moment_y"
                                Load_Max(Point_Left).Myy = x.InnerText
                            Case "Start_point_maximum_torsion_z"
                                Load_Max(Point_Left).Tzz = x.InnerText
                            Case "Start_point_maximum_shear_x"
                                Load_Max(Point_Left).Vxx = x.InnerText
                            Case "Start_point_maximum_shear_y"
                                Load_Max(Point_Left).Vyy = x.InnerText
                            Case "Start_point_maximum_Axial"
                                Load_Max(Point_Left).N = x.InnerText
                            Case "Start_point_minimum_moment_x"
                                Load_Min(Point_Left).Mxx = x.InnerText
                            Case "Start_point_minimum_moment_y"
                                Load_Min(Point_Left).Myy = x.InnerText
                            Case "Start_point_minimum_torsion_z"
                                Load_Min(Point_Left).Tzz = x.InnerText
                            Case "Start_point_minimum_shear_x"
                                Load_Min(Point_Left).Vxx = x.InnerText
                            Case "Start_point_minimum_shear_y"
                                Load_Min(Point_Left).Vyy = x.InnerText
                            Case "Start_point_minimum_Axial"
                                Load_Min(Point_Left).N = x.InnerText
                            Case "Middle_point_maximum_moment_x"
                                Load_Max(Point_Middle).Mxx = x.InnerText
                            Case "Middle_point_maximum_moment_y"
                                Load_Max(Point_Middle).Myy = x.InnerText
                            Case "Middle_point_maximum_torsion_z"
                                Load_Max(Point_Middle).Tzz = x.InnerText
                            Case "Middle_point_maximum_shear_x"
                                Load_Max(Point_Middle).Vxx = x.InnerText
                            Case "Middle_point_maximum_shear_y"
                                Load_Max(Point_Middle).Vyy = x.InnerText
                            Case "Middle_point_maximum_Axial"
                                Load_Max(Point_Middle).N = x.InnerText
                            Case "Middle_point_minimum_moment_x"
                                Load_Min(Point_Middle).Mxx = x.InnerText
                            Case "Middle_point_minimum_moment_y"
                                Load_Min(Point_Middle).Myy = x.InnerText
                            Case "Middle_point_minimum_torsion_z"
                                Load_Min(Point_Middle).Tzz = x.InnerText
                            Case "Middle_point_minimum_shear_x"
                                Load_Min(Point_Middle).Vxx = x.InnerText
                            Case "Middle_point_minimum_shear_y"
                                Load_Min(Point_Middle).Vyy = x.InnerText
                            Case "Middle_point_minimum_Axial"
                                Load_Min(Point_Middle).N = x.InnerText
                            Case "End_point_maximum_moment_x"
                                Load_Max(Point_Right).Mxx = x.InnerText
                            Case "End_point_maximum_moment_y"
                                Load_Max(Point_Right).Myy = x.InnerText
                            Case "End_point_maximum_torsion_z"
                                Load_Max(Point_Right).Tzz = x.InnerText
                            Case "End_point_maximum_shear_x"
                                Load_Max(Point_Right).Vxx = x.InnerText
                            Case "End_point_maximum_shear_y"
                                Load_Max(Point_Right).Vyy = x.InnerText
                            Case "End_point_maximum_Axial"
                                Load_Max(Point_Right).N = x.InnerText
                            Case "End_point_minimum_moment_x"
                                Load_Min(Point_Right).Mxx = x.InnerText
                            Case "End_point_minimum_moment_y"
                                Load_Min(Point_Right).Myy = x.InnerText
                            Case "End_point_minimum_torsion_z"
                                Load_Min(Point_Right).Tzz = x.InnerText
                            Case "End_point_minimum_shear_x"
                                Load_Min(Point_Right).Vxx = x.InnerText
                            Case "End_point_minimum_shear_y"
                                Load_Min(Point_Right).Vyy = x.InnerText
                            Case "End_point_minimum_Axial"
                                Load_Min(Point_Right).N = x.InnerText
                        End Select
                    Next
                Case ENUM_COLUMN_ELEMENT
                    For Each x In xL.ChildNodes
                        Select Case x.LocalName
                            ' Columns also accept _moment_z tag names and store them in Mxx, so
                            ' files that use either name load into the same slot.
                            Case "Start_point_maximum_moment_x", "Start_point_maximum_moment_z"
                                Load_Max(Point_Top).Mxx = x.InnerText
                            Case "Start_point_maximum_moment_y"
                                Load_Max(Point_Top).Myy = x.InnerText
                            Case "Start_point_maximum_torsion_z"
                                Load_Max(Point_Top).Tzz = x.InnerText
                            Case "Start_point_maximum_shear_x"
                                Load_Max(Point_Top).Vxx = x.InnerText
                            Case "Start_point_maximum_shear_y"
                                Load_Max(Point_Top).Vyy = x.InnerText
                            Case "Start_point_maximum_Axial"
                                Load_Max(Point_Top).N = x.InnerText
                            Case "Start_point_minimum_moment_x", "Start_point_minimum_moment_z"
                                Load_Min(Point_Top).Mxx = x.InnerText
                            Case "Start_point_minimum_moment_y"
                                Load_Min(Point_Top).Myy = x.InnerText
                            Case "Start_point_minimum_torsion_z"
                                Load_Min(Point_Top).Tzz = x.InnerText
                            Case "Start_point_minimum_shear_x"
                                Load_Min(Point_Top).Vxx = x.InnerText
                            Case "Start_point_minimum_shear_y"
                                Load_Min(Point_Top).Vyy = x.InnerText
                            Case "Start_point_minimum_Axial"
                                Load_Min(Point_Top).N = x.InnerText
                            Case "End_point_maximum_moment_x", "End_point_maximum_moment_z"
                                Load_Max(Point_Bottom).Mxx = x.InnerText
                            Case "End_point_maximum_moment_y"
                                Load_Max(Point_Bottom).Myy = x.InnerText
                            Case "End_point_maximum_torsion_z"
                                Load_Max(Point_Bottom).Tzz = x.InnerText
                            Case "End_point_maximum_shear_x"
                                Load_Max(Point_Bottom).Vxx = x.InnerText
                            Case "End_point_maximum_shear_y"
                                Load_Max(Point_Bottom).Vyy = x.InnerText
                            Case "End_point_maximum_Axial"
                                Load_Max(Point_Bottom).N = x.InnerText
                            Case "End_point_minimum_moment_x", "End_point_minimum_moment_z"
                                Load_Min(Point_Bottom).Mxx = x.InnerText
                            Case "End_point_minimum_moment_y"
                                Load_Min(Point_Bottom).Myy = x.InnerText
                            Case "End_point_minimum_torsion_z"
                                Load_Min(Point_Bottom).Tzz = x.InnerText
                            Case "End_point_minimum_shear_x"
                                Load_Min(Point_Bottom).Vxx = x.InnerText
                            Case "End_point_minimum_shear_y"
                                Load_Min(Point_Bottom).Vyy = x.InnerText
                            Case "End_point_minimum_Axial"
                                Load_Min(Point_Bottom).N = x.InnerText
                        End Select
                    Next
            End Select
        End Sub
        ''' <summary>
        ''' Rebuilds DetailSec from Sections for this element. Fc and Fy come from MySEC(Sec_Index),
        ''' and Fcd and Fyd are computed by the solver with the current code's factors. With
        ''' OptGenerateEnvelopes, each section is inclined from its load, and an envelope plus load
        ''' ratios are computed. The long-bar runs are regenerated at the end because they depend on
        ''' the new DetailSec bars.
        ''' </summary>
        Public Sub Generate_DetailedSections(ByRef MySEC() As ConcreteSection, ByRef Typ As Integer, ByRef IsColumn As Boolean, ByRef OptReslice As Boolean, ByRef OptGenerateEnvelopes As Boolean, ByRef RCS As RCsolver, ByRef MyGeneralMode As Integer, ByRef CurrentConcreteCode As Integer, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyGeneralInfo As ProjectInformation, ByRef P3 As Project3D_Deep)
            Dim N As Integer = Sections.GetUpperBound(0)
            ReDim DetailSec(N)
            Dim P As New PointLoading
            Dim SectionPosition As Integer
            Dim TOP As Boolean = True
            ' kt is computed once and reused for each section's Fcd.
            Dim kt As Double = RCS.Return_kt(MyGeneralInfo, ConcreteCodes(CurrentConcreteCode))
            If IsColumn = True Then TOP = False
            For i = 0 To N
                DetailSec(i) = New ConcreteDetailedSection
                ' Load at position i, used for the inclination: beam positions 0..2 and column
                ' positions 0..1 return Load_Max(i).
                P = ReturnCurrentPointLoad(i, Typ, RCS)
                SectionPosition = 0
                ' SectionPosition tells SetFromConcreteSection where the section sits. Beam ends 0
                ' and 2 get 2, the beam middle gets ENUM_SECTION_MIDDLE, column positions 0 and 1
                ' get 2, and anything else keeps 0.
                If IsColumn = False Then

                    Select Case i
                        Case 0, 2
                            SectionPosition = 2
                        Case 1
                            SectionPosition = ENUM_SECTION_MIDDLE
                    End Select
                Else
                    Select Case i
                        Case 0, 1
                            SectionPosition = 2
                    End Select
                End If
                ' Fcd and Fyd are written into the element's own Sections(i) from the library
                ' entry, so Fc and Fy on Sections(i) itself are not read here.
                Sections(i).Fcd = RCS.Return_Fcd(MySEC(Sec_Index).Fc, ConcreteCodes(CurrentConcreteCode).gConc, ConcreteCodes(CurrentConcreteCode).acc, kt)
                Sections(i).Fyd = RCS.Return_Fyd(ConcreteCodes(CurrentConcreteCode), MySEC(Sec_Index).Fy, ConcreteCodes(CurrentConcreteCode).gSteel, MyGeneralInfo)
                Sections(i).ConcMatIndex = MySEC(Sec_Index).ConcMatIndex
                Sections(i).RebarMatIndex = MySEC(Sec_Index).RebarMatIndex
                Sections(i).Type = MySEC(Sec_Index).Type
                ' Without envelopes the section is set up unrotated.
                If OptGenerateEnvelopes = True Then
                    DetailSec(i).Incline = DetailSec(i).SetInclinationFromLoad(P, Typ)
                Else
                    DetailSec(i).Incline = 0
                End If
                ' The general mode passed on is MyRCsolver.GeneralMode, not the MyGeneralMode
                ' argument, which is used only for the load ratios.
                DetailSec(i).SetFromConcreteSection(Sections(i), DetailSec(i).Incline, True, OptReslice, True, SectionPosition, TOP, MyRCsolver.GeneralMode, MCONC, MREB, MyGeneralInfo, P3)
                ' PHI comes from the GFRP design code helper with both flags True and is passed to
                ' GenerateEnvelope.
                Dim PHI As Double = GFRP_DesignCode.Return_PHI_MAT(True, True)
                If OptGenerateEnvelopes = True Then
                    DetailSec(i).GenerateEnvelope(MREB, MCONC, Sections(i), ConcreteCodes(CurrentConcreteCode), PHI, P3.GeneralInfo, False, False, 0)
                    ' The load and ratio arrays are derived from this element, so Load_Max and
                    ' Load_Min should hold their final values before this call.
                    DetailSec(i).GenerateLoadsAndEnvelopeRatiosFromElement(Me, i, MyGeneralMode)
                End If


            Next
            ' Must come after the loop, because long bars are chained across neighbouring
            ' DetailSec entries.
            DetermineLongBarForAllSections()
        End Sub
        ''' <summary>
        ''' Variant of Generate_DetailedSections that uses each section's own Fc and Fy instead of a
        ''' library entry and sets every section's Type to Typ. The element type used for the load
        ''' lookup and the inclination comes from IsColumn, not from Typ. SectionPosition is not
        ''' assigned in this loop, so every section is set up with 0.
        ''' </summary>
        Public Sub Generate_DetailedSectionsSimple(ByRef Typ As Integer, ByRef IsColumn As Boolean, ByRef OptReslice As Boolean, ByRef OptGenerateEnvelopes As Boolean, ByRef RCS As RCsolver, ByRef MyGeneralMode As Integer, ByRef CurrentConcreteCode As Integer, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyGeneralInfo As ProjectInformation, ByRef P3 As Project3D_Deep)
            Dim N As Integer = Sections.GetUpperBound(0)
            ReDim DetailSec(N)
            Dim P As New PointLoading
            Dim SectionPosition As Integer
            Dim TOP As Boolean = True
            Dim kt As Double = RCS.Return_kt(MyGeneralInfo, ConcreteCodes(CurrentConcreteCode))
            Dim ElemType As Integer = GlobalVariables.ENUM_BEAM_ELEMENT
            If IsColumn = True Then
                TOP = False
                ElemType = GlobalVariables.ENUM_COLUMN_ELEMENT
            End If
            For i = 0 To N
                DetailSec(i) = New ConcreteDetailedSection
                P = ReturnCurrentPointLoad(i, ElemType, RCS)
                Sections(i).Fcd = RCS.Return_Fcd(Sections(i).Fc, ConcreteCodes(CurrentConcreteCode).gConc, ConcreteCodes(CurrentConcreteCode).acc, kt)
                Sections(i).Fyd = RCS.Return_Fyd(ConcreteCodes(CurrentConcreteCode), Sections(i).Fy, ConcreteCodes(CurrentConcreteCode).gSteel, MyGeneralInfo)
                Sections(i).Type = Typ
                If OptGenerateEnvelopes = True Then
                    DetailSec(i).Incline = DetailSec(i).SetInclinationFromLoad(P, ElemType)
                Else
                    DetailSec(i).Incline = 0
                End If
                DetailSec(i).SetFromConcreteSection(Sections(i), DetailSec(i).Incline, True, OptReslice, True, SectionPosition, TOP, MyRCsolver.GeneralMode, MCONC, MREB, MyGeneralInfo, P3)
                If OptGenerateEnvelopes = True Then
                    Dim PHI As Double = GFRP_DesignCode.Return_PHI_MAT(True, True)
                    DetailSec(i).GenerateEnvelope(MREB, MCONC, Sections(i), ConcreteCodes(CurrentConcreteCode), PHI, MyGeneralInfo, False, False, 0)
                    DetailSec(i).GenerateLoadsAndEnvelopeRatiosFromElement(Me, i, MyGeneralMode)
                End If
            Next
            DetermineLongBarForAllSections()
        End Sub
        ''' <summary>
        ''' Returns the element's own Load_Max object at POS, not a copy, for beam positions 0..2
        ''' and column positions 0..1; changes made through the result change the element. Any other
        ''' POS or Typ returns Nothing.
        ''' </summary>
        Public Function ReturnCurrentPointLoad(ByRef POS As Integer, ByRef Typ As Integer, ByRef RCS As RCsolver) As PointLoading
            Select Case Typ
                Case GlobalVariables.ENUM_BEAM_ELEMENT
                    Select Case POS
                        Case 0
                            ReturnCurrentPointLoad = Load_Max(POS)
                        Case 1
                            ReturnCurrentPointLoad = Load_Max(POS)
                        Case 2
                            ReturnCurrentPointLoad = Load_Max(POS)
                    End Select

                Case GlobalVariables.ENUM_COLUMN_ELEMENT
                    Select Case POS
                        Case 0
                            ReturnCurrentPointLoad = Load_Max(POS)
                        Case 1
                            ReturnCurrentPointLoad = Load_Max(POS)

                    End Select

            End Select
        End Function
        ''' <summary>
        ''' Applies an automatic bar choice for area Ast to section SC, using bar standard 2. For
        ''' sections not of type SEC_CIRCULAR_SOLID, the same bar goes on all four faces: nRtop on
        ''' top and bottom, nRsides on left and right. A circular section puts all nRtop bars in
        ''' RStop(0) and zeroes the other faces. When no solution is found, SC is left unchanged.
        ''' </summary>
        Public Sub SetBarsFromAutoDesign(ByRef IsColumn As Boolean, ByRef Ast As Double, ByRef SC As ConcreteSection, ByRef RCS As RCsolver, ByRef MyI As ProjectInformation)
            Dim nRtop, nRsides As Integer
            Dim SolutionFound As Boolean
            Dim R As Rebar = ReturnRequiredBars(IsColumn, Ast, SC, Rebars, 2, SolutionFound, nRtop, nRsides, RCS, MyI)
            If SolutionFound = True Then

                ' A negative nRtop leaves the faces untouched.
                If SC.Type <> SEC_CIRCULAR_SOLID Then
                    If nRtop >= 0 Then
                        SC.RStop(0).N = nRtop
                        SC.RSbot(0).N = nRtop
                        SC.RSleft(0).N = nRsides
                        SC.RSright(0).N = nRsides
                        SC.RStop(0).R = R
                        SC.RSbot(0).R = R
                        SC.RSleft(0).R = R
                        SC.RSright(0).R = R

                    End If
                Else
                    SC.RStop(0).R = R
                    SC.RStop(0).N = nRtop
                    SC.RSbot(0).N = 0
                    SC.RSleft(0).N = 0
                    SC.RSright(0).N = 0

                End If
            End If
        End Sub
        ''' <summary>
        ''' Chooses a bar for area Ast. DEFBar, the D of the first top bar of Sections(0), becomes
        ''' the minimum allowed D. The local MinDiameter of 4 is passed to the distributed routine
        ''' as its spacing factor MinSP. Code_Selected 0 and 2 follow Column_Reinf_Type,
        ''' Code_Selected 1 uses distributed bars, and any other value finds nothing. The function
        ''' returns Nothing when SolutionFound is False.
        ''' </summary>
        Public Function ReturnRequiredBars(ByRef IsColumn As Boolean, ByRef Ast As Double, ByRef SC As ConcreteSection, ByRef RB() As Rebar, ByRef Standrd As Integer, ByRef SolutionFound As Boolean, ByRef nRtop As Integer, ByRef nRside As Integer, ByRef RCS As RCsolver, ByRef MyI As ProjectInformation) As Rebar
            Dim R, RS As Rebar
            Dim MinDiameter As Double = 4

            nRtop = 4
            nRside = 0
            Dim DEFBar As Double = 1.2
            ' The 1.2 starting value is replaced at once, so Sections(0) must have a top row with
            ' a bar.
            DEFBar = Sections(0).RStop(0).R.D
            Dim SF1 As Boolean
            Select Case SC.Type
                Case SEC_RECTANGULAR

                    Select Case RCS.Code_Selected
                        Case 2
                            Select Case Column_Reinf_Type
                                Case Reinf_Type_Corner
                                    RS = ReturnRequiredBars_RectCorner(Ast, RB, Standrd, DEFBar, SF1)
                                    ' The corner layout is two bars on top and two on bottom,
                                    ' matching the four bars counted in
                                    ' ReturnRequiredBars_RectCorner.
                                    nRtop = 2
                                    nRside = 0
                                Case Reinf_Type_Continuous
                                    RS = ReturnRequiredBars_RectDistributed(Ast, SC, RB, Standrd, DEFBar, SF1, MinDiameter, nRtop, nRside, RCS, MyI)
                            End Select

                        Case 0
                            Select Case Column_Reinf_Type
                                Case Reinf_Type_Corner
                                    RS = ReturnRequiredBars_RectCorner(Ast, RB, Standrd, DEFBar, SF1)
                                    nRtop = 2
                                    nRside = 0
                                Case Reinf_Type_Continuous
                                    RS = ReturnRequiredBars_RectDistributed(Ast, SC, RB, Standrd, DEFBar, SF1, MinDiameter, nRtop, nRside, RCS, MyI)
                            End Select

                        Case 1
                            RS = ReturnRequiredBars_RectDistributed(Ast, SC, RB, Standrd, DEFBar, SF1, MinDiameter, nRtop, nRside, RCS, MyI)
                    End Select

                Case SEC_CIRCULAR_SOLID
                    ' For circular sections the count is computed for the section's current bar.
                    ' That routine may swap the bar for another through its ByRef argument, and RS
                    ' then reads whatever SC.RStop(0).R holds afterwards.
                    nRtop = ReturnRequiredBars_NumberCircular(Ast, SC.RStop(0).R, RB, Standrd, DEFBar, SF1)
                    RS = SC.RStop(0).R

            End Select
            SolutionFound = SF1
            If SF1 = True Then
                R = RS
            End If
            ReturnRequiredBars = R
        End Function
        ''' <summary>
        ''' Picks the bar of standard Standrd, with D at least MinDiameter, whose four-bar area is
        ''' the smallest that still covers Ast. Example: Ast = 800 with bar areas 113, 201 and 314
        ''' gives totals 452, 804 and 1256, so the 201 bar is returned. When no bar qualifies,
        ''' SolutionFound stays False and the result is Nothing.
        ''' </summary>
        Public Function ReturnRequiredBars_RectCorner(ByRef Ast As Double, ByRef RB() As Rebar, ByRef Standrd As Integer, ByRef MinDiameter As Double, ByRef SolutionFound As Boolean) As Rebar
            Dim i As Integer
            SolutionFound = False
            ' Large starting value, so the first qualifying bar replaces it.
            Dim MaxAst As Double = 10000000.0#
            ReturnRequiredBars_RectCorner = Nothing
            Dim CAst As Double
            For i = 0 To RB.GetUpperBound(0)
                If RB(i).Standard = Standrd Then
                    CAst = RB(i).Ast * 4
                    If CAst >= Ast And RB(i).D >= MinDiameter Then
                        SolutionFound = True
                        If CAst < MaxAst Then

                            MaxAst = CAst
                            ReturnRequiredBars_RectCorner = RB(i)
                        End If

                    End If
                End If
            Next
        End Function
        ''' <summary>
        ''' Sizes a layout that spreads one bar type along the four faces. For each candidate bar,
        ''' it finds a total count, splits it into ntop bars per top or bottom face and nsid per
        ''' side face in proportion to the face lengths, and applies the code and stirrup-leg
        ''' minimums. It keeps the candidate with the smallest area that covers Ast and leaves gaps
        ''' of at least MinSP times D on both faces. nRtop and nRside are written only for an
        ''' accepted bar.
        ''' </summary>
        Public Function ReturnRequiredBars_RectDistributed(ByRef Ast As Double, ByRef SC As ConcreteSection, ByRef RB() As Rebar, ByRef Standrd As Integer, ByRef MinDiameter As Double, ByRef SolutionFound As Boolean, ByRef MinSP As Double, ByRef nRtop As Integer, ByRef nRside As Integer, ByRef RCS As RCsolver, ByRef MyI As ProjectInformation) As Rebar
            Dim i, nsid, ntop As Integer
            SolutionFound = False
            Dim MaxAst As Double = 10000000.0#
            ReturnRequiredBars_RectDistributed = Nothing
            Dim CAst As Double
            Dim totalbars, MinBarsTop As Integer
            ' Under Code_Selected = 1, each top face needs at least three bars.
            MinBarsTop = 3
            For i = 0 To RB.GetUpperBound(0)
                If RB(i).Standard = Standrd And RB(i).D >= MinDiameter Then
                    ' Bars needed, rounded up: Ast = 1000 and bar Ast 201 give x = 4.98, so
                    ' totalbars = 5.
                    Dim x As Double = Ast / RB(i).Ast
                    totalbars = Microsoft.VisualBasic.Int(x)
                    If x > totalbars Then totalbars = totalbars + 1

                    ' Minimum totals by stirrup legs: 2 legs give 8 under Code_Selected = 1 and 4
                    ' otherwise, 3 legs give 8, and 4 legs give 12.
                    Select Case SC.N_stirrup_legs
                        Case 2
                            If RCS.Code_Selected = 1 Then
                                totalbars = Max(totalbars, 8)
                            Else
                                totalbars = Max(totalbars, 4)

                            End If

                        Case 3
                            totalbars = Max(totalbars, 8)
                        Case 4
                            totalbars = Max(totalbars, 12)
                    End Select
                    ' Rounds down to an even count: 5 becomes Int(2.5) * 2 = 4. The area check
                    ' further down then decides whether the chosen faces still carry enough.
                    totalbars = (Microsoft.VisualBasic.Int(totalbars / 2) * 2)
                    CAst = totalbars * RB(i).Ast
                    ' y divides the layout area by 2 * (H + Tw) / ConvDC less 8 times RStop(0).C.
                    ' The face counts below multiply y by the matching face term and divide by the
                    ' bar's Ast.
                    Dim y As Double = CAst / ((2 * ((SC.H + SC.Tw) / MyI.ConvDC)) - 8 * SC.RStop(0).C)
                    ' Top-face count from Tw / ConvDC less two RStop(0).C, times y, divided by the
                    ' bar's Ast and rounded up.
                    Dim xtop As Double = (y * ((SC.Tw / MyI.ConvDC) - 2 * SC.RStop(0).C)) / RB(i).Ast
                    ntop = Microsoft.VisualBasic.Int(xtop)
                    If xtop > ntop Then ntop = ntop + 1

                    If RCS.Code_Selected = 1 Then
                        ntop = Max(ntop, MinBarsTop)
                    Else
                        ntop = Max(ntop, 2)
                    End If

                    ' Three or four stirrup legs raise the top-face minimum to the leg count.
                    If SC.N_stirrup_legs = 3 Then ntop = Max(ntop, 3)
                    If SC.N_stirrup_legs = 4 Then ntop = Max(ntop, 4)

                    ' Side-face count from H the same way, less the two corner bars already
                    ' counted on the top and bottom faces, and not below zero.
                    Dim xside As Double = (y * ((SC.H / MyI.ConvDC) - 2 * SC.RStop(0).C)) / RB(i).Ast
                    nsid = Microsoft.VisualBasic.Int(xside)
                    If xside > nsid Then nsid = nsid + 1
                    nsid = nsid - 2
                    nsid = Max(nsid, 0)
                    'BARS ARE EQUALLY DISTRIBUTED
                    nsid = (Max(nsid, (totalbars - 2 * ntop) / 2))

                    ' Under Code_Selected = 1, side faces carry at least one bar, or two with four
                    ' stirrup legs.
                    If RCS.Code_Selected = 1 Then
                        nsid = Max(nsid, MinBarsTop - 2)
                        If SC.N_stirrup_legs = 4 Then nsid = Max(nsid, MinBarsTop - 1)
                    End If
                    ' The chosen faces must hold at least totalbars bars: ntop = 2 and nsid = 1
                    ' pass for up to 6 bars.
                    If totalbars <= (2 * nsid + 2 * ntop) Then


                        ' Area of the actual layout: bar Ast 201 with ntop = 2 and nsid = 1 gives
                        ' 201 * 2 * 3 = 1206, which covers Ast = 1000.
                        CAst = RB(i).Ast * 2 * (nsid + ntop)

                        If CAst >= Ast Then
                            ' Top-face gap check: the face term divided by the ntop - 1 gaps must
                            ' be at least MinSP times D. ntop is at least 2 here, so the division
                            ' is never by zero.
                            If ((SC.Tw - 2 * SC.RStop(0).C * MyI.ConvDC) / MyI.ConvDX / (ntop - 1)) >= MinSP * RB(i).D Then
                                ' The side-face check uses nsid + 1 gaps, counting the corner bars
                                ' at both ends.
                                If (SC.H - (2 * SC.RStop(0).C * MyI.ConvDC)) / MyI.ConvDX / (nsid + 1) >= MinSP * RB(i).D Then
                                    ' Among candidates that pass, the one with the smallest layout
                                    ' area wins.
                                    If CAst < MaxAst Then
                                        MaxAst = CAst
                                        SolutionFound = True

                                        ReturnRequiredBars_RectDistributed = RB(i)
                                        nRside = nsid
                                        nRtop = ntop
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If
            Next
        End Function
        ''' <summary>
        ''' Returns the bar count for a circular section, never below 6. If R has a D below
        ''' MinDiameter, it is first replaced by the bar of the standard with the smallest D above
        ''' MinDiameter. When the count ends at 6, a bar with a smaller D that still covers Ast with
        ''' six bars replaces R. R is ByRef, so the replacement reaches the caller. SolutionFound is
        ''' set True on every path.
        ''' </summary>
        Public Function ReturnRequiredBars_NumberCircular(ByRef Ast As Double, ByRef R As Rebar, ByRef RB() As Rebar, ByRef Standrd As Integer, ByRef MinDiameter As Double, ByRef SolutionFound As Boolean) As Integer
            Dim i As Integer
            Dim ntot As Integer
            Dim MinD As Double = 1000000
            If R.D < MinDiameter Then
                For i = 0 To RB.GetUpperBound(0)

                    ' Strictly greater than MinDiameter; the loop keeps the smallest such D in the
                    ' standard.
                    If RB(i).Standard = Standrd And RB(i).D > MinDiameter And RB(i).D < MinD Then
                        R = RB(i)
                        MinD = RB(i).D
                    End If
                Next
            End If
            If Ast > 0 Then
                ' Integer assignment rounds: Ast = 1500 and bar Ast 201 give 7.46, stored as 7.
                ' The next line adds one because 7 * 201 = 1407 is below 1500, giving 8. With Ast
                ' at 0 or below, ntot stays 0.
                ntot = Ast / R.Ast
            End If
            ' Rounding both sides to 3 decimals stops floating-point noise from adding a bar when
            ' the areas match exactly.
            If Math.Round(ntot * R.Ast, 3) < Math.Round(Ast, 3) Then ntot = ntot + 1
            SolutionFound = True
            ' Six is the floor, so Ast = 0 still gives 6 bars.
            ntot = Max(ntot, 6)
            If ntot = 6 Then
                Dim MinD1 As Double = R.D
                For i = 0 To RB.GetUpperBound(0)

                    ' Keeps the thinnest bar above MinDiameter whose six-bar area still covers
                    ' Ast. Example: Ast = 600 and a bar with Ast 113 give 6 * 113 = 678, so that
                    ' bar is accepted.
                    If RB(i).Standard = Standrd And RB(i).D > MinDiameter And RB(i).D < MinD1 Then
                        If ntot * RB(i).Ast >= Ast Then
                            R = RB(i)
                            MinD1 = RB(i).D
                        End If
                    End If
                Next
            End If
            ReturnRequiredBars_NumberCircular = ntot
        End Function
        ''' <summary>
        ''' Adds the envelope of DetailSec(Indx) as a curve, coloured black, red or blue for
        ''' positions 0, 1 and 2. When requested, it also adds the applied load points as
        ''' unconnected crosses and a section image. Any exception, such as a missing DetailSec, is
        ''' swallowed, and the graph keeps whatever curves were added before it.
        ''' </summary>
        Public Sub GenerateCorrelationGraph(ByRef C As CorrelationValuePicker, ByRef Indx As Integer, ByRef AddLoadsB As Boolean, ByRef AddImg As Boolean)

            Dim CName As String
            Dim MyColor As Color
            Try
                CName = GetSectionPositionString(Indx, Type)
                Select Case Indx
                    Case 0
                        MyColor = Color.Black
                    Case 1
                        MyColor = Color.Red
                    Case 2
                        MyColor = Color.Blue
                End Select

                ' The curve plots Menv against Nenv, so moment runs along X and axial force along
                ' Y, matching the axis titles set by GenerateEnvelopeGraphsBasedOnProblemType.
                Dim ANRCurve As New GraphCurve(CName, MyColor, DetailSec(Indx).Menv, DetailSec(Indx).Nenv)
                ANRCurve.Symbol = ZedGraph.SymbolType.None
                ANRCurve.Width = 2
                C.addCurve(ANRCurve)

                If AddLoadsB = True Then
                    ' Load points are added only when the detailed section has Mload filled in.
                    If DetailSec(Indx).Mload Is Nothing = False Then
                        Dim Appliedload As New GraphCurve("Load combination", Color.Black, DetailSec(Indx).Mload, DetailSec(Indx).Nload)
                        Appliedload.Symbol = ZedGraph.SymbolType.XCross
                        C.addCurve(Appliedload)
                        Appliedload.myCurve.Line.IsVisible = False
                    End If
                End If

                If AddImg = True Then
                    AddNaxisImgToCorrelationControl(C, Indx)
                End If


            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Draws a short red line near the upper right of the plot at angle
        ''' DetailSec(indx).Incline. The centre sits one tenth of each axis range in from the
        ''' maximum. Example: X from 0 to 100, Y from 0 to 50 and Incline 0 give a line from (85,
        ''' 45) to (95, 45). The axis scales must already be set, so call it after the curves are
        ''' added.
        ''' </summary>
        Public Sub AddNAxisToObjCorrelation(ByRef C As CorrelationValuePicker, ByRef indx As Integer)
            Dim MaxX As Double = C.GraphControl.GraphPane.XAxis.Scale.Max
            Dim MaxY As Double = C.GraphControl.GraphPane.YAxis.Scale.Max
            Dim MinX As Double = C.GraphControl.GraphPane.XAxis.Scale.Min
            Dim MinY As Double = C.GraphControl.GraphPane.YAxis.Scale.Min
            Dim dx, dY As Double
            dx = (MaxX - MinX) / 10
            dY = (MaxY - MinY) / 10
            Dim Xo As Double = MaxX - dx
            Dim Yo As Double = MaxY - dY

            ' The half-length is 0.5 * dx along X and 0.5 * dY along Y, so the drawn slope follows
            ' the axis scaling rather than the true angle.
            MaxX = Xo + 0.5 * dx * Math.Cos(DetailSec(indx).Incline)
            MaxY = Yo + 0.5 * dY * Math.Sin(DetailSec(indx).Incline)
            MinX = Xo - 0.5 * dx * Math.Cos(DetailSec(indx).Incline)
            MinY = Yo - 0.5 * dY * Math.Sin(DetailSec(indx).Incline)

            Dim Myline As New LineObj(Color.Red, MinX, MinY, MaxX, MaxY)
            C.GraphControl.GraphPane.GraphObjList.Add(Myline)

        End Sub
        ''' <summary>
        ''' Renders the detailed section into a 200 by 200 bitmap and pins it to the top right of
        ''' the pane as an unscaled image. GraphObjList is cleared first, which also removes lines
        ''' added by AddNAxisToObjCorrelation, so that routine has to run after this one if both are
        ''' wanted.
        ''' </summary>
        Public Sub AddNaxisImgToCorrelationControl(ByRef C As CorrelationValuePicker, ByRef indx As Integer)
            ' Rectangle in pane fractions: left edge at 0.7, width and height 0.35, aligned to the
            ' right and top.
            Dim RecImg As New RectangleF(0.7, 0, 0.35, 0.35)
            Dim BM As New Bitmap(200, 200)
            Dim g As Graphics = Graphics.FromImage(BM)
            Dim Gpath As New GraphicsPath
            ' A fresh ProjectInformation receives the drawing window that SetDrawScale computes
            ' for the bitmap.
            Dim MyG As New ProjectInformation
            Dim MyCSCL As Double = DetailSec(indx).SetDrawScale(0, 0, 200, 200, MyG)
            C.GraphControl.GraphPane.GraphObjList.Clear()
            DetailSec(indx).Draw(g, False, False, MyCSCL, 0, 0, MyG, Gpath, 0, True, True)
            ' The Graphics and path are released before the bitmap is handed to ZedGraph, which
            ' keeps the bitmap itself.
            g.Dispose()
            Gpath.Dispose()
            Dim imgobj As New ImageObj(BM, RecImg, CoordType.PaneFraction, AlignH.Right, AlignV.Top)
            imgobj.IsScaled = False


            C.GraphControl.GraphPane.GraphObjList.Add(imgobj)

        End Sub
        ''' <summary>
        ''' Chooses a label for section indx from Reports.Lstr texts. Index 0, and any index that
        ''' matches no case, gets text 62 (65 when Ptype is 1). Index 1 gets text 63 with exactly
        ''' three sections, "Section 2" with more, and text 64 (66 for Ptype 1) when it is the last
        ''' section. The last index of a longer element gets 64 (65 for Ptype 1). Case 1 is tested
        ''' first, so a two-section element's index 1 takes the Case 1 path.
        ''' </summary>
        Public Function GetSectionPositionString(ByRef indx As Integer, ByRef Ptype As Integer) As String
            Dim CName As String = Reports.Lstr(62)
            If Ptype = 1 Then CName = Reports.Lstr(65)
            Select Case indx
                Case 1
                    If indx < Sections.GetUpperBound(0) Then
                        If Sections.GetUpperBound(0) = 2 Then
                            CName = Reports.Lstr(63)
                        Else
                            CName = "Section " & CStr(indx + 1)
                        End If
                    Else
                        CName = Reports.Lstr(64)
                        If Ptype = 1 Then CName = Reports.Lstr(66)
                    End If
                Case Sections.GetUpperBound(0)
                    CName = Reports.Lstr(64)
                    If Ptype = 1 Then CName = Reports.Lstr(65)
            End Select
            GetSectionPositionString = CName
        End Function
        ''' <summary>
        ''' Builds parallel arrays of moment, axial force, description and position from the
        ''' element's max and min loads, skipping zero loads. Moments are resultant magnitudes, so
        ''' their sign comes from LOADSIGN alone: beam end loads are made negative, while the beam
        ''' middle and the column loads stay positive. For columns, load index 1 (top) is labelled
        ''' start and index 0 end.
        ''' </summary>
        Public Sub GenerateLoadMomentAxialArrays(ByRef M() As Double, ByRef N() As Double, ByRef DES() As String, ByRef Indx() As Integer)
            M = Nothing
            N = Nothing
            DES = Nothing
            Indx = Nothing
            Select Case Type
                Case ENUM_BEAM_ELEMENT
                    AddLoadIfApplicable(Load_Max(0), M, N, DES, "Start load max", Indx, 0, -1)
                    AddLoadIfApplicable(Load_Min(0), M, N, DES, "Start load min", Indx, 0, -1)

                    AddLoadIfApplicable(Load_Max(ENUM_SECTION_MIDDLE), M, N, DES, "Middle load max", Indx, 1, 1)
                    AddLoadIfApplicable(Load_Min(ENUM_SECTION_MIDDLE), M, N, DES, "Middle load min", Indx, 1, 1)
                    AddLoadIfApplicable(Load_Max(ENUM_SECTION_RIGHT), M, N, DES, "End load max", Indx, 2, -1)
                    AddLoadIfApplicable(Load_Min(ENUM_SECTION_RIGHT), M, N, DES, "End load min", Indx, 2, -1)

                Case ENUM_COLUMN_ELEMENT
                    AddLoadIfApplicable(Load_Max(1), M, N, DES, "Start load max", Indx, 0, 1)
                    AddLoadIfApplicable(Load_Min(1), M, N, DES, "Start load min", Indx, 0, 1)

                    AddLoadIfApplicable(Load_Max(0), M, N, DES, "End load max", Indx, 1, 1)

                    AddLoadIfApplicable(Load_Min(0), M, N, DES, "End load min", Indx, 1, 1)

            End Select


        End Sub
        ''' <summary>
        ''' Overload filtered by position. In general mode 2 it copies Mxx and N from Load_Envelope,
        ''' ignores POS, and leaves DES and Indx Nothing. Otherwise it adds the max and min loads
        ''' for the single position POS, with the labels and LOADSIGN values written in its calls.
        ''' </summary>
        Public Sub GenerateLoadMomentAxialArrays(ByRef M() As Double, ByRef N() As Double, ByRef DES() As String, ByRef Indx() As Integer, ByVal POS As Integer, ByRef MyGeneralMode As Integer)
            Dim i As Integer
            M = Nothing
            N = Nothing
            DES = Nothing
            Indx = Nothing
            If MyGeneralMode = 2 Then
                If Load_Envelope Is Nothing = False Then
                    Dim nEnv As Integer = Load_Envelope.GetUpperBound(0)
                    If nEnv >= 0 Then
                        ' ReDim Preserve on a Nothing array simply allocates it; nEnv = 4 gives
                        ' five points.
                        ReDim Preserve M(nEnv)
                        ReDim Preserve N(nEnv)
                        For i = 0 To nEnv
                            M(i) = Load_Envelope(i).Mxx
                            N(i) = Load_Envelope(i).N
                        Next
                    End If
                End If
            Else
                Select Case Type
                    Case ENUM_BEAM_ELEMENT
                        Select Case POS
                            Case 0
                                AddLoadIfApplicable(Load_Max(0), M, N, DES, "Start load max", Indx, 0, -1)
                                AddLoadIfApplicable(Load_Min(0), M, N, DES, "Start load min", Indx, 0, -1)
                            Case 1
                                AddLoadIfApplicable(Load_Max(ENUM_SECTION_MIDDLE), M, N, DES, "Middle load max", Indx, 1, 1)
                                AddLoadIfApplicable(Load_Min(ENUM_SECTION_MIDDLE), M, N, DES, "Middle load min", Indx, 1, 1)
                            Case 2
                                AddLoadIfApplicable(Load_Max(ENUM_SECTION_RIGHT), M, N, DES, "End load max", Indx, 2, -1)
                                AddLoadIfApplicable(Load_Min(ENUM_SECTION_RIGHT), M, N, DES, "End load min", Indx, 2, -1)
                        End Select

                    Case ENUM_COLUMN_ELEMENT
                        Select Case POS
                            Case 0
                                AddLoadIfApplicable(Load_Max(ENUM_SECTION_MIDDLE), M, N, DES, "Start load max", Indx, 0, 1)
                                AddLoadIfApplicable(Load_Min(ENUM_SECTION_MIDDLE), M, N, DES, "Start load min", Indx, 0, 1)
                            Case 1
                                AddLoadIfApplicable(Load_Max(0), M, N, DES, "End load max", Indx, 1, 1)
                                AddLoadIfApplicable(Load_Min(0), M, N, DES, "End load min", Indx, 1, 1)

                        End Select
                End Select
            End If


        End Sub
        ''' <summary>
        ''' Appends one point to the four parallel arrays when the load is non-zero. M's bound sets
        ''' the new length, so the arrays must start either all Nothing or all the same length.
        ''' Example: with two points already stored, a new load goes to index 2 with moment MM *
        ''' LOADSIGN.
        ''' </summary>
        Public Sub AddLoadIfApplicable(ByRef L As PointLoading, ByRef M() As Double, ByRef N() As Double, ByRef S() As String, ByRef DES1 As String, ByRef Indx() As Integer, ByRef SEC_POS As Integer, ByVal LOADSIGN As Double)
            Dim i As Integer = -1
            Dim MM, NN As Double
            If LoadIsNotZero(L, MM, NN) = True Then

                If M Is Nothing = False Then
                    i = M.GetUpperBound(0)
                End If
                i = i + 1
                ReDim Preserve M(i)
                ReDim Preserve N(i)
                ReDim Preserve S(i)
                ReDim Preserve Indx(i)
                M(i) = MM * LOADSIGN
                N(i) = NN
                S(i) = DES1
                Indx(i) = SEC_POS


            End If

        End Sub
        ''' <summary>
        ''' Reduces a load to a resultant moment and an axial force and reports whether either is
        ''' non-zero. Mxx = 3 and Myy = 4 give M = 5. A load with only shear or torsion counts as
        ''' zero.
        ''' </summary>
        Public Function LoadIsNotZero(ByRef L As PointLoading, ByRef M As Double, ByRef N As Double) As Boolean
            M = Math.Sqrt(Math.Pow(L.Mxx, 2) + Math.Pow(L.Myy, 2))
            N = L.N
            If M <> 0 Or N <> 0 Then
                LoadIsNotZero = True
            Else
                LoadIsNotZero = False
            End If
        End Function
        ''' <summary>
        ''' Sets the drawing scale for the beam side view and writes the model-space window into
        ''' MyG. The horizontal scale fits L into the width less Xo and two offsets. The vertical
        ''' scale fits the spread of y values over the vertices of DetailSec(0)'s second polygon,
        ''' divided by ConvLD, into the height. Taking the smaller keeps the aspect ratio. Example:
        ''' width 600, Xo 0, Offset 20 and L = 3 give about 186.7 pixels per unit horizontally.
        ''' </summary>
        Public Function SetScaleAndInfoSideView(ByRef Width As Integer, ByRef Height As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Offset As Integer, ByRef MyG As ProjectInformation) As Double
            Dim dlx, dly As Double
            Dim cscl As Double
            Dim C As Double = GeneralInfo.ConvLD
            dlx = Width - Xo - Offset * 2
            dly = Height - Yo - Offset * 2
            dlx = dlx / L
            Dim YTop, YbOT As Double
            YTop = DetailSec(0).MyPoly.polygons(1).vertex(1).y
            YbOT = DetailSec(0).MyPoly.polygons(1).vertex(1).y
            Dim i As Integer
            For i = 1 To DetailSec(0).MyPoly.polygons(1).vertex.Count - 1
                YTop = Math.Max(YTop, DetailSec(0).MyPoly.polygons(1).vertex(i).y)
                YbOT = Math.Min(YbOT, DetailSec(0).MyPoly.polygons(1).vertex(i).y)
            Next
            ' Vertical pixels per unit: the available height times C, divided by the vertex
            ' spread.
            dly = dly * C / (YTop - YbOT)
            cscl = Math.Min(dly, dlx)
            ' Top sits Offset pixels above the highest vertex, and Left is Offset pixels before x
            ' = 0, so the element starts Offset pixels in from Xo.
            MyG.Top = (YTop / C) + (Offset / cscl)
            MyG.Left = (0 - Offset) / cscl
            MyG.Bottom = MyG.Top - ((Height - Yo) / cscl)
            MyG.Right = MyG.Left + ((Width + Xo) / cscl)
            SetScaleAndInfoSideView = cscl
        End Function
        ''' <summary>
        ''' Draws the beam elevation: the concrete outline from x = 0 to L, grey lines at the vertex
        ''' heights, section boundaries as dashed lines, each section's bars as thick lines at their
        ''' Y, dimension labels, ShearReinfPosition lines, the critical zones and, optionally, the
        ''' long-bar schedule below. It relies on SCL and MyG from SetScaleAndInfoSideView and on
        ''' DetailSec being built.
        ''' </summary>
        Public Sub DrawSideView(ByRef g As Graphics, ByRef SCL As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As ProjectInformation, ByRef OptPlotShearPos As Boolean, ByRef OptPlotLongBars As Boolean, ByRef OptShowRealDimensions As Boolean)
            Dim xL, xR As Integer
            Dim xstart As Double = 0.0#
            Dim xend As Double = L
            ' Vertex and bar Y values are divided by this factor, which multiplies them by ConvDX,
            ' before the scale is applied.
            Dim TXTScal As Double = (1 / GeneralInfo.ConvDX)
            xL = Xo + ((xstart - MyG.Left) * SCL)
            xR = Xo + ((xend - MyG.Left) * SCL)
            Dim YTop, YbOT As Double
            Dim yL, yR As Integer
            YTop = DetailSec(0).MyPoly.polygons(1).vertex(1).y
            YbOT = DetailSec(0).MyPoly.polygons(1).vertex(1).y
            Dim i As Integer
            For i = 1 To DetailSec(0).MyPoly.polygons(1).vertex.Count - 1
                YTop = Math.Max(YTop, DetailSec(0).MyPoly.polygons(1).vertex(i).y)
                YbOT = Math.Min(YbOT, DetailSec(0).MyPoly.polygons(1).vertex(i).y)
            Next
            ' yL is the pixel row of the highest vertex and yR of the lowest. Screen Y grows
            ' downward, hence the subtraction from MyG.Top.
            yL = Yo + ((MyG.Top * SCL) - (YTop * SCL / TXTScal))
            yR = Yo + ((MyG.Top * SCL) - (YbOT * SCL / TXTScal))
            Dim gCrack As New Drawing2D.GraphicsPath
            Dim xbar As Integer
            gCrack.AddLine(xL, yL, xR, yL)
            gCrack.AddLine(xR, yL, xR, yR)
            gCrack.AddLine(xR, yR, xL, yR)
            gCrack.CloseFigure()
            g.FillPath(Brushes.LightGray, gCrack)
            g.DrawPath(Pens.DarkGray, gCrack)
            ' One grey horizontal line per vertex height, from vertex 1 onward.
            For i = 1 To DetailSec(0).MyPoly.polygons(1).vertex.Count - 1
                xbar = Yo + ((MyG.Top * SCL) - (DetailSec(0).MyPoly.polygons(1).vertex(i).y * SCL / TXTScal))
                g.DrawLine(Pens.DarkGray, xL, xbar, xR, xbar)
            Next

            Dim j As Integer = DetailSec.GetUpperBound(0)
            Dim xbars(j + 1) As Integer
            Dim SecLength(j) As Double
            xbars(0) = Xo + ((xstart - MyG.Left) * SCL)
            Dim RW As Integer = 1
            Dim XSCALE(j) As Double

            ' Three sections split L as 1/6, 2/3 and 1/6, matching DetermineLongBarForAllSections.
            ' L = 3 gives 0.5, 2 and 0.5, with boundaries at 0, 0.5, 2.5 and 3 from the start.
            ' XSCALE holds each part length times 1000 for the labels.
            If j = 2 Then

                SecLength(0) = L / 6
                SecLength(2) = L / 6
                SecLength(1) = L - SecLength(0) - SecLength(2)
                For i = 0 To j
                    XSCALE(i) = Math.Round(SecLength(i) * 1000, 0)
                    xbars(i + 1) = Math.Round(xbars(i) + (SecLength(i) * SCL))

                Next
                ' The last boundary is recomputed from the full length, so rounding of the parts
                ' cannot leave a gap at the end.
                xbars(j + 1) = Math.Round(xbars(0) + L * SCL)
            Else

                ' Other counts use equal parts. SecLength here is the running distance to the end
                ' of part i, so each boundary is offset from xbars(0), not from the previous
                ' boundary.
                For i = 0 To j
                    SecLength(i) = L * (i + 1) / (j + 1)
                    XSCALE(i) = (L / (j + 1) * 1000)
                    xbars(i + 1) = Math.Round(xbars(0) + (SecLength(i) * SCL))

                Next
            End If
            ' Dashed lines mark the boundaries between sections, skipping the two element ends.
            Dim DottPen As New Pen(Color.DarkGray)
            DottPen.DashStyle = Drawing2D.DashStyle.Dash
            For i = 1 To j
                g.DrawLine(DottPen, xbars(i), yL, xbars(i), yR)

            Next
            Dim SPen As New Pen(Color.Black)
            Dim xtext As Integer
            ' xtext and YtextBot start at mid-height and then widen to the lowest and highest bar
            ' rows drawn; the ShearReinfPosition lines span this range.
            xtext = Math.Round((yL + yR) / 2)
            Dim YtextBot As Integer = xtext
            Dim fNm As New Font("Times New Roman", 11, FontStyle.Regular)
            For i = 0 To j
                If DetailSec(i).MyRB Is Nothing = False Then
                    For k = 0 To DetailSec(i).MyRB.GetUpperBound(0)
                        ' Pen width follows RB.D times 0.1 at the drawing scale, with a floor of 2
                        ' pixels.
                        RW = Math.Max(2, (DetailSec(i).MyRB(k).RB.D * 0.1 * SCL / TXTScal))
                        SPen.Width = RW
                        xbar = Yo + ((MyG.Top * SCL) - (DetailSec(i).MyRB(k).Y * SCL / TXTScal))
                        g.DrawLine(SPen, xbars(i), xbar, xbars(i + 1), xbar)
                        xtext = Math.Max(xtext, xbar)
                        YtextBot = Math.Min(YtextBot, xbar)

                    Next
                End If

                'Write L
                If OptShowRealDimensions = True Then
                    ' Real lengths come from XSCALE; otherwise each part is tagged L1, L2 and so
                    ' on.
                    MODgraphs.DrawDimension(g, xbars(i), yL, xbars(i + 1), yL, 10, -10, Math.Round(XSCALE(i), 0) & GeneralInfo.UnitD, Color.Black, fNm)

                Else
                    MODgraphs.DrawDimension(g, xbars(i), yL, xbars(i + 1), yL, 10, -10, "L" & CStr(i + 1), Color.Black, fNm)

                End If
            Next
            ' The overall dimension sits farther out (-35) than the per-section ones (-10), so the
            ' two rows do not overlap.
            MODgraphs.DrawDimension(g, xbars(0), yL, xbars(j + 1), yL, 10, -35, "L= " & Math.Round(L * GeneralInfo.ConvLD, 0) & " " & GeneralInfo.UnitD, Color.Black, fNm)
            'write Distances
            If ShearReinfPosition Is Nothing = False Then
                xtext = xtext + 3
                YtextBot = YtextBot - 3
                ' Line width from the first entry of DetailSec(0).MyRV, with a floor of 1 pixel.
                RW = Math.Max(1, (DetailSec(0).MyRV(0).RB.D * 0.1 * SCL / TXTScal))
                SPen.Width = RW
                Dim CXbar As Integer
                For i = 0 To ShearReinfPosition.GetUpperBound(0)
                    ' Positions are distances from the element start, scaled to pixels from
                    ' xbars(0).
                    CXbar = xbars(0) + ShearReinfPosition(i) * SCL
                    g.DrawLine(SPen, CXbar, YtextBot, CXbar, xtext)
                Next

                If OptPlotShearPos = True Then
                    Dim XcritLeft, XcritRight As Integer
                    ' Critical zones start after the end offset plus the first-bar distance.
                    ' Example: xL = 100, offset 0, first bar 0.05 and SCL = 200 put XbarStart at
                    ' 110.
                    Dim XbarStart As Integer = Math.Round(xL + (L_offser_Start + L_first_bar_Start) * SCL)
                    Dim XbarEnd As Integer = Math.Round(xR - (L_offset_End + L_first_bar_End) * SCL)
                    XcritLeft = Math.Round(XbarStart + Lcrit_Start * SCL)
                    XcritRight = Math.Round(XbarEnd - Lcrit_End * SCL)

                    ' If the two zones overlap, both are cut at their common midpoint so their
                    ' labels do not cross.
                    XcritLeft = Math.Min(XcritLeft, 0.5 * (XcritLeft + XcritRight))
                    XcritRight = Math.Max(XcritRight, 0.5 * (XcritLeft + XcritRight))
                    Dim TxtLeft As String
                    If Lcrit_Start > 0 Then
                        TxtLeft = "Lcrit= " & Math.Round(Lcrit_Start * GeneralInfo.ConvLD) & " " & GeneralInfo.UnitD
                        MODgraphs.DrawDimension(g, XbarStart, yR, XcritLeft, yR, 10, 25, TxtLeft, Color.Black, fNm)
                    End If
                    If Lcrit_End > 0 Then
                        TxtLeft = "Lcrit= " & Math.Round(Lcrit_End * GeneralInfo.ConvLD) & " " & GeneralInfo.UnitD
                        MODgraphs.DrawDimension(g, XcritRight, yR, XbarEnd, yR, 10, 25, TxtLeft, Color.Black, fNm)
                    End If
                    ' j is reused for the last section, whose Rv.Name and spacing label the zone
                    ' at the end.
                    j = Sections.GetUpperBound(0)
                    If Lcrit_Start > 0 Then
                        TxtLeft = Sections(0).Rv.Name & "/" & Math.Round(Sections(0).Shear_Spacing_Critical, Project3D.GeneralInfo.RoundDX) & " " & GeneralInfo.UnitD
                        MODgraphs.DrawDimension(g, XbarStart, yR + 35, XcritLeft, yR + 35, 10, -10, TxtLeft, Color.Black, fNm)
                    End If
                    If Lcrit_End > 0 Then
                        TxtLeft = Sections(j).Rv.Name & "/" & Math.Round(Sections(j).Shear_Spacing_Critical, Project3D.GeneralInfo.RoundDX) & " " & GeneralInfo.UnitD
                        MODgraphs.DrawDimension(g, XcritRight, yR + 35, XbarEnd, yR + 35, 10, -10, TxtLeft, Color.Black, fNm)
                    End If
                    ' The middle stretch is labelled, with the non-critical spacing, only when the
                    ' two zones leave some length.
                    If L - Lcrit_Start - Lcrit_End > 0 Then
                        TxtLeft = Math.Round((L - Lcrit_Start - Lcrit_End) * GeneralInfo.ConvLD) & " " & GeneralInfo.UnitD
                        MODgraphs.DrawDimension(g, XcritLeft, yR, XcritRight, yR, 10, 25, TxtLeft, Color.Black, fNm)
                        TxtLeft = Sections(j).Rv.Name & "/" & Math.Round(ShearReinfSpacing_NotCritical, Project3D.GeneralInfo.RoundDX) & " " & GeneralInfo.UnitD
                        MODgraphs.DrawDimension(g, XcritLeft, yR + 35, XcritRight, yR + 35, 10, -10, TxtLeft, Color.Black, fNm)

                    End If

                End If

            End If

            ' Long-bar schedule: one line per run, drawn from POS1 to POS2 below the element, 25
            ' pixels apart, plus 35 more where a run's Y is more than 10 below the previous run's.
            ' LongBars is sorted by descending Y, so the extra gap appears where the list moves to
            ' a lower row of bars. SideViewGetAdditionalVerticalPixels repeats this spacing to
            ' size the canvas.
            If LongBars Is Nothing = False And OptPlotLongBars = True Then
                Dim xDown, LENBar As Double
                Dim TXT As String
                Dim LPEN As New Pen(Color.Black, 2)
                Dim ytxt As Integer = yR + 30
                For i = 0 To LongBars.GetUpperBound(0)
                    LENBar = 0
                    xL = Xo + ((LongBars(i).POS1 - MyG.Left) * SCL)
                    xR = Xo + ((LongBars(i).POS2 - MyG.Left) * SCL)

                    If i > 0 Then
                        If LongBars(i).Y < LongBars(i - 1).Y - 10 Then
                            LENBar = 35
                        End If
                    End If
                    ytxt = ytxt + 25 + LENBar
                    xDown = Math.Round((LongBars(i).POS2 - LongBars(i).POS1) * GeneralInfo.ConvLD, 0)
                    TXT = LongBars(i).nBars & " " & LongBars(i).RB.Name & " L= " & xDown & " " & GeneralInfo.UnitD
                    ' Centres the label under the run using the measured text width.
                    Dim xPos As Integer = ((xL + xR) / 2) - (g.MeasureString(TXT, fNm).Width / 2)
                    g.DrawLine(LPEN, xL, ytxt, xR, ytxt)
                    g.DrawString(TXT, fNm, Brushes.Black, xPos, ytxt)
                Next
                LPEN.Dispose()
            End If
            DottPen.Dispose()
            SPen.Dispose()
            fNm.Dispose()
        End Sub
        ''' <summary>
        ''' Column version of the side view, drawn upright. The element runs from the top row (model
        ''' height L) down to 0, and the section spread lies across X. Sections are equal parts of
        ''' L, ShearReinfPosition lines are placed upward from the bottom edge, and offsets and
        ''' zones are dimensioned on the right side. It needs SCL and MyG from
        ''' SetScaleAndInfoSideViewColumn and a built DetailSec.
        ''' </summary>
        Public Sub DrawSideViewColumn(ByRef g As Graphics, ByRef SCL As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As ProjectInformation, ByRef OptPlotShearPos As Boolean, ByRef OptPlotLongBars As Boolean, ByRef OptShowRealDimensions As Boolean, ByRef RCS As RCsolver)
            Dim xs, xend As Double

            Dim C As Double = GeneralInfo.ConvLD
            Dim xL, xR As Integer
            xL = Xo + ((xs - MyG.Left) * SCL)
            xR = Xo + ((xend - MyG.Left) * SCL)
            Dim xstart As Double = L
            xend = 0.0#

            Dim YTop, YbOT As Double


            Dim yL, yR As Integer
            ' yL is the top edge (model height L) and yR the bottom edge (0).
            yL = Yo + ((MyG.Top - xstart) * SCL)
            yR = Yo + ((MyG.Top - xend) * SCL)
            YTop = DetailSec(0).MyPoly.polygons(1).vertex(1).y
            YbOT = DetailSec(0).MyPoly.polygons(1).vertex(1).y
            Dim i As Integer
            For i = 1 To DetailSec(0).MyPoly.polygons(1).vertex.Count - 1
                ' Here YTop collects the minimum vertex y and YbOT the maximum, so xL is the
                ' smaller pixel X.
                YTop = Math.Min(YTop, DetailSec(0).MyPoly.polygons(1).vertex(i).y)
                YbOT = Math.Max(YbOT, DetailSec(0).MyPoly.polygons(1).vertex(i).y)
            Next
            xL = Xo + ((YTop * SCL / C) - (MyG.Left * SCL))
            xR = Xo + ((YbOT * SCL / C) - (MyG.Left * SCL))
            Dim gCrack As New Drawing2D.GraphicsPath
            Dim XBar As Integer
            gCrack.AddLine(xL, yL, xR, yL)
            gCrack.AddLine(xR, yL, xR, yR)
            gCrack.AddLine(xR, yR, xL, yR)
            gCrack.CloseFigure()
            g.FillPath(Brushes.LightGray, gCrack)
            g.DrawPath(Pens.DarkGray, gCrack)
            '=======DRAW ROWS=================
            For i = 1 To DetailSec(0).MyPoly.polygons(1).vertex.Count - 1
                XBar = Xo + ((DetailSec(0).MyPoly.polygons(1).vertex(i).y * SCL / C) - (MyG.Left * SCL))
                g.DrawLine(Pens.DarkGray, XBar, yL, XBar, yR)
            Next

            Dim j As Integer = DetailSec.GetUpperBound(0)
            Dim ybars(j + 1) As Integer
            Dim SecLength(j) As Double
            ybars(0) = Yo + ((MyG.Top - xstart) * SCL)
            Dim RW As Integer = 1
            Dim XSCALE(j) As Double


            ' Equal parts: SecLength is the running distance from the top, and XSCALE is one part
            ' length in display units. Two sections with L = 3 put boundaries at 1.5 and 3 from
            ' the top.
            For i = 0 To j
                SecLength(i) = L * (i + 1) / (j + 1)
                XSCALE(i) = (L / (j + 1) * GeneralInfo.ConvLD)
                ybars(i + 1) = Math.Round(ybars(0) + (SecLength(i) * SCL))
            Next

            Dim DottPen As New Pen(Color.DarkGray)
            DottPen.DashStyle = Drawing2D.DashStyle.Dash
            For i = 1 To j

                g.DrawLine(DottPen, xL, ybars(i), xR, ybars(i))

            Next

            Dim SPen As New Pen(Color.Black)
            Dim xtext As Integer
            xtext = Math.Round((xL + xR) / 2)
            Dim YtextBot As Integer = xtext
            Dim fNm As New Font("Times New Roman", 11, FontStyle.Regular)
            For i = 0 To j
                If DetailSec(i).MyRB Is Nothing = False Then
                    For k = 0 To DetailSec(i).MyRB.GetUpperBound(0)
                        ' Line width from RB.D at the drawing scale, with a floor of 2 pixels;
                        ' unlike the beam view, there is no 0.1 factor.
                        RW = Math.Max(2, (DetailSec(i).MyRB(k).RB.D * SCL / C))
                        SPen.Width = RW
                        XBar = Xo + ((DetailSec(i).MyRB(k).Y * SCL / C) - (MyG.Left * SCL))
                        g.DrawLine(SPen, XBar, ybars(i), XBar, ybars(i + 1))
                        xtext = Math.Max(xtext, XBar)
                        YtextBot = Math.Min(YtextBot, XBar)

                    Next
                End If

                'Write L
                If OptShowRealDimensions = True Then
                    MODgraphs.DrawDimension(g, xL, ybars(i + 1), xL, ybars(i), 10, -10, Math.Round(XSCALE(i), 0) & " " & GeneralInfo.UnitD, Color.Black, fNm)
                Else
                    MODgraphs.DrawDimension(g, xL, ybars(i + 1), xL, ybars(i), 10, -10, "L" & CStr(i + 1), Color.Black, fNm)
                End If
            Next
            ' Overall height dimension, set farther out than the per-section ones.
            MODgraphs.DrawDimension(g, xL, ybars(j + 1), xL, ybars(0), 10, -35, "L= " & Math.Round(L * GeneralInfo.ConvLD, 0) & " " & GeneralInfo.UnitD, Color.Black, fNm)
            'write Distances

            If ShearReinfPosition Is Nothing = False Then
                RW = Math.Max(1, (DetailSec(0).MyRV(0).RB.D * SCL / C))
                SPen.Width = RW
                Dim Ystart As Integer
                For i = 0 To ShearReinfPosition.GetUpperBound(0)
                    ' Positions are measured up from the bottom boundary, the last entry of ybars.
                    Ystart = ybars(ybars.GetUpperBound(0)) - (ShearReinfPosition(i) * SCL)
                    g.DrawLine(SPen, YtextBot, Ystart, xtext, Ystart)
                Next

                If OptPlotShearPos = True Then
                    Dim ytop1, ybot1 As Integer
                    Dim yTopcrit, yBotCrit As Integer
                    ytop1 = yL
                    ybot1 = yR
                    yBotCrit = yL
                    yTopcrit = yR
                    ' The end offset plus first-bar distance is measured down from the top edge yL
                    ' and dimensioned on the right. ytop1 moves down to where the upper critical
                    ' zone begins.
                    If L_offset_End > 0 Then
                        yBotCrit = Math.Round(yL + (L_offset_End + L_first_bar_End) * SCL)
                        Dim TXT As String = Math.Round((L_offset_End + L_first_bar_End) * GeneralInfo.ConvLD) & " " & GeneralInfo.UnitD
                        MODgraphs.DrawDimension(g, xR, yL, xR, yBotCrit, 10, -10, TXT, Color.Black, fNm)
                        ytop1 = Math.Round(ytop1 + (L_offset_End + L_first_bar_End) * SCL)
                    End If
                    ' The start offset plus first-bar distance is measured up from the bottom edge
                    ' yR.
                    If L_offser_Start > 0 Then
                        yTopcrit = Math.Round(yR - ((L_offser_Start + L_first_bar_Start) * SCL))
                        ybot1 = Math.Round(yR - ((L_offser_Start + L_first_bar_Start) * SCL))
                        Dim TXT As String = Math.Round((L_offser_Start + L_first_bar_Start) * GeneralInfo.ConvLD) & " " & GeneralInfo.UnitD
                        MODgraphs.DrawDimension(g, xR, yTopcrit, xR, yR, 10, -10, TXT, Color.Black, fNm)

                    End If
                    ' Zones run Lcrit_End downward from the top and Lcrit_Start upward from the
                    ' bottom; the next two lines cut them at their midpoint if they overlap.
                    yBotCrit = yBotCrit + (Lcrit_End * SCL)
                    yTopcrit = yTopcrit + (-Lcrit_Start * SCL)

                    yBotCrit = Math.Min(yBotCrit, 0.5 * (yTopcrit + yBotCrit))
                    yTopcrit = Math.Max(yTopcrit, 0.5 * (yTopcrit + yBotCrit))
                    Dim TXT1 As String = "Lcrit= " & Math.Round(Lcrit_End * GeneralInfo.ConvLD) & " " & GeneralInfo.UnitD
                    If Lcrit_End > 0 Then
                        MODgraphs.DrawDimension(g, xR, ytop1, xR, yBotCrit, 10, -10, TXT1, Color.Black, fNm)

                    End If
                    TXT1 = "Lcrit= " & Math.Round(Lcrit_Start * GeneralInfo.ConvLD) & " " & GeneralInfo.UnitD
                    If Lcrit_Start > 0 Then
                        MODgraphs.DrawDimension(g, xR, yTopcrit, xR, ybot1, 10, -10, TXT1, Color.Black, fNm)

                    End If
                    j = Sections.GetUpperBound(0)
                    ' The upper zone uses Sections(0)'s Rv.Name and spacing, and the lower zone
                    ' uses the last section's.
                    TXT1 = Sections(0).Rv.Name & "/" & Math.Round(Sections(0).Shear_Spacing_Critical, Project3D.GeneralInfo.RoundDX) & " " & GeneralInfo.UnitD
                    If Lcrit_End > 0 Then

                        MODgraphs.DrawDimension(g, xR + 35, yL, xR + 35, yBotCrit, 10, -10, TXT1, Color.Black, fNm)

                    End If
                    TXT1 = Sections(j).Rv.Name & "/" & Math.Round(Sections(j).Shear_Spacing_Critical, Project3D.GeneralInfo.RoundDX) & " " & GeneralInfo.UnitD
                    If Lcrit_Start > 0 Then
                        MODgraphs.DrawDimension(g, xR + 35, yTopcrit, xR + 35, yR, 10, -10, TXT1, Color.Black, fNm)

                    End If
                    If L - Lcrit_Start - Lcrit_End > 0 Then
                        TXT1 = Math.Round((L - Lcrit_Start - Lcrit_End) * GeneralInfo.ConvLD) & " " & GeneralInfo.UnitD
                        MODgraphs.DrawDimension(g, xR, yBotCrit, xR, yTopcrit, 10, -10, TXT1, Color.Black, fNm)
                        TXT1 = Sections(j).Rv.Name & "/" & Math.Round(ShearReinfSpacing_NotCritical, Project3D.GeneralInfo.RoundDX) & " " & GeneralInfo.UnitD
                        MODgraphs.DrawDimension(g, xR + 35, yBotCrit, xR + 35, yTopcrit, 10, -10, TXT1, Color.Black, fNm)

                    End If
                End If
            End If

            If LongBars Is Nothing = False And OptPlotLongBars = True Then
                Dim xDown, LENBar As Double
                Dim TXT As String
                Dim LPEN As New Pen(Color.Black, 2)
                Dim Xtxt As Integer = xR + 65
                Dim EnableBar As Boolean = True
                Dim TotalBars As Integer
                ' For SEC_CIRCULAR_SOLID columns outside general mode 1, the runs are summed into
                ' one label that uses the first run's bar and length.
                If Sections(0).Type = SEC_CIRCULAR_SOLID Then
                    If RCS.GeneralMode <> 1 Then
                        EnableBar = False
                    End If
                End If
                If EnableBar = True Then

                    For i = 0 To LongBars.GetUpperBound(0)
                        LENBar = 0
                        ' xL and xR are reused as the pixel rows of the run ends.
                        xL = Yo + ((MyG.Top - LongBars(i).POS1) * SCL)
                        xR = Yo + ((MyG.Top - LongBars(i).POS2) * SCL)

                        If i > 0 Then
                            If LongBars(i).Y < LongBars(i - 1).Y - 10 Then
                                LENBar = 25
                            End If
                        End If
                        Xtxt = Xtxt + 25 + LENBar
                        ' Run length is labelled in mm by multiplying by 1000, independent of the
                        ' display unit used elsewhere.
                        xDown = Math.Round((LongBars(i).POS2 - LongBars(i).POS1) * 1000, 0)
                        TXT = LongBars(i).nBars & " " & LongBars(i).RB.Name & " L= " & xDown & " mm"
                        Dim yPos As Integer = ((xL + xR) / 2) - (g.MeasureString(TXT, fNm).Height / 2)
                        g.DrawLine(LPEN, Xtxt, xL, Xtxt, xR)
                        MODgraphs.DrawDimension(g, Xtxt, xR, Xtxt, xL, 0, 0, TXT, Color.Empty, fNm)

                    Next
                Else
                    For i = 0 To LongBars.GetUpperBound(0)
                        ' Bar count over all runs, used in the single combined label.
                        TotalBars += LongBars(i).nBars
                    Next
                    i = 0
                    LENBar = 0
                    xL = Yo + ((MyG.Top - LongBars(i).POS1) * SCL)
                    xR = Yo + ((MyG.Top - LongBars(i).POS2) * SCL)

                    If i > 0 Then
                        If LongBars(i).Y < LongBars(i - 1).Y - 10 Then
                            LENBar = 25
                        End If
                    End If
                    Xtxt = Xtxt + 25 + LENBar
                    xDown = Math.Round((LongBars(i).POS2 - LongBars(i).POS1) * 1000, 0)
                    TXT = TotalBars & " " & LongBars(i).RB.Name & " L= " & xDown & " mm"
                    Dim yPos As Integer = ((xL + xR) / 2) - (g.MeasureString(TXT, fNm).Height / 2)
                    g.DrawLine(LPEN, Xtxt, xL, Xtxt, xR)
                    MODgraphs.DrawDimension(g, Xtxt, xR, Xtxt, xL, 0, 0, TXT, Color.Empty, fNm)

                End If
                LPEN.Dispose()
            End If
            DottPen.Dispose()
            SPen.Dispose()
            fNm.Dispose()
        End Sub
        ''' <summary>
        ''' Column counterpart of SetScaleAndInfoSideView. L is fitted vertically, and the vertex
        ''' spread is fitted horizontally into the width less Xo, Offset and OffsetLeft. Abs allows
        ''' the vertices in any order. MyG.Top is set Offset pixels above L, and MyG.Left OffsetLeft
        ''' pixels left of YbOT / C.
        ''' </summary>
        Public Function SetScaleAndInfoSideViewColumn(ByRef Width As Integer, ByRef Height As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Offset As Integer, ByRef MyG As ProjectInformation, ByRef OffsetLeft As Integer) As Double
            Dim dlx, dly As Double
            Dim cscl As Double
            Dim C As Double = GeneralInfo.ConvLD
            dlx = Width - Xo - Offset - OffsetLeft
            dly = Height - Yo - Offset * 2
            dly = dly / L
            Dim YTop, YbOT As Double
            YTop = DetailSec(0).MyPoly.polygons(1).vertex(1).y
            YbOT = DetailSec(0).MyPoly.polygons(1).vertex(1).y
            Dim i As Integer
            For i = 1 To DetailSec(0).MyPoly.polygons(1).vertex.Count - 1
                YTop = Math.Max(YTop, DetailSec(0).MyPoly.polygons(1).vertex(i).y)
                YbOT = Math.Min(YbOT, DetailSec(0).MyPoly.polygons(1).vertex(i).y)
            Next
            dlx = dlx * C / Math.Abs(YTop - YbOT)
            cscl = Math.Min(dlx, dly)
            MyG.Top = L + (Offset / cscl)
            MyG.Left = ((0 - OffsetLeft) / cscl) + (YbOT / C)
            MyG.Bottom = MyG.Top - ((Height - Yo) / cscl)
            MyG.Right = MyG.Left + ((Width + Xo) / cscl)
            SetScaleAndInfoSideViewColumn = cscl
        End Function
        ''' <summary>
        ''' Returns the extra canvas height DrawSideView needs for the long-bar schedule, using the
        ''' same spacing: 25 pixels per run, plus 35 where Y drops more than 10 below the previous
        ''' run. Three runs with one such drop give 25 + 60 + 25 = 110. The result is 0 when
        ''' LongBars is Nothing.
        ''' </summary>
        Public Function SideViewGetAdditionalVerticalPixels() As Integer
            Dim ybot As Integer

            If LongBars Is Nothing = False Then
                Dim LENBar As Double
                Dim i As Integer
                For i = 0 To LongBars.GetUpperBound(0)
                    LENBar = 0

                    If i > 0 Then
                        If LongBars(i).Y < LongBars(i - 1).Y - 10 Then
                            LENBar = 35
                        End If
                    End If
                    ybot = ybot + 25 + LENBar

                Next
            End If
            SideViewGetAdditionalVerticalPixels = ybot
        End Function
        ''' <summary>
        ''' Computes the section lengths along the element and builds LongBars from them. Three
        ''' sections use 1/6, 2/3 and 1/6 of L, with the ends rounded to 3 decimals; other counts
        ''' use equal parts. L = 3 gives 0.5, 2 and 0.5.
        ''' </summary>
        Public Sub DetermineLongBarForAllSections()
            Dim n As Integer = DetailSec.GetUpperBound(0)
            Dim lsec(n) As Double
            If n = 2 Then
                lsec(0) = Math.Round(L / 6, 3)
                lsec(2) = lsec(0)
                lsec(1) = L - (lsec(0) * 2)
            Else
                For i = 0 To n
                    lsec(i) = L / (n + 1)
                Next
            End If
            DetermineLongBarsForAllSections(lsec)

        End Sub
        ''' <summary>
        ''' Rebuilds LongBars. It links bars between neighbouring detailed sections, follows each
        ''' chain from its leftmost bar to form runs with start and end section indexes, and turns
        ''' those indexes into distances using the running sum of lsec. Identical runs are then
        ''' merged into one entry with a bar count, and the list is sorted by descending Y.
        ''' </summary>
        Public Sub DetermineLongBarsForAllSections(ByRef lsec() As Double)
            Dim minDD As Integer

            LongBars = Nothing

            minDD = Math.Round(Sections(0).N_stirrup_legs)
            Dim N As Integer = DetailSec.GetUpperBound(0)
            Dim i, iD As Integer
            ' Connections must be set before chaining, because ConstructLongBar follows
            ' ConnectLeftBar and ConnectRightBar.
            SetConnectionBarIndexes()
            Dim FULL_LENGTH_LONG_BARS() As LongBar
            FULL_LENGTH_LONG_BARS = Nothing
            ' Sections are walked left to right, so a bar's left neighbour is chained before the
            ' outer loop reaches the bar itself.
            For i = 0 To N
                If DetailSec(i).MyRB Is Nothing = False Then
                    For iD = 0 To DetailSec(i).MyRB.GetUpperBound(0)
                        ConstructLongBar(iD, FULL_LENGTH_LONG_BARS, DetailSec, i)
                    Next

                End If
            Next

            ' POS(k) is the distance to the start of section k: lsec values 0.5, 2 and 0.5 give 0,
            ' 0.5, 2.5 and 3.
            Dim POS(lsec.GetUpperBound(0) + 1) As Object
            POS(0) = 0
            For i = 0 To N
                POS(i + 1) = POS(i) + (lsec(i))
            Next

            If FULL_LENGTH_LONG_BARS Is Nothing = False Then
                N = FULL_LENGTH_LONG_BARS.GetUpperBound(0)
                ReDim LongBars(N)

                LongBars = FULL_LENGTH_LONG_BARS
                For i = 0 To N
                    ' In that example, a run over sections 0 to 1 gets POS1 = POS(0) = 0 and POS2
                    ' = POS(2) = 2.5.
                    LongBars(i).POS1 = POS(LongBars(i).Indx1)
                    LongBars(i).POS2 = POS(LongBars(i).Indx2 + 1)
                    ' Each run starts as one bar; RemoveDuplicateLongBars adds up matching runs.
                    LongBars(i).nBars = 1
                Next
                RemoveDuplicateLongBars(LongBars)
                SortLongBarsList(LongBars)

            End If

        End Sub
        ''' <summary>
        ''' Walks one bar chain to the right. A bar with no left connection opens a new run in L; a
        ''' connected bar extends the last run. Following ConnectRightBar into section indx + 1
        ''' recurses until a bar has no right neighbour, and that bar's section sets Indx2.
        ''' IsExaminedForLong stops a bar from being chained a second time when the outer loop
        ''' reaches it.
        ''' </summary>
        Private Sub ConstructLongBar(ByRef iBar As Integer, ByRef L() As LongBar, ByRef DS() As ConcreteDetailedSection, ByRef indx As Integer)
            Dim Nsect As Integer = DS.GetUpperBound(0)
            Dim lN As Integer
            If DetailSec(indx).MyRB(iBar).IsExaminedForLong = False Then
                DetailSec(indx).MyRB(iBar).IsExaminedForLong = True
                If DetailSec(indx).MyRB(iBar).ConnectLeftBar < 0 Then
                    AddLongBarToArray(L)
                    lN = L.GetUpperBound(0)
                    L(lN).RB = DetailSec(indx).MyRB(iBar).RB
                    L(lN).X = DetailSec(indx).MyRB(iBar).X
                    L(lN).Y = DetailSec(indx).MyRB(iBar).Y
                    L(lN).Indx1 = indx
                    L(lN).Indx2 = indx
                End If
                ' lN is read again because a new run may have just been appended.
                lN = L.GetUpperBound(0)
                If DetailSec(indx).MyRB(iBar).ConnectRightBar >= 0 Then
                    ConstructLongBar(DetailSec(indx).MyRB(iBar).ConnectRightBar, L, DS, indx + 1)
                Else
                    L(lN).Indx2 = indx
                End If
            End If
        End Sub
        ''' <summary>
        ''' Sets connection indexes on the detailed sections. A forward pass compares each section
        ''' with the next and stores the result with flag False; a backward pass compares with the
        ''' previous one using flag True. Any error jumps to the end and leaves the remaining
        ''' sections unlinked. With a single section, neither loop runs.
        ''' </summary>
        Private Sub SetConnectionBarIndexes()
            Dim LeftBars() As Boolean
            Dim RightBArs() As Integer
            On Error GoTo L0
            Dim indx, N As Integer
            N = DetailSec.GetUpperBound(0)

            For indx = 0 To N - 1

                DetailSec(indx).ReturnBarsAreConnectedToNextSection(DetailSec(indx + 1), LeftBars, RightBArs)
                DetailSec(indx).SetConnectioBars(LeftBars, RightBArs, False)
            Next
            For indx = N To 1 Step -1

                DetailSec(indx).ReturnBarsAreConnectedToNextSection(DetailSec(indx - 1), LeftBars, RightBArs)
                DetailSec(indx).SetConnectioBars(LeftBars, RightBArs, True)
            Next
L0:
        End Sub
        ''' <summary>
        ''' Grows L by one slot, creating a one-slot array when L is Nothing; the caller then fills
        ''' the last slot.
        ''' </summary>
        Public Sub AddLongBarToArray(ByRef L() As LongBar)
            Dim N As Integer
            If L Is Nothing Then
                ReDim L(0)
            Else
                N = L.GetUpperBound(0) + 1
                ReDim Preserve L(N)
            End If

        End Sub
        ''' <summary>
        ''' Merges runs that LongIsEqual treats as the same: the later copy is removed and the
        ''' earlier run's nBars is raised. The scan restarts from the top after each removal because
        ''' the indexes shift. An error jumps to L1 and ends the routine with the array as it
        ''' stands.
        ''' </summary>
        Public Sub RemoveDuplicateLongBars(ByRef L() As LongBar)
            Dim II As Integer
            On Error GoTo L1
            If L Is Nothing = False Then
L0:
                For i = 0 To L.GetUpperBound(0) - 1
                    For j = i + 1 To L.GetUpperBound(0)
                        If LongIsEqual(L(i), L(j)) = True Then
                            RemoveLongBarAt(L, j)
                            L(i).nBars += 1
                            II = i
                            GoTo L0

                        End If
                    Next

                Next
            End If
            Return
L1:

        End Sub
        ''' <summary>
        ''' Two runs match when POS1, POS2, Indx1, Indx2, RB.D and RB.Name agree and their Y values
        ''' agree to 3 decimals.
        ''' </summary>
        Public Function LongIsEqual(ByRef L1 As LongBar, ByRef L2 As LongBar) As Boolean
            LongIsEqual = True
            If L1.POS1 <> L2.POS1 Then LongIsEqual = False
            If L1.POS2 <> L2.POS2 Then LongIsEqual = False
            If L1.Indx1 <> L2.Indx1 Then LongIsEqual = False
            If L1.Indx2 <> L2.Indx2 Then LongIsEqual = False
            If Math.Round(L1.Y, 3) <> Math.Round(L2.Y, 3) Then LongIsEqual = False
            If L1.RB.D <> L2.RB.D Then LongIsEqual = False
            If L1.RB.Name <> L2.RB.Name Then LongIsEqual = False

        End Function
        ''' <summary>
        ''' Removes entry i by shifting later entries left and shrinking by one. Removing the only
        ''' remaining entry sets L to Nothing.
        ''' </summary>
        Public Sub RemoveLongBarAt(ByRef L() As LongBar, ByRef i As Integer)
            Dim j As Integer
            Dim N As Integer
            N = L.GetUpperBound(0)
            If N = 0 Then
                L = Nothing
                Exit Sub
            End If

            For j = i To N - 1
                L(j) = L(j + 1)
            Next
            ReDim Preserve L(N - 1)
        End Sub
        ''' <summary>
        ''' Fills D with this element's long-bar table. If LongBars is Nothing, building the table
        ''' fails, and On Error Resume Next leaves the cleared grid empty.
        ''' </summary>
        Public Sub GenerateLongBarGrid(ByRef D As DataGridView)
            On Error Resume Next
            D.Rows.Clear()
            Dim S(,) As String
            PopulateLongBarTable(S, LongBars, True)
            GenerateGridFromStringNoRowHeader(D, S, True)
        End Sub
        Public Sub PopulateLongBarTable(ByRef s(,) As String, ByRef L() As LongBar, ByVal optAddHeaders As Boolean)
            Dim N As Integer
            Dim I1, I As Integer
            N = L.GetUpperBound(0)
            ReDim s(6, N + If(optAddHeaders, 1, 0))
            Dim iref As Integer
            If optAddHeaders Then
                iref = 1
                s(0, 0) = "Set"
                s(1, 0) = "Y (mm)"
                s(2, 0) = "No. bars"
                s(3, 0) = "Bar"
                s(4, 0) = "Length (" & GeneralInfo.UnitD & ")"
                s(5, 0) = "Start pos (" & GeneralInfo.UnitD & ")"
                s(6, 0) = "End pos (" & GeneralInfo.UnitD & ")"
            End If
            For I = 0 To N
                I1 = I + iref
                s(0, I1) = I + 1
                s(1, I1) = Math.Round(L(I).Y, 1)
                s(2, I1) = L(I).nBars
                s(3, I1) = L(I).RB.Name
                s(4, I1) = Math.Abs(Math.Round((L(I).POS2 - L(I).POS1) * GeneralInfo.ConvLD, Project3D.GeneralInfo.RoundDX))
                s(5, I1) = Math.Round(L(I).POS1 * GeneralInfo.ConvLD, Project3D.GeneralInfo.RoundDX)
                s(6, I1) = Math.Round(L(I).POS2 * GeneralInfo.ConvLD, Project3D.GeneralInfo.RoundDX)
            Next
        End Sub

        ''' <summary>
        ''' Exchange sort that puts higher Y first: after pass i, slot i holds the largest Y among
        ''' the remaining runs.
        ''' </summary>
        Private Sub SortLongBarsList(ByRef L() As LongBar)
            On Error Resume Next
            Dim LTMP As LongBar
            For i = 0 To L.GetUpperBound(0) - 1
                For j = i + 1 To L.GetUpperBound(0)

                    If L(j).Y > L(i).Y Then

                        LTMP = L(j)
                        L(j) = L(i)
                        L(i) = LTMP
                    End If
                Next
            Next
        End Sub
        ''' <summary>
        ''' Draws the side view without ShearReinfPosition lines or long bars. Below the lowest
        ''' vertex plus 20 pixels, it then draws the moment and shear diagrams for a beam or a
        ''' column. The height handed to the diagrams is H2 + H1, less that starting row and 40
        ''' pixels.
        ''' </summary>
        Public Sub DrawElementSideViewAndDiagrams(ByRef g As Graphics, ByRef SCL As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As ProjectInformation, ByRef H1 As Integer, ByRef H2 As Integer, ByRef P_Type As Integer)
            DrawSideView(g, SCL, Xo, Yo, MyG, False, False, OptionShowRealElementDimensions)
            Dim midH As Integer = H2 / 2
            Dim YBot, xL, xR As Integer
            Dim YTop As Double
            Dim SclX As Double

            SclX = GeneralInfo.ConvLD
            YTop = DetailSec(0).MyPoly.polygons(1).vertex(1).y
            For i = 1 To DetailSec(0).MyPoly.polygons(1).vertex.Count - 1
                YTop = Math.Min(YTop, DetailSec(0).MyPoly.polygons(1).vertex(i).y)
            Next
            ' Diagrams start 20 pixels below the pixel row of the minimum vertex y.
            YBot = Yo + ((MyG.Top * SCL) - (YTop * SCL / SclX)) + 20
            xL = Xo
            xR = H2 + H1 - YBot - 40
            Select Case P_Type
                Case GlobalVariables.ENUM_BEAM_ELEMENT
                    DrawMomentShearDiagramsBeams(g, xL, YBot, SCL, xR, MyG)
                Case GlobalVariables.ENUM_COLUMN_ELEMENT
                    DrawMomentShearDiagramsColumns(g, xL, YBot, SCL, xR, MyG)
            End Select
        End Sub
        ''' <summary>
        ''' Stacks the Mxx diagram and the Vyy diagram under underlined titles. Each scale is fitted
        ''' to half the available height less 50 pixels, and each baseline is placed half a diagram
        ''' height below its title.
        ''' </summary>
        Public Sub DrawMomentShearDiagramsBeams(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef MomH As Integer, ByRef MyI As ProjectInformation)
            Dim SCLR, SCLRSH As Double
            Dim YPLOT As Integer
            Dim TextPlot As String
            Dim fNm As Font
            Dim xPos As Integer
            ' The seed values 10 and -10 set a minimum range, so small or zero loads do not give
            ' an unbounded scale.
            SCLR = DetermineResultScaleMoment(Load_Max, Load_Min, MomH * 0.5 - 50, 10, -10)
            SCLRSH = DetermineResultScaleShear(Load_Max, Load_Min, (MomH * 0.5 - 50), 10, -10)
            YPLOT = Yo
            Dim HEIGHTDW As Integer = 0.5 * MomH - 50
            fNm = New Font("Times New Roman", 12, FontStyle.Underline)

            TextPlot = "Moment Mxx (" & GeneralInfo.UnitM & ")"
            ' Titles start 40 pixels left of the middle of the drawing window.
            xPos = Xo + (0.5 * (MyI.Right - MyI.Left) * SCL) - 40
            g.DrawString(TextPlot, fNm, Brushes.Black, xPos, YPLOT)
            YPLOT = YPLOT + HEIGHTDW * 0.5
            DrawMomentDiagramsBeamXX(g, Xo, YPLOT, 0, SCL, SCLR, MyI)
            TextPlot = "Shear Vyy (" & GeneralInfo.UnitF & ")"
            YPLOT = YPLOT + (HEIGHTDW * 0.5 + 20)
            g.DrawString(TextPlot, fNm, Brushes.Black, xPos, YPLOT)
            YPLOT = YPLOT + (HEIGHTDW * 0.5 + 20)
            DrawShearDiagramsBeamYY(g, Xo, YPLOT, 0, SCL, SCLRSH, MyI)
        End Sub
        ''' <summary>
        ''' Draws Load_Max Mxx at each section as a smooth filled curve closed to the baseline at Yo
        ''' + yPlot. Positive values are plotted downward, since screen Y grows down, with their
        ''' label below the point; negative values are labelled above, and zero gets no label.
        ''' </summary>
        Public Sub DrawMomentDiagramsBeamXX(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef yPlot As Integer, ByRef SCL As Double, ByRef SCLR As Double, ByRef MyI As ProjectInformation)
            Dim i, j As Integer
            j = Load_Max.GetUpperBound(0)
            Dim XP(j) As Double
            Dim XPOS(j) As Double
            Dim ptsD() As Point
            For i = 0 To j
                XP(i) = Load_Max(i).Mxx
                ' Centre of part i. For j = 2 and L = 3 this gives 0.5, 1.5 and 2.5; the next two
                ' lines then move the ends to 0 and 3.
                XPOS(i) = ((i + 1) * L / (j + 1)) - (L * 0.5 / (j + 1))
            Next
            XPOS(0) = 0
            XPOS(j) = L
            ReDim Preserve ptsD(j)
            For i = 0 To j
                ptsD(i).X = Xo + ((XPOS(i) - MyI.Left) * SCL)
                ptsD(i).Y = Yo + yPlot + (XP(i) * SCLR)
            Next

            Dim gsolidSec As New System.Drawing.Drawing2D.GraphicsPath

            ' A tension of 0.5 draws a smooth spline through the points.
            gsolidSec.AddCurve(ptsD, 0.5)

            ' Two extra points close the shape back along the baseline to the first point.
            ReDim Preserve ptsD(j + 2)
            ptsD(j + 1).X = ptsD(j).X
            ptsD(j + 1).Y = Yo + yPlot
            ptsD(j + 2).Y = ptsD(j + 1).Y
            ptsD(j + 2).X = ptsD(0).X
            gsolidSec.AddLine(ptsD(j), ptsD(j + 1))
            gsolidSec.AddLine(ptsD(j + 1), ptsD(j + 2))
            gsolidSec.CloseFigure()
            g.FillPath(Brushes.Green, gsolidSec)
            g.DrawPath(Pens.Black, gsolidSec)

            Dim Str1 As String
            For i = 0 To j
                Str1 = Math.Round(XP(i), 2) & GeneralInfo.UnitM
                If XP(i) > 0 Then
                    g.DrawString(Str1, ModMain.MyFontLarge, Brushes.Black, ptsD(i).X - 25, ptsD(i).Y + 5)
                ElseIf XP(i) < 0 Then
                    g.DrawString(Str1, ModMain.MyFontLarge, Brushes.Black, ptsD(i).X - 25, ptsD(i).Y - 15)
                End If
            Next

        End Sub
        ''' <summary>
        ''' Same as DrawMomentDiagramsBeamXX, but plots Myy with its sign reversed.
        ''' </summary>
        Public Sub DrawMomentDiagramsBeamYY(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef yPlot As Integer, ByRef SCL As Double, ByRef SCLR As Double, ByRef MyI As ProjectInformation)
            Dim i, j As Integer
            j = Load_Max.GetUpperBound(0)
            Dim XP(j) As Double
            Dim XPOS(j) As Double
            Dim ptsD() As Point
            For i = 0 To j
                XP(i) = -Load_Max(i).Myy
                XPOS(i) = ((i + 1) * L / (j + 1)) - (L * 0.5 / (j + 1))
            Next
            XPOS(0) = 0
            XPOS(j) = L
            ReDim Preserve ptsD(j)
            For i = 0 To j
                ptsD(i).X = Xo + ((XPOS(i) - MyI.Left) * SCL)
                ptsD(i).Y = Yo + yPlot + (XP(i) * SCLR)
            Next

            Dim gsolidSec As New System.Drawing.Drawing2D.GraphicsPath

            gsolidSec.AddCurve(ptsD, 0.5)

            ReDim Preserve ptsD(j + 2)
            ptsD(j + 1).X = ptsD(j).X
            ptsD(j + 1).Y = Yo + yPlot
            ptsD(j + 2).Y = ptsD(j + 1).Y
            ptsD(j + 2).X = ptsD(0).X
            gsolidSec.AddLine(ptsD(j), ptsD(j + 1))
            gsolidSec.AddLine(ptsD(j + 1), ptsD(j + 2))
            gsolidSec.CloseFigure()
            g.FillPath(Brushes.Green, gsolidSec)
            g.DrawPath(Pens.Black, gsolidSec)

            Dim Str1 As String
            For i = 0 To j
                Str1 = Math.Round(XP(i), 2) & GeneralInfo.UnitM
                If XP(i) > 0 Then
                    g.DrawString(Str1, ModMain.MyFontLarge, Brushes.Black, ptsD(i).X - 25, ptsD(i).Y + 5)
                ElseIf XP(i) < 0 Then
                    g.DrawString(Str1, ModMain.MyFontLarge, Brushes.Black, ptsD(i).X - 25, ptsD(i).Y - 15)
                End If
            Next

        End Sub
        ''' <summary>
        ''' Same layout for torsion Tzz, sign reversed and labelled with the moment unit.
        ''' </summary>
        Public Sub DrawMomentDiagramsBeamTorsionZZ(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef yPlot As Integer, ByRef SCL As Double, ByRef SCLR As Double, ByRef MyI As ProjectInformation)
            Dim i, j As Integer
            j = Load_Max.GetUpperBound(0)
            Dim XP(j) As Double
            Dim XPOS(j) As Double
            Dim ptsD() As Point
            For i = 0 To j
                XP(i) = -Load_Max(i).Tzz
                XPOS(i) = ((i + 1) * L / (j + 1)) - (L * 0.5 / (j + 1))
            Next
            XPOS(0) = 0
            XPOS(j) = L
            ReDim Preserve ptsD(j)
            For i = 0 To j
                ptsD(i).X = Xo + ((XPOS(i) - MyI.Left) * SCL)
                ptsD(i).Y = Yo + yPlot + (XP(i) * SCLR)
            Next

            Dim gsolidSec As New System.Drawing.Drawing2D.GraphicsPath

            gsolidSec.AddCurve(ptsD, 0.5)

            ReDim Preserve ptsD(j + 2)
            ptsD(j + 1).X = ptsD(j).X
            ptsD(j + 1).Y = Yo + yPlot
            ptsD(j + 2).Y = ptsD(j + 1).Y
            ptsD(j + 2).X = ptsD(0).X
            gsolidSec.AddLine(ptsD(j), ptsD(j + 1))
            gsolidSec.AddLine(ptsD(j + 1), ptsD(j + 2))
            gsolidSec.CloseFigure()
            g.FillPath(Brushes.Green, gsolidSec)
            g.DrawPath(Pens.Black, gsolidSec)

            Dim Str1 As String
            For i = 0 To j
                Str1 = Math.Round(XP(i), 2) & GeneralInfo.UnitM
                If XP(i) > 0 Then
                    g.DrawString(Str1, ModMain.MyFontLarge, Brushes.Black, ptsD(i).X - 25, ptsD(i).Y + 5)
                ElseIf XP(i) < 0 Then
                    g.DrawString(Str1, ModMain.MyFontLarge, Brushes.Black, ptsD(i).X - 25, ptsD(i).Y - 15)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Stacks four column diagrams, Myy, Mzz (from Mxx), Vyy and Vxx, each scaled to HCUT
        ''' pixels and spaced HCUT + 20 apart. Both moment diagrams share one scale, and both shear
        ''' diagrams share another. MomH = 400 gives HCUT = 80.
        ''' </summary>
        Public Sub DrawMomentShearDiagramsColumns(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef MomH As Integer, ByRef MyI As ProjectInformation)
            Dim HCUT As Integer = 0.25 * MomH - 20
            Dim SCLR, SCLRSH As Double
            Dim YPLOT As Integer
            Dim TextPlot As String
            Dim fNm As Font
            Dim xPos As Integer
            SCLR = DetermineResultScaleMoment(Load_Max, Load_Min, HCUT, 10, -10)
            SCLRSH = DetermineResultScaleShear(Load_Max, Load_Min, HCUT, 10, -10)
            YPLOT = Yo
            Dim HEIGHTDW As Integer = 0.75 * MomH + 15

            xPos = Xo + (0.5 * (MyI.Right - MyI.Left) * SCL) - 40
            fNm = New Font("Times New Roman", 12, FontStyle.Underline)
            TextPlot = "Moment Myy (" & GeneralInfo.UnitM & ")"
            g.DrawString(TextPlot, fNm, Brushes.Black, xPos, YPLOT)
            YPLOT = YPLOT + (HCUT * 0.5)
            ' Column Myy uses the beam routine, which plots -Myy.
            DrawMomentDiagramsBeamYY(g, Xo, YPLOT, 0, SCL, SCLR, MyI)

            YPLOT = YPLOT + (HCUT + 20)
            TextPlot = "Moment Mzz (" & GeneralInfo.UnitM & ")"
            ' From the second diagram on, each title sits HCUT pixels above its baseline.
            g.DrawString(TextPlot, fNm, Brushes.Black, xPos, YPLOT - HCUT)
            DrawMomentDiagramsBeamXX(g, Xo, YPLOT, 0, SCL, SCLR, MyI)

            YPLOT = YPLOT + (HCUT + 20)
            TextPlot = "Shear Vyy (" & GeneralInfo.UnitF & ")"
            g.DrawString(TextPlot, fNm, Brushes.Black, xPos, YPLOT - HCUT)
            DrawShearDiagramsBeamYY(g, Xo, YPLOT, 0, SCL, SCLRSH, MyI)

            YPLOT = YPLOT + (HCUT + 20)
            TextPlot = "Shear Vxx (" & GeneralInfo.UnitF & ")"
            g.DrawString(TextPlot, fNm, Brushes.Black, xPos, YPLOT - HCUT)
            DrawShearDiagramsBeamXX(g, Xo, YPLOT, 0, SCL, SCLRSH, MyI)

        End Sub
        ''' <summary>
        ''' Pixels per moment unit chosen so that the largest Mxx or Myy of either load set fits in
        ''' half of Height on its side of the baseline. MMAX and MMIN seed the range, which keeps
        ''' the divisors away from zero when loads are tiny. Example: Height = 100, values from -20
        ''' to 50 and seeds of ±10 give 0.5 * Min(100/50, 100/20) = 1.
        ''' </summary>
        Public Function DetermineResultScaleMoment(ByRef L1() As PointLoading, ByRef L2() As PointLoading, ByRef Height As Integer, ByRef MMAX As Double, ByRef MMIN As Double) As Double
            Dim i, nUp As Integer
            Dim MAXVAL As Double = MMAX
            Dim MINVAL As Double = MMIN
            MINVAL = Math.Min(MMIN, 0)

            If L1 Is Nothing = False Then
                nUp = L1.GetUpperBound(0)
                For i = 0 To nUp
                    MAXVAL = Math.Max(MAXVAL, L1(i).Mxx)
                    MINVAL = Math.Min(MINVAL, L1(i).Mxx)
                    MAXVAL = Math.Max(MAXVAL, L1(i).Myy)
                    MINVAL = Math.Min(MINVAL, L1(i).Myy)

                Next
            End If
            If L2 Is Nothing = False Then
                nUp = L2.GetUpperBound(0)
                For i = 0 To nUp
                    MAXVAL = Math.Max(MAXVAL, L2(i).Mxx)
                    MINVAL = Math.Min(MINVAL, L2(i).Mxx)
                    MAXVAL = Math.Max(MAXVAL, L2(i).Myy)
                    MINVAL = Math.Min(MINVAL, L2(i).Myy)

                Next
            End If

            DetermineResultScaleMoment = 0.5 * Math.Min(Height / Math.Abs(MAXVAL), Height / Math.Abs(MINVAL))
        End Function
        ''' <summary>
        ''' Same as DetermineResultScaleMoment, for shear; Vxx and Vyy both feed the maximum and the
        ''' minimum.
        ''' </summary>
        Public Function DetermineResultScaleShear(ByRef L1() As PointLoading, ByRef L2() As PointLoading, ByRef Height As Integer, ByRef VMAX As Double, ByRef VMIN As Double) As Double
            Dim i, nUp As Integer
            Dim MAXVAL As Double = VMAX
            Dim MINVAL As Double = VMIN
            MINVAL = Math.Min(VMIN, 0)

            If L1 Is Nothing = False Then
                nUp = L1.GetUpperBound(0)
                For i = 0 To nUp
                    MAXVAL = Math.Max(MAXVAL, L1(i).Vxx)
                    MINVAL = Math.Min(MINVAL, L1(i).Vyy)
                    MAXVAL = Math.Max(MAXVAL, L1(i).Vyy)
                    MINVAL = Math.Min(MINVAL, L1(i).Vxx)


                Next
            End If
            If L2 Is Nothing = False Then
                nUp = L2.GetUpperBound(0)
                For i = 0 To nUp
                    MAXVAL = Math.Max(MAXVAL, L2(i).Vxx)
                    MINVAL = Math.Min(MINVAL, L2(i).Vyy)
                    MAXVAL = Math.Max(MAXVAL, L2(i).Vyy)
                    MINVAL = Math.Min(MINVAL, L2(i).Vxx)

                Next
            End If
            DetermineResultScaleShear = 0.5 * Math.Min(Height / Math.Abs(MAXVAL), Height / Math.Abs(MINVAL))
        End Function
        ''' <summary>
        ''' Draws Load_Max Vyy like the moment diagrams, but with straight segments (tension 0) and
        ''' with positive values plotted upward through the negation. Labels go above positive
        ''' values and below negative ones.
        ''' </summary>
        Public Sub DrawShearDiagramsBeamYY(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef yPlot As Integer, ByRef SCL As Double, ByRef SCLR As Double, ByRef MyI As ProjectInformation)
            Dim i, j As Integer
            j = Load_Max.GetUpperBound(0)
            Dim XP(j) As Double
            Dim XPOS(j) As Double
            Dim ptsD() As Point
            For i = 0 To j
                XP(i) = Load_Max(i).Vyy
                XPOS(i) = ((i + 1) * L / (j + 1)) - (L * 0.5 / (j + 1))
            Next
            XPOS(0) = 0
            XPOS(j) = L
            ReDim Preserve ptsD(j)
            For i = 0 To j
                ptsD(i).X = Xo + ((XPOS(i) - MyI.Left) * SCL)
                ptsD(i).Y = Yo + yPlot + (-XP(i) * SCLR)
            Next

            Dim gsolidSec As New System.Drawing.Drawing2D.GraphicsPath

            gsolidSec.AddCurve(ptsD, 0)

            ReDim Preserve ptsD(j + 2)
            ptsD(j + 1).X = ptsD(j).X
            ptsD(j + 1).Y = Yo + yPlot
            ptsD(j + 2).Y = ptsD(j + 1).Y
            ptsD(j + 2).X = ptsD(0).X
            gsolidSec.AddLine(ptsD(j), ptsD(j + 1))
            gsolidSec.AddLine(ptsD(j + 1), ptsD(j + 2))
            gsolidSec.CloseFigure()
            g.FillPath(Brushes.DarkCyan, gsolidSec)
            g.DrawPath(Pens.Black, gsolidSec)

            Dim Str1 As String
            For i = 0 To j
                Str1 = Math.Round(XP(i), 2) & GeneralInfo.UnitF
                If XP(i) > 0 Then
                    g.DrawString(Str1, ModMain.MyFontLarge, Brushes.Black, ptsD(i).X - 25, ptsD(i).Y - 15)
                ElseIf XP(i) < 0 Then
                    g.DrawString(Str1, ModMain.MyFontLarge, Brushes.Black, ptsD(i).X - 25, ptsD(i).Y + 5)
                End If
            Next

        End Sub
        ''' <summary>
        ''' Same as DrawShearDiagramsBeamYY, for Vxx.
        ''' </summary>
        Public Sub DrawShearDiagramsBeamXX(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef yPlot As Integer, ByRef SCL As Double, ByRef SCLR As Double, ByRef MyI As ProjectInformation)
            Dim i, j As Integer
            j = Load_Max.GetUpperBound(0)
            Dim XP(j) As Double
            Dim XPOS(j) As Double
            Dim ptsD() As Point
            For i = 0 To j
                XP(i) = Load_Max(i).Vxx
                XPOS(i) = ((i + 1) * L / (j + 1)) - (L * 0.5 / (j + 1))
            Next
            XPOS(0) = 0
            XPOS(j) = L
            ReDim Preserve ptsD(j)
            For i = 0 To j
                ptsD(i).X = Xo + ((XPOS(i) - MyI.Left) * SCL)
                ptsD(i).Y = Yo + yPlot + (-XP(i) * SCLR)
            Next

            Dim gsolidSec As New System.Drawing.Drawing2D.GraphicsPath

            gsolidSec.AddCurve(ptsD, 0)

            ReDim Preserve ptsD(j + 2)
            ptsD(j + 1).X = ptsD(j).X
            ptsD(j + 1).Y = Yo + yPlot
            ptsD(j + 2).Y = ptsD(j + 1).Y
            ptsD(j + 2).X = ptsD(0).X
            gsolidSec.AddLine(ptsD(j), ptsD(j + 1))
            gsolidSec.AddLine(ptsD(j + 1), ptsD(j + 2))
            gsolidSec.CloseFigure()
            g.FillPath(Brushes.DarkCyan, gsolidSec)
            g.DrawPath(Pens.Black, gsolidSec)

            Dim Str1 As String
            For i = 0 To j
                Str1 = Math.Round(XP(i), 2) & GeneralInfo.UnitF
                If XP(i) > 0 Then
                    g.DrawString(Str1, ModMain.MyFontLarge, Brushes.Black, ptsD(i).X - 25, ptsD(i).Y - 15)
                ElseIf XP(i) < 0 Then
                    g.DrawString(Str1, ModMain.MyFontLarge, Brushes.Black, ptsD(i).X - 25, ptsD(i).Y + 5)
                End If
            Next

        End Sub
        ''' <summary>
        ''' Returns the bending capacities of MySec about both axes at axial force Ntemp. A
        ''' temporary detailed section is set up unrotated, its envelope is generated, and the top
        ''' and bottom allowable moments are read. The same steps are then repeated at π/2 radians.
        ''' The four outputs are zeroed first, so they read 0 if the envelope lookup leaves them
        ''' unset.
        ''' </summary>
        Public Sub ReturnBendingCapacity_XX_YY(ByRef MySec As ConcreteSection, ByVal Ntemp As Double, ByRef IsBeamB As Boolean, ByRef MXcapTOP As Double, ByRef MXcapBOT As Double, ByRef MYcapTOP As Double, ByRef MYcapBot As Double, ByRef GeneralMode As Integer, ByRef CurrentConcreteCode As Integer, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyGeneralInfo As ProjectInformation, ByRef P3 As Project3D_Deep)
            MXcapBOT = 0
            MXcapTOP = 0
            MYcapBot = 0
            MYcapTOP = 0


            Dim PHI As Double = GFRP_DesignCode.Return_PHI_MAT(True, True)
            Dim DSEC As New ConcreteDetailedSection
            DSEC.SetFromConcreteSection(MySec, 0, True, True, False, 0, IsBeamB, GeneralMode, MCONC, MREB, MyGeneralInfo, P3)
            DSEC.GenerateEnvelope(MREB, MCONC, MySec, ConcreteCodes(CurrentConcreteCode), PHI, MyGeneralInfo, False, False, 0)
            DSEC.DetermineAllowableMomentsFromEnvelope(MXcapBOT, MXcapTOP, Ntemp, False)

            ' 1.5707963267948966 is π/2, which turns the section by 90 degrees for the second pair
            ' of capacities.
            DSEC.SetFromConcreteSection(MySec, 1.5707963267948966, True, True, False, 0, IsBeamB, GeneralMode, MCONC, MREB, MyGeneralInfo, P3)
            DSEC.GenerateEnvelope(MREB, MCONC, MySec, ConcreteCodes(CurrentConcreteCode), PHI, MyGeneralInfo, False, False, 0)
            DSEC.DetermineAllowableMomentsFromEnvelope(MYcapBot, MYcapTOP, Ntemp, False)


        End Sub
        ''' <summary>
        ''' Copies the basic dimensions from SEC into each section of the element and gives them
        ''' SEC's Type, so all positions share one shape.
        ''' </summary>
        Public Sub PassConcreteSectionDimensions(ByRef SEC As ConcreteSection)
            Dim n As Integer = Sections.GetUpperBound(0)
            Dim i As Integer
            For i = 0 To n
                SEC.CopyBasicDimensions(Sections(i))
                Sections(i).Type = SEC.Type
            Next
        End Sub
        ''' <summary>
        ''' Sets P0.Z and P1.Z from the two joints, then lowers both by
        ''' DetailSec(0).ReturnDistanceTopToPL divided by 1000. ND must hold Node_index1 and
        ''' Node_index2. On any error the routine exits quietly; if the failure comes after P0.Z is
        ''' set, P1 keeps its old elevation.
        ''' </summary>
        Public Sub PassNodeElevationsToTop(ByRef ND() As Joint)
            On Error GoTo L0
            P0.Z = ND(Node_index1).Joint_node.Z
            P1.Z = ND(Node_index2).Joint_node.Z
            Dim dH As Double = DetailSec(0).ReturnDistanceTopToPL / 1000.0#
            P0.Z = P0.Z + (-dH)
            P1.Z = P1.Z + (-dH)
            Exit Sub
L0:

        End Sub
        ''' <summary>
        ''' Applies PassNodeElevationsToTop to each element in B; the instance this is called on
        ''' takes no part.
        ''' </summary>
        Public Sub PassNodeElevationsToBeams(ByRef B() As ConcreteElement, ByRef ND() As Joint)
            If B Is Nothing = False Then
                For i = 0 To B.GetUpperBound(0)
                    B(i).PassNodeElevationsToTop(ND)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Converts the stored lengths, sections, resistances, P0 and P1, loads, areas, stirrup
        ''' data, Rebar fields and long bars with the factors in U, rounding when DoRound is set.
        ''' Lengths use U.L, the non-critical spacing uses U.D, and the required areas use U.A.
        ''' DetailSec is not converted here.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            L = L * U.L
            Lcrit_Start = Lcrit_Start * U.L
            Lcrit_End = Lcrit_End * U.L

            L_first_bar_Start = L_first_bar_Start * U.L
            L_first_bar_End = L_first_bar_End * U.L
            L_offser_Start = L_offser_Start * U.L
            L_offset_End = L_offset_End * U.L
            If DoRound = True Then

                ' Rounding comes after scaling, to U.rL decimals.
                L = Math.Round(L, U.rL)
                Lcrit_Start = Math.Round(Lcrit_Start, U.rL)
                Lcrit_End = Math.Round(Lcrit_End, U.rL)

                L_first_bar_Start = Math.Round(L_first_bar_Start, U.rL)
                L_first_bar_End = Math.Round(L_first_bar_End, U.rL)
                L_offser_Start = Math.Round(L_offser_Start, U.rL)
                L_offset_End = Math.Round(L_offset_End, U.rL)

            End If

            If Sections Is Nothing = False Then
                For i = 0 To Sections.GetUpperBound(0)
                    Sections(i).ModifyUnits(U, DoRound)
                Next
            End If
            ' Separate instances are created only to call the array converters for Frame_Res and
            ' the load arrays.
            Dim FR As New Frame_External_Resistance
            FR.ModifyUnits(Frame_Res, U, DoRound)
            If P0 Is Nothing = False Then
                P0.ModifyUnits(U, DoRound)
            End If
            If P1 Is Nothing = False Then
                P1.ModifyUnits(U, DoRound)
            End If

            Dim PM As New PointLoading
            PM.ModifyUnits(Load_Min, U, DoRound)
            PM.ModifyUnits(Load_Max, U, DoRound)
            If StartLoad_Min Is Nothing = False Then
                StartLoad_Min.ModifyUnits(U, DoRound)
            End If
            If StartLoad_Max Is Nothing = False Then
                StartLoad_Max.ModifyUnits(U, DoRound)
            End If

            If MiddleLoad_Min Is Nothing = False Then
                MiddleLoad_Min.ModifyUnits(U, DoRound)
            End If
            If MiddleLoad_Max Is Nothing = False Then
                MiddleLoad_Max.ModifyUnits(U, DoRound)
            End If
            If EndLoad_Min Is Nothing = False Then
                EndLoad_Min.ModifyUnits(U, DoRound)
            End If
            If EndLoad_max Is Nothing = False Then
                EndLoad_max.ModifyUnits(U, DoRound)
            End If


            As_required_start = As_required_start * U.A
            As_required_middle = As_required_middle * U.A
            As_required_End = As_required_End * U.A
            ' ShearReinfPosition uses the length factor and the length rounding.
            UnitsConvertArray(ShearReinfPosition, U.L, U.rL, DoRound)
            ShearReinfSpacing_NotCritical = ShearReinfSpacing_NotCritical * U.D
            ModifyUnits_Rebar(Rmax, U, DoRound)
            ModifyUnits_Rebar(Rmin, U, DoRound)
            ModifyUnits_Rebar(RmaxTOP, U, DoRound)
            ModifyUnits_Rebar(RmaxBOT, U, DoRound)
            ' Each long bar is converted in place by the helper in MOD_ConcreteDetailSection.
            If LongBars Is Nothing = False Then
                For i = 0 To LongBars.GetUpperBound(0)

                    MOD_ConcreteDetailSection.ModifyUnits_LongBar(LongBars(i), U, DoRound)
                Next


            End If

        End Sub


    End Class

    ''' <summary>
    ''' Internal forces at one point: moments Mxx and Myy, torsion Tzz, shears Vxx and Vyy and axial
    ''' force N, all zero after construction.
    ''' </summary>
    Public Class PointLoading
        Public Mxx, Myy, Tzz As Double
        Public Vxx, Vyy, N As Double
        Public Sub New()
            Mxx = 0 : Myy = 0 : Tzz = 0
            Vxx = 0 : Vyy = 0 : N = 0
        End Sub
        ''' <summary>
        ''' The caller passes an existing object, and its six fields are overwritten with this
        ''' load's values.
        ''' </summary>
        Public Sub CopyTo(ByVal P2 As PointLoading)
            If P2 Is Nothing = True Then
                P2 = New PointLoading
            End If
            P2.Mxx = Mxx
            P2.Myy = Myy
            P2.Tzz = Tzz
            P2.Vxx = Vxx
            P2.Vyy = Vyy
            P2.N = N
        End Sub
        ''' <summary>
        ''' Returns the direction of the resultant moment, computed by FindAnglefromX from (Mxx,
        ''' Myy), in radians or, with IsDEG, in degrees. Beams get 0 whatever their moments, and a
        ''' load with both moments zero also returns 0.
        ''' </summary>
        Public Function ReturnMomentIncline(ByVal IsDEG As Boolean, ByRef P_Type As Integer) As Double
            If Mxx <> 0 Or Myy <> 0 Then
                Dim A As Double = FindAnglefromX(Mxx, Myy, 0.0#, 0.0#)
                ReturnMomentIncline = A
            End If
            If P_Type = ENUM_BEAM_ELEMENT Then ReturnMomentIncline = 0
            If IsDEG = True Then
                ReturnMomentIncline = ReturnMomentIncline * (180 / Math.PI)
            End If
        End Function
        ''' <summary>
        ''' Scales moments and torsion by U.M and forces by U.F, then, with DoRound, rounds them to
        ''' U.rM and U.rF decimals.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            Mxx = Mxx * U.M
            Myy = Myy * U.M
            Tzz = Tzz * U.M
            Vxx = Vxx * U.F
            Vyy = Vyy * U.F
            N = N * U.F
            If DoRound = True Then
                Mxx = Math.Round(Mxx, U.rM)

                Myy = Math.Round(Myy, U.rM)
                Tzz = Math.Round(Tzz, U.rM)
                Vxx = Math.Round(Vxx, U.rF)
                Vyy = Math.Round(Vyy, U.rF)
                N = Math.Round(N, U.rF)

            End If

        End Sub
        ''' <summary>
        ''' Array helper that can be called on any instance: it converts each non-null entry of P
        ''' and does nothing for a Nothing array.
        ''' </summary>
        Public Sub ModifyUnits(ByRef P() As PointLoading, ByRef U As UnitConversion, ByRef DoRound As Boolean)

            If P Is Nothing = False Then
                For i = 0 To P.GetUpperBound(0)
                    If P(i) Is Nothing = False Then
                        P(i).ModifyUnits(U, DoRound)
                    End If
                Next

            End If
        End Sub

    End Class
End Module
