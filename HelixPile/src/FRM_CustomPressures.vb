''' <summary>
''' Modal dialog that edits a custom pressure envelope as a two-column table of elevation and
''' pressure, with unit labels taken from the project's general info. The envelope constructor fills
''' the table from the envelope and shows the dialog. If OK was pressed, it rebuilds the envelope's
''' point list from the grid and calls ExamineAllLinks for the current section. The XML constructor
''' builds the form only to register its controls into the given document node.
''' </summary>
Public Class FRM_CustomPressures

    Private SLDATA As DataTable = New DataTable
    Public GetValues As Boolean = False
    Private MyCellX As Integer
    Private MyCellY As Integer
    Private MyN1, nST, nSectionCur As Integer
    Private MyNw As Integer

    'Creazione del Form
    Public Sub New(ByRef xDoc As System.Xml.XmlDocument, ByRef node As System.Xml.XmlElement)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()
        ' This path neither shows the dialog nor loads any data.
        AddControlFormToXml(Me, xDoc, node)
    End Sub


    Friend Sub New(ByRef val As CustomPressureEnvelope, ByVal nSectionCur1 As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()
        nSectionCur = nSectionCur1

        Try
            InitializeSLDATA(val)
        Catch ex As Exception
            MsgBox(ex.ToString, , MyProgName + ": ERROR")
        End Try


        ' Any value other than 0 or 1 leaves the title set by the designer.
        If MyNw = 0 Then
            Me.Text = "Custom pressures left wall"
        ElseIf MyNw = 1 Then
            Me.Text = "Custom pressures right wall"
        End If

        ' OK and Cancel only hide the form, which ends ShowDialog; GetValues is the only thing
        ' that tells which button closed it.
        Me.ShowDialog()

        If (GetValues = True) Then
            Try
                GetCalcData(val, DGR)
            Catch ex As Exception
                MsgBox(ex.ToString, , MyProgName + ": ERROR")
            End Try

            ExamineAllLinks(nSectionCur, Project3D.DesignSections)
        End If

    End Sub

    Private Sub InitializeSLDATA(ByRef o As ModMain.CustomPressureEnvelope)

        SLDATA.BeginLoadData()
        Dim cnt As New DataColumn()
        Dim ct As New DataColumn()

        Dim PIBy = "Elev. (" & Project3D.GeneralInfo.UnitL & ")"
        Dim PIBx = "Pressure (" & Project3D.GeneralInfo.UnitS & ")"
        cnt.ColumnName = PIBy
        ct.ColumnName = PIBx
        cnt.DataType = Type.GetType("System.Double", True)
        ct.DataType = Type.GetType("System.Double", True)

        cnt.DefaultValue = 0
        ct.DefaultValue = 0

        SLDATA.Columns.Add(cnt)
        SLDATA.Columns.Add(ct)

        DGR.DataSource = SLDATA

        Dim i As Integer
        Try
            ' The loop runs to the length of o.PT but reads o.Y and o.P. Any exception stops the
            ' filling with no message, and the rows already added stay in the table.
            For i = 0 To o.PT.Count - 1
                AddSLtableRow(o.Y(i), o.P(i))
            Next
        Catch ex As Exception

        End Try

        SLDATA.EndLoadData()

        MyCellX = 0
        MyCellY = 0

    End Sub


    Private Sub AddSLtableRow(ByVal Y As Double, ByVal P As Double)
        Dim MyRow As DataRow = SLDATA.NewRow
        MyRow(0) = Y
        MyRow(1) = P
        SLDATA.Rows.Add(MyRow)
        ' Marks each added row as unchanged, so the loaded values are not seen as user edits.
        SLDATA.AcceptChanges()
    End Sub

    Private Sub BTNOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        GetValues = True
        Me.Hide()
    End Sub
    Private Sub BTNCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub


    'Controlli d'inserimento
    Private Sub ValidatePositiveNumber(ByVal sender As Object)

        ' The sender is late-bound and must expose Text. Empty, non-numeric or negative text
        ' throws with a message for the user; zero passes.
        If sender.Text.Length = 0 Then
            Throw New Exception("This is a required field")
        End If
        Dim valid As Boolean = IsNumeric(CStr(sender.Text))
        If Not (valid) Then
            Throw New Exception("Enter a numeric value")
        End If
        If valid Then
            If CDbl(sender.Text) < 0 Then
                Throw New Exception("Enter a positive value")
            End If
        End If
    End Sub


    Private Sub ValidateNumber(ByVal sender As Object)

        ' Unlike the positive check, empty text is replaced by "0" and accepted.
        If sender.Text.Length = 0 Then
            sender.Text = "0"
            Exit Sub
        End If
        Dim valid As Boolean = IsNumeric(CStr(sender.Text))
        If Not (valid) Then
            Throw New Exception("Enter a numeric value")
        End If
    End Sub
    ''' <summary>
    ''' Replaces o.PT with a new list, so any rows the user deleted are gone from the envelope. Rows
    ''' that cannot be parsed are skipped without warning.
    ''' </summary>
    Private Sub GetCalcData(ByRef o As ModMain.CustomPressureEnvelope, ByRef D As DataGridView)

        Dim i As Integer
        Dim yy, xx As Double

        'Clean points
        o.PT = New List(Of MODgraphs.Dpoint)

        For i = 0 To D.Rows.Count - 1
            ' Skips the grid's blank placeholder row for new entries. An empty cell gives a
            ' Nothing Value, which throws on ToString and is caught, so that row is dropped.
            If Not D.Rows(i).IsNewRow Then
                Try
                    If Not Double.TryParse(D(0, i).Value.ToString, xx) Then Throw New Exception
                    If Not Double.TryParse(D(1, i).Value.ToString, yy) Then Throw New Exception
                    Dim a As New MODgraphs.Dpoint
                    ' Axes are swapped. Pressure goes to X and elevation to Y. Example: the row
                    ' 12.5, 30 gives a point with X = 30 and Y = 12.5.
                    a.X = yy
                    a.Y = xx
                    o.PT.Add(a)
                Catch ex As Exception
                End Try
            End If
        Next i


    End Sub

    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub

    Public Sub Form_loading(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Sets the VoiceOffForForm flag while the form is loaded; the VisibleChanged handler
        ' clears it once the form is hidden.
        VoiceOffForForm = True
    End Sub

    Public Sub Form_VisibleChanged(sender As Object, e As System.EventArgs) Handles MyBase.VisibleChanged
        If Not (Visible) Then VoiceOffForForm = False
    End Sub

End Class
