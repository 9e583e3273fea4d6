''' <summary>
''' Edits a surface line's points in a grid, plus extra fields that depend on the line's type. The
''' loading constructors copy the incoming line into SurTemp, fill the grids and open the form
''' modally with ShowDialog. When the dialog closes, they write the grid back only if OK set
''' GetVals; otherwise the caller's object is left as it was. The move and insert buttons first read
''' the grid into SurTemp, change SurTemp, then rebuild the grid from it. The row-deletion handler
''' keeps the first and last points of the line.
''' </summary>
Public Class FRM_EditSurfaceLine
    Dim NsectionCur As Int32
    Dim iST As Int32
    Dim MyXmin, MyXmax As Double
    ''' <summary>
    ''' Only the OK button sets this; Cancel just hides the form, so the constructors discard every
    ''' edit.
    ''' </summary>
    Dim GetVals As Boolean = False
    ''' <summary>
    ''' Working copy that the grid buttons edit; the caller's line is only overwritten through Copy
    ''' after OK.
    ''' </summary>
    Dim SurTemp As SurfaceLine


    ''' <summary>
    ''' Builds the form without loading a line or showing it, and hands its controls to
    ''' AddControlFormToXml with the given document and node.
    ''' </summary>
    Public Sub New(ByRef xDoc As XML.XmlDocument, ByRef node As XML.XmlElement)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()

        ' Add any initialization after the InitializeComponent() call.
        AddControlFormToXml(Me, xDoc, node)
    End Sub

    'Initialize the form
    Public Sub New(ByRef SLINE As Object, ByRef DS As Object, ByVal nDES As Int32, ByVal iST1 As Int32)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()

        ' Add any initialization after the InitializeComponent() call.
        SurTemp = New SurfaceLine
        ' Copying into a separate object means a cancelled dialog leaves SLINE unchanged.
        SurTemp.Copy(SLINE, SurTemp)
        MyXmax = DS.ProjectInfo.Right
        MyXmin = DS.ProjectInfo.Left
        NsectionCur = nDES
        ' The section index passed in is replaced by the result of GetMyDSparent; that result is
        ' what ExamineAllLinks receives after OK.
        NsectionCur = GetMyDSparent(MOD_3D_Project.DesignSections, NsectionCur)
        iST = iST1
        ' GeneralType picks the layout: 1 shows soil and OCR properties, 0 and 2 show neither
        ' panel and shrink the form to GroupBox1, and 3 shows the parameter grid.
        If SurTemp.GeneralType = 1 Then
            GRB_Properties.Visible = True
            GRB_Parameters.Visible = False
            GRB_Properties.Dock = DockStyle.Fill
            ' Soils are listed from position 1, so combo item k is soil k+1; this is why Index is
            ' shifted by one below, e.g. Index 3 selects item 2.
            For i = 1 To Project3D.Soils.Count - 1
                CBX_Index.Items.Add(Project3D.Soils(i).Name)
            Next
            TXT_OCR.Text = SurTemp.OCR
        End If

        If SurTemp.GeneralType = 0 Then
            GRB_Properties.Visible = False
            GRB_Parameters.Visible = False
            Me.Width = GroupBox1.Width + 10
        End If
        If SurTemp.GeneralType = 2 Then
            GRB_Properties.Visible = False
            GRB_Parameters.Visible = False
            Me.Width = GroupBox1.Width + 10
        End If
        If SurTemp.GeneralType = 3 Then
            GRB_Properties.Visible = False
            GRB_Parameters.Visible = True
            GRB_Parameters.Dock = DockStyle.Fill
            Call Update_GRIDPROP(SurTemp)
        End If
        Call Update_GRID(SurTemp)
        If SurTemp.GeneralType = 1 Then
            CBX_Index.SelectedIndex = SurTemp.Index - 1
        End If
        ' Blocks until OK or Cancel hides the form; the code after this line reads the results.
        Me.ShowDialog()

        If GetVals = True Then
            Call GetGrid(SurTemp.PT)

            If SurTemp.GeneralType = 1 Then
                SurTemp.Index = CBX_Index.SelectedIndex + 1
                SurTemp.OCR = CDbl(TXT_OCR.Text)
            End If
            If SurTemp.GeneralType = 3 Then
                Call GetParameterGrid(SurTemp.ParametersUsed, SurTemp)

            End If
            ' The sort question appears only when the first X exceeds the last X, e.g. first 10
            ' and last 2.
            If SurTemp.PT(0).X > SurTemp.PT(SurTemp.PT.GetUpperBound(0)).X Then
                Dim ANS As Integer
                ANS = MsgBox("Would you like to sort the x values?", vbYesNo, "Surface line: Option")
                If ANS = vbYes Then Call SurTemp.Sort()
            End If
            ' The working copy goes back into the caller's object before the section links are
            ' re-examined.
            SurTemp.Copy(SurTemp, SLINE)
            Call ExamineAllLinks(NsectionCur, MOD_3D_Project.DesignSections)

        End If

    End Sub

    'INITIALIZE THE FORM
    Public Sub New(ByRef SLINE() As Object, ByRef iSEL As Int32, ByRef EnableStages As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()


        ' LangNumber 1 selects the alternative button caption; any other value keeps the default
        ' one.
        If LangNumber = 1 Then
            BTN_MoveUp.Text = "Sposta"
        Else
            BTN_MoveUp.Text = "Move Z."
        End If
        If EnableStages = True Then GroupBox8.Visible = True
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    'INITIALIZE THE FORM: Load Coordinates
    Public Sub New(ByRef SLINE As Object)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()

        If LangNumber = 1 Then
            BTN_MoveUp.Text = "Sposta"
        Else
            BTN_MoveUp.Text = "Move Z."
        End If

        GRB_Properties.Visible = False
        GRB_Parameters.Visible = False

        SurTemp = New SurfaceLine
        SurTemp.Copy(SLINE, SurTemp)
        ' The grid is filled from SLINE itself, and on OK its rows are written straight into
        ' SLINE.PT. Move and insert edits on SurTemp reach SLINE only through the rebuilt grid.
        Call Update_GRID(SLINE)

        Me.ShowDialog()
        If GetVals = True Then Call GetGrid(SLINE.PT)
    End Sub

    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub

    ''' <summary>
    ''' Hiding the form ends ShowDialog, so control returns to the constructor that opened it.
    ''' </summary>
    Private Sub BTNOk_Click(sender As Object, e As System.EventArgs) Handles BTNOk.Click
        GetVals = True
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Rebuilds the point grid with one row per point, labelled PT0, PT1 and so on. Any error, such
    ''' as an empty point array, is swallowed and leaves the grid partly filled.
    ''' </summary>
    Private Sub Update_GRID(ByRef PS As SurfaceLine)

        Dim n As Int32
        Try
            Dim VAL(1) As String
            DGR_L.Rows.Clear()
            n = PS.PT.GetUpperBound(0)
            For i = 0 To n
                VAL(0) = PS.PT(i).X
                VAL(1) = PS.PT(i).Y
                DGR_L.Rows.Add(VAL)
                DGR_L.Rows(i).HeaderCell.Value = "PT" & i.ToString
            Next
        Catch ex As Exception

        End Try

        Dim N1 As Int32
        N1 = DGR_L.Rows.Count - 1

        ' A last row whose index is past the last point is removed, e.g. four rows for three
        ' points (n = 2) removes row 3; a failure here is ignored.
        If N1 > n Then
            Try
                DGR_L.Rows.RemoveAt(N1)
            Catch ex As Exception

            End Try

        End If

    End Sub

    Private Sub Update_GRIDPROP(ByRef PS As SurfaceLine)
        Dim VAL(DGV_P.Columns.Count - 1) As String
        ' With no parameters in use, columns 2 and 1 are dropped, leaving one column named after
        ' the first property name. The row buffer shrinks to match.
        If PS.ParametersUsed = 0 Then
            Me.DGV_P.Columns.RemoveAt(2)
            Me.DGV_P.Columns.RemoveAt(1)
            Me.DGV_P.Columns(0).HeaderText = PS.PropertyNames(0).ToString
            ReDim VAL(0)
        End If
        Try
            DGV_P.Rows.Clear()
            For i = 0 To PS.Property1.GetUpperBound(0)
                VAL(0) = PS.Property1(i)
                DGV_P.Rows.Add(VAL)
                DGV_P.Rows(i).HeaderCell.Value = "Stage" & i.ToString
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reads the grid back into PT and skips the blank new-row placeholder, e.g. four rows whose
    ''' last is new give PT(0 To 2). An empty grid sets PT to Nothing, and a blank or non-numeric
    ''' cell makes CDbl throw to the caller.
    ''' </summary>
    Private Sub GetGrid(ByRef PT() As Dpoint)
        Dim iu As Int32
        Try
            iu = DGR_L.Rows.Count - 1
        Catch ex As Exception
            iu = -1
        End Try

        If iu >= 0 Then
            If DGR_L.Rows(iu).IsNewRow = True Then iu = iu - 1
            Try
                ReDim PT(iu)
            Catch ex As Exception

            End Try

            ReDim Preserve PT(iu)
            For i = 0 To iu
                PT(i).X = CDbl(DGR_L.Item(0, i).Value)
                PT(i).Y = CDbl(DGR_L.Item(1, i).Value)
            Next
        Else
            PT = Nothing
        End If

    End Sub

    Private Sub GetParameterGrid(ByRef nCol As Int32, ByRef SP As SurfaceLine)
        ' Cells that fail to convert, and rows beyond Property1's bounds, are skipped and keep
        ' their old values.
        On Error Resume Next
        Dim i As Int32
        Dim iu As Int32 = DGV_P.Rows.Count - 1
        If nCol >= 0 Then
            For i = 0 To iu
                SP.Property1(i) = CDbl(DGV_P.Item(0, i).Value.ToString)
            Next
        End If
    End Sub

    Private Sub DGR_L_UserDeletingRow(sender As Object, e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DGR_L.UserDeletingRow


        Dim i, j As Int32
        i = e.Row.Index
        j = DGR_L.Rows.Count - 1
        ' The new-row placeholder is stepped over so that j is the last real point.
        If DGR_L.Rows(j).IsNewRow = True Then j = j - 1

        ' Deleting the first or the last real point is cancelled.
        If i = 0 Then
            MsgBox("First row can not be deleted", vbOKOnly, "DEEP: Row can not be deleted")
            e.Cancel = True
            Exit Sub
        ElseIf i = j Then
            MsgBox("Last row (point at wall) can not be deleted", vbOKOnly, "DEEP: Row can not be deleted")
            e.Cancel = True
            Exit Sub
        Else
            Dim rowIndex As Integer = e.Row.Index
        End If


    End Sub

    Private Sub DGR_L_UserDeletedRow(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DGR_L.UserDeletedRow

        Try
            For i = 0 To DGR_L.Rows.Count - 1
                ' After a deletion, row headers become plain indexes, without the PT prefix
                ' Update_GRID uses.
                DGR_L.Rows(i).HeaderCell.Value = i.ToString
            Next
        Catch ex As Exception

        End Try

    End Sub

    Private Sub DGR_L_CellValidating(sender As Object, e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DGR_L.CellValidating

        Dim i As Int32
        Dim j As Double
        i = DGR_L.Rows.Count - 1
        Try
            ' Empty text is accepted; any other text must convert to Double, or the edit is
            ' cancelled with the error shown.
            If e.FormattedValue IsNot Nothing AndAlso e.FormattedValue.ToString <> "" Then j = CDbl(e.FormattedValue)
        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly, "DEEP: Value not acceptable")
            e.Cancel = True
        End Try


    End Sub

    Private Sub DGR_L_CellValidated(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGR_L.CellValidated


        Dim i, jc, jr As Int32
        Dim j As Double
        jc = DGR_L.CurrentCell.ColumnIndex
        jr = DGR_L.CurrentCell.RowIndex
        i = DGR_L.Rows.Count - 1
        Try
            j = CDbl(DGR_L.Item(jc, jr).Value)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Closes without setting GetVals, so nothing is written back.
    ''' </summary>
    Private Sub BTNCancel_Click(sender As Object, e As System.EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub


    Private Sub BTN_MoveUp_Click(sender As Object, e As System.EventArgs) Handles BTN_MoveUp.Click
        Try
            ' Non-numeric text throws here, and the catch turns the click into a no-op.
            Dim DY As Double = TXT_MoveUp.Text
            ' The grid is read first so that unsaved cell edits survive the move.
            Call GetGrid(SurTemp.PT)
            SurTemp.Move(0, DY)
            Call Update_GRID(SurTemp)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BTN_MoveDown_Click(sender As Object, e As System.EventArgs) Handles BTN_Move.Click
        Try
            Dim DY As Double = TXT_MoveDown.Text
            Call GetGrid(SurTemp.PT)
            ' Shares the up logic but negates the shift, so a value of 2 lowers every point by 2.
            SurTemp.Move(0, -DY)
            Call Update_GRID(SurTemp)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BTN_Insert_L_Click(sender As Object, e As System.EventArgs) Handles BTN_Insert_L.Click
        Try
            Dim X, Y As Double
            Dim U As Int32 = DGR_L.CurrentRow.Index
            Call GetGrid(SurTemp.PT)
            ' The insert needs a current row of at least 1 and at least three points. The midpoint
            ' of rows U-1 and U goes in at U, e.g. (0,0) and (4,2) give (2,1).
            If U >= 1 And SurTemp.PT.GetUpperBound(0) > 1 Then
                X = 0.5 * (SurTemp.PT(U - 1).X + SurTemp.PT(U).X)
                Y = 0.5 * (SurTemp.PT(U - 1).Y + SurTemp.PT(U).Y)
                Call SurTemp.InsertPoint(SurTemp, U, X, Y)
                Call Update_GRID(SurTemp)
                Exit Sub
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub TXT_OCR_Validated(sender As Object, e As EventArgs) Handles TXT_OCR.Validated
        ' Clears the error left by a failed validation once the text passes.
        ErrorProvider1.SetError(sender, "")
    End Sub
    'The ocr must be at least 1
    Private Sub TXT_OCR_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_OCR.Validating
        Try
            ' Non-positive or non-numeric text throws, which cancels the focus change and shows
            ' the message. Values below 1, such as 0.5, are replaced by 1.
            ValidatePositiveNumber(sender)
            If CDbl(sender.Text) < 1 Then TXT_OCR.Text = 1
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


End Class
