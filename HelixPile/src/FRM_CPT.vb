''' <summary>
''' CPT logs of the project: header data and the depth / qc / fs / u2 readings of each log, and
''' the generation of soils and borings from them (Project3D.ImportCPTautomaticIntoProject).
''' Works on copies of the logs; OK (or Generate) puts them into Project3D.CPTlogs. Shows itself
''' from the constructor; GetvaluesB is True when the logs were accepted.
''' </summary>
Public Class FRM_CPT
    Public GetvaluesB As Boolean
    ''' <summary>
    ''' Edits go to these copies, one per CBX_CPT item in the same order, and Project3D.CPTlogs is
    ''' untouched until StoreLogs.
    ''' </summary>
    Private LogsTemp As New List(Of MOD_ImportCPT.CPTlog)
    ''' <summary>
    ''' Index of the log whose values the controls show, or -1 when none; SaveLog writes the
    ''' controls back to this index, so it must be valid or -1 whenever the selection changes.
    ''' </summary>
    Private iCur As Integer = -1
    ''' <summary>
    ''' Stops a selection change raised while the combo items are rebuilt from saving or loading a
    ''' log.
    ''' </summary>
    Private Loading As Boolean

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <param name="iCPT">log to show first; below 0 shows the first log</param>
    Public Sub New(ByVal iCPT As Integer)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        For Each C In Project3D.CPTlogs
            Dim C2 As New MOD_ImportCPT.CPTlog(Project3D.GeneralInfo.UnitSystem)
            C.Copy(C, C2)
            ' CPTlogPoint.Copy leaves the readings (MyData), so they are carried here.
            If C.Samples IsNot Nothing Then
                ' Assumes Copy gave C2.Samples an entry at every index of C.Samples.
                For k As Integer = 0 To C.Samples.GetUpperBound(0) : C2.Samples(k).MyData = C.Samples(k).MyData : Next
            End If
            LogsTemp.Add(C2)
        Next
        ' The form still opens if the project's unit names cannot be read.
        Try
            LAB_Units.Text = "Depth in " & Project3D.GeneralInfo.UnitL & ", qc, fs and u2 in " & Project3D.GeneralInfo.UnitS
        Catch ex As Exception
        End Try
        FillList()
        ' iCPT is clamped to a valid index: with 5 logs, 9 gives 4 and -1 gives 0. Setting the
        ' index raises SelectedIndexChanged, which loads that log; iCur is still -1, so nothing is
        ' saved first.
        If LogsTemp.Count > 0 Then CBX_CPT.SelectedIndex = Math.Max(0, Math.Min(iCPT, LogsTemp.Count - 1)) Else EnableEdit(False)
        ' Modal: the constructor returns only after OK, Generate-then-close or Cancel hides the
        ' form.
        Me.ShowDialog()
    End Sub

    Private Sub FillList()
        Loading = True
        CBX_CPT.Items.Clear()
        For i As Integer = 0 To LogsTemp.Count - 1
            CBX_CPT.Items.Add(i + 1 & ": " & LogsTemp(i).Name)
        Next
        Loading = False
    End Sub

    Private Sub EnableEdit(ByVal B As Boolean)
        TXT_Name.Enabled = B : TXT_X.Enabled = B : TXT_Y.Enabled = B : TXT_Z.Enabled = B
        TXT_WaterDepth.Enabled = B : TXT_nKT.Enabled = B : DGV_Data.Enabled = B
        BTN_Delete.Enabled = B : BTN_Generate.Enabled = B
    End Sub

    Private Sub LoadLog(ByVal i As Integer)
        Dim C As MOD_ImportCPT.CPTlog = LogsTemp(i)
        TXT_Name.Text = C.Name
        TXT_X.Text = C.x : TXT_Y.Text = C.y : TXT_Z.Text = C.z
        TXT_WaterDepth.Text = C.WaterDepth
        TXT_nKT.Text = C.nKT
        DGV_Data.Rows.Clear()
        If C.Samples IsNot Nothing Then
            For Each P In C.Samples
                If P Is Nothing Then Continue For
                DGV_Data.Rows.Add(P.EndDepth, P.MyData.qc, P.MyData.fs, P.MyData.u2)
            Next
        End If
    End Sub

    ''' <summary>
    ''' On failure TryParse sets d to 0, so callers that pass a field directly overwrite it with 0.
    ''' </summary>
    Private Function Num(ByVal v As Object, ByRef d As Double) As Boolean
        Return Double.TryParse(CStr(v), d)
    End Function

    ''' <summary>Reads the controls back into log i; readings are sorted by depth.</summary>
    Private Sub SaveLog(ByVal i As Integer)
        If i < 0 Or i >= LogsTemp.Count Then Exit Sub
        ' Commits the cell being edited so its value is read below.
        DGV_Data.EndEdit()
        Dim C As MOD_ImportCPT.CPTlog = LogsTemp(i)
        If TXT_Name.Text.Trim <> "" Then C.Name = TXT_Name.Text.Trim
        ' Text that does not parse sets X, Y, Z or water depth to 0 (see Num).
        Num(TXT_X.Text, C.x) : Num(TXT_Y.Text, C.y) : Num(TXT_Z.Text, C.z)
        Num(TXT_WaterDepth.Text, C.WaterDepth)
        Dim nk As Double
        ' nKT keeps its old value unless the text is a positive number.
        If Num(TXT_nKT.Text, nk) AndAlso nk > 0 Then C.nKT = nk
        Dim P As New List(Of MOD_ImportCPT.CPTlogPoint)
        For Each R As DataGridViewRow In DGV_Data.Rows
            If R.IsNewRow Then Continue For
            Dim D, qc, fs, u2 As Double
            ' Rows without a numeric depth and qc are dropped; fs and u2 become 0 when they do not
            ' parse.
            If Not Num(R.Cells(0).Value, D) OrElse Not Num(R.Cells(1).Value, qc) Then Continue For
            Num(R.Cells(2).Value, fs) : Num(R.Cells(3).Value, u2)
            Dim Pt As New MOD_ImportCPT.CPTlogPoint
            Pt.EndDepth = D
            Pt.MyData.qc = qc : Pt.MyData.fs = fs : Pt.MyData.u2 = u2
            P.Add(Pt)
        Next
        P.Sort(Function(a, b) a.EndDepth.CompareTo(b.EndDepth))
        For k As Integer = 0 To P.Count - 1
            ' Each reading starts where the previous one ends: rows at 2, 1, 3 sort to 1, 2, 3
            ' with starts 0, 1, 2.
            P(k).StartDepth = If(k = 0, 0, P(k - 1).EndDepth)
        Next
        If P.Count = 0 Then C.Samples = Nothing Else C.Samples = P.ToArray()
        C.Number_of_Samples = P.Count
        ' With no readings, Test_Depth keeps its previous value.
        If P.Count > 0 Then C.Test_Depth = P(P.Count - 1).EndDepth
    End Sub

    Private Sub CBX_CPT_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_CPT.SelectedIndexChanged
        If Loading Then Exit Sub
        ' The log being left is saved before iCur moves to the new selection.
        SaveLog(iCur)
        iCur = CBX_CPT.SelectedIndex
        EnableEdit(iCur >= 0)
        If iCur >= 0 Then LoadLog(iCur)
    End Sub

    Private Sub BTN_New_Click(sender As Object, e As EventArgs) Handles BTN_New.Click
        SaveLog(iCur)
        Dim C As New MOD_ImportCPT.CPTlog(Project3D.GeneralInfo.UnitSystem)
        C.Name = "CPT-" & (LogsTemp.Count + 1)
        LogsTemp.Add(C)
        ' The current log was saved above; -1 keeps the next selection change from saving it
        ' again.
        iCur = -1
        FillList()
        CBX_CPT.SelectedIndex = LogsTemp.Count - 1
    End Sub

    Private Sub BTN_Delete_Click(sender As Object, e As EventArgs) Handles BTN_Delete.Click
        If iCur < 0 Then Exit Sub
        LogsTemp.RemoveAt(iCur)
        ' After RemoveAt the old index points to another log or past the end, so the controls,
        ' still showing the deleted log, must not be saved there.
        iCur = -1
        FillList()
        If LogsTemp.Count > 0 Then CBX_CPT.SelectedIndex = 0 Else EnableEdit(False) : DGV_Data.Rows.Clear()
    End Sub

    Private Sub StoreLogs()
        SaveLog(iCur)
        ' The analysis reads the values interpreted from the readings (stresses, SBTn, strengths), as
        ' the soils generated from the logs do (Project3D.ImportCPTautomaticIntoProject).
        For Each C In LogsTemp
            ' A log that fails is skipped so the others are still processed; every log uses the
            ' water unit weight of design section 0.
            Try : C.ProcessProperties(Project3D.GeneralInfo, Project3D.DesignSections(0).Water.g) : Catch ex As Exception : End Try
        Next
        Project3D.CPTlogs.Clear()
        ' The project now holds the same log objects as LogsTemp.
        Project3D.CPTlogs.AddRange(LogsTemp)
    End Sub

    Private Sub BTN_Generate_Click(sender As Object, e As EventArgs) Handles BTN_Generate.Click
        StoreLogs()
        Try
            Project3D.ImportCPTautomaticIntoProject(nDesignSection)
            MsgBox("Soils and borings were generated from the CPT logs.", MsgBoxStyle.Information, Me.Text)
        Catch ex As Exception
            MsgBox("Soils could not be generated: " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try
        ' Set even when generation fails, because the logs were already stored.
        GetvaluesB = True
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        StoreLogs()
        GetvaluesB = True
        Me.Hide()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        ' Project3D.CPTlogs keeps whatever was stored last, by Generate if it ran, otherwise
        ' unchanged.
        Me.Hide()
    End Sub
End Class
