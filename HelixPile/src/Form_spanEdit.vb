''' <summary>
''' One deck span of the bridge model: start and end stations, continuity at its ends and the
''' deck sections along it (one row = prismatic; more rows = sections changing at distance L from
''' the span start, linearly or as a parabola to the next). Edits the span on OK; the caller shows it.
''' </summary>
Public Class Form_spanEdit
    ''' <summary>
    ''' The span edited in place; nothing is written to it until Ok_Click passes all its checks.
    ''' </summary>
    Private SpanRef As span

    Public Sub New(ByRef spanToEdit As span)
        InitializeComponent()
        SpanRef = spanToEdit
        ' Column 1 lists the section names in DeckSections order, and Ok_Click saves each row's
        ' position in this list as its section id, so the two orders must match.
        Dim ColSec As DataGridViewComboBoxColumn = DGV_Sections.Columns(1)
        ' Any failure while filling the list is ignored, and the names added before it stay.
        Try
            For i As Integer = 0 To DeckSections.sections.Count - 1
                ColSec.Items.Add(DeckSections.sections(i).name)
            Next
        Catch ex As Exception
        End Try
        TXT_Li.Text = SpanRef.Li
        TXT_Lf.Text = SpanRef.Lf
        CHK_ContinuousStart.Checked = SpanRef.contineousStart
        CHK_ContinuousEnd.Checked = SpanRef.contineousEnd
        Dim E = SpanRef.SectionEvolution
        For i As Integer = 0 To E.sectionIds.Count - 1
            Dim S As Object = Nothing
            ' An id outside the list leaves the cell empty, and Ok_Click then rejects that row.
            If E.sectionIds(i) >= 0 And E.sectionIds(i) < ColSec.Items.Count Then S = ColSec.Items(E.sectionIds(i))
            ' A missing distance becomes 0 and a missing type becomes linear; any type other than
            ' parabola is shown as linear.
            Dim L As Double = If(i < E.L.Count, E.L(i), 0)
            Dim T As String = If(i < E.TypeToNext.Count, E.TypeToNext(i), "linear")
            DGV_Sections.Rows.Add(L, S, If(T = "parabola", "parabola", "linear"))
        Next
        ' A span with no sections gets one prismatic row with the first section at distance 0.
        If DGV_Sections.Rows.Count = 0 And ColSec.Items.Count > 0 Then DGV_Sections.Rows.Add(0, ColSec.Items(0), "linear")
    End Sub

    Private Sub BTN_Add_Click(sender As Object, e As EventArgs) Handles BTN_Add.Click
        Dim ColSec As DataGridViewComboBoxColumn = DGV_Sections.Columns(1)
        Dim Li, Lf As Double
        Double.TryParse(TXT_Li.Text, Li) : Double.TryParse(TXT_Lf.Text, Lf)
        ' A new row starts at the span length: Li=10 and Lf=35 give 25. Text that does not parse
        ' counts as 0.
        DGV_Sections.Rows.Add(Lf - Li, If(ColSec.Items.Count > 0, ColSec.Items(0), Nothing), "linear")
    End Sub

    Private Sub BTN_Delete_Click(sender As Object, e As EventArgs) Handles BTN_Delete.Click
        If DGV_Sections.CurrentRow Is Nothing Or DGV_Sections.Rows.Count < 2 Then Exit Sub
        DGV_Sections.Rows.Remove(DGV_Sections.CurrentRow)
    End Sub

    Private Sub Ok_Click(sender As Object, e As EventArgs) Handles Ok.Click
        ' Commits a cell still being edited, so its value is read below.
        DGV_Sections.EndEdit()
        Dim Li, Lf As Double
        If Not (Double.TryParse(TXT_Li.Text, Li) And Double.TryParse(TXT_Lf.Text, Lf)) OrElse Lf <= Li Then
            MsgBox("The span end must be beyond its start.", MsgBoxStyle.Exclamation, Me.Text) : Exit Sub
        End If
        Dim ColSec As DataGridViewComboBoxColumn = DGV_Sections.Columns(1)
        Dim Ids As New List(Of Integer), Ls As New List(Of Double), Ts As New List(Of String)
        For Each R As DataGridViewRow In DGV_Sections.Rows
            Dim L As Double
            Dim id As Integer = ColSec.Items.IndexOf(R.Cells(1).Value)
            ' The distance must lie between 0 and Lf-Li (0 to 25 for 10 to 35). The first bad row
            ' stops the save and leaves the span unchanged.
            If Not Double.TryParse(CStr(R.Cells(0).Value), L) Or id < 0 Or L < 0 Or L > Lf - Li Then
                MsgBox("Row " & R.Index + 1 & ": give a section and a distance within the span.", MsgBoxStyle.Exclamation, Me.Text) : Exit Sub
            End If
            Ids.Add(id) : Ls.Add(L) : Ts.Add(CStr(If(R.Cells(2).Value, "linear")))
        Next
        ' With no rows the form stays open and the span is unchanged.
        If Ids.Count = 0 Then Exit Sub
        SpanRef.modifyBasicProperties(SpanRef.id, Li, Lf)
        SpanRef.contineousStart = CHK_ContinuousStart.Checked
        SpanRef.contineousEnd = CHK_ContinuousEnd.Checked
        ' A single row makes the span prismatic, so its distance and type are dropped.
        If Ids.Count = 1 Then
            SpanRef.modifySection(Ids(0))
        Else
            ' Rows in order of distance from the span start.
            Dim Ord = Enumerable.Range(0, Ids.Count).OrderBy(Function(k) Ls(k)).ToList()
            ' All three lists use the same order, so each row's values stay together: distances 20
            ' and 0 become 0 and 20.
            Dim I2 = Ord.Select(Function(k) Ids(k)).ToList(), L2 = Ord.Select(Function(k) Ls(k)).ToList(), T2 = Ord.Select(Function(k) Ts(k)).ToList()
            SpanRef.modifySectionNPrismatic(I2, L2, T2)
            SpanRef.sectionIds.Clear() : SpanRef.sectionIds.AddRange(I2)
        End If
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        ' Closes without changing the span.
        Me.Close()
    End Sub
End Class
