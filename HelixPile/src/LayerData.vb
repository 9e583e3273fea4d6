''' <summary>
''' Borings and their soil layers. Edits working copies of Project3D.Borings (index 0 is the
''' unused placeholder, as is layer 0 of each boring); OK writes them back. ShowNow False leaves
''' the showing to the caller, AllowBoringChange False keeps the dialog on the boring passed in.
''' </summary>
Public Class LayerData
    ''' <summary>
    ''' Set True only by OK, after the working copies have been written back to the project; the
    ''' caller can read it once the dialog hides to tell OK from Cancel.
    ''' </summary>
    Public GetVals As Boolean
    ''' <summary>
    ''' Deep copies of Project3D.Borings, placeholder included, so combo item k is BoringsTemp(k +
    ''' 1) and no edit reaches the project before OK.
    ''' </summary>
    Private BoringsTemp As New List(Of MOD_BoringClass.Boring)
    ''' <summary>
    ''' Index in BoringsTemp of the boring shown in the fields and grid; -1 means none is loaded, so
    ''' the next selection saves nothing.
    ''' </summary>
    Private iCur As Integer = -1
    ''' <summary>
    ''' True while the code itself changes combo items or selection, so SelectedIndexChanged neither
    ''' saves nor loads.
    ''' </summary>
    Private Loading As Boolean

    ''' <summary>
    ''' Builds the controls and registers them under node in xDoc for localization; loads no
    ''' borings.
    ''' </summary>
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    Public Sub New(ByVal BoringIndex As Integer, ByVal nDS As Integer, Optional ByVal ShowNow As Boolean = True, Optional ByVal AllowBoringChange As Boolean = True)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        For Each B As MOD_BoringClass.Boring In Project3D.Borings
            Dim C As MOD_BoringClass.Boring = Nothing
            B.CopyTo(C, True, True)
            BoringsTemp.Add(C)
        Next
        ' Keeps the index-0 placeholder present even for a project without borings.
        If BoringsTemp.Count = 0 Then BoringsTemp.Add(New MOD_BoringClass.Boring(False))
        Dim ColSoil As DataGridViewComboBoxColumn = DGV_Layers.Columns(1)
        ' Soil k sits at combo item k - 1, the mapping SaveBoring reverses with IndexOf + 1.
        For i As Integer = 1 To Project3D.Soils.Count - 1
            ColSoil.Items.Add(SoilText(i))
        Next
        ' The title suffix is optional; any failure, such as nDS out of range, leaves the title as
        ' it is.
        Try
            Me.Text = Me.Text & " (" & Project3D.DesignSections(nDS).Name & ", elevations in " & Project3D.GeneralInfo.UnitL & ")"
        Catch ex As Exception
        End Try
        FillBoringList()
        ' With only the placeholder there, one real boring is added so there is something to edit.
        If BoringsTemp.Count < 2 Then AddBoring()
        ' BoringIndex counts from 1, the combo from 0: BoringIndex 3 with 5 entries gives Min(3,
        ' 4) - 1 = 2, boring 3. This raises SelectedIndexChanged, which loads the boring because
        ' iCur is still -1.
        CBX_Boring.SelectedIndex = Math.Max(0, Math.Min(BoringIndex, BoringsTemp.Count - 1) - 1)
        CBX_Boring.Enabled = AllowBoringChange
        BTN_AddBoring.Enabled = AllowBoringChange
        If ShowNow Then Me.ShowDialog()
    End Sub

    Private Function SoilText(ByVal i As Integer) As String
        Return i & ": " & Project3D.Soils(i).Name
    End Function

    Private Sub FillBoringList()
        Loading = True
        ' Clearing resets the selection; Loading keeps that from saving or loading a boring.
        CBX_Boring.Items.Clear()
        For i As Integer = 1 To BoringsTemp.Count - 1
            CBX_Boring.Items.Add(i & ": " & BoringsTemp(i).Name)
        Next
        Loading = False
    End Sub

    Private Sub AddBoring()
        Dim B As New MOD_BoringClass.Boring(False)
        B.Name = "Boring " & BoringsTemp.Count
        B.TAG = MOD_BoringClass.Boring.GetNextTag()
        ' The first real layer starts at elevation 0 with soil 1 and OCR 1.
        B.MyLayers(1).EL = 0 : B.MyLayers(1).LayerIndx = 1 : B.MyLayers(1).OCR = 1
        BoringsTemp.Add(B)
        FillBoringList()
    End Sub

    Private Sub LoadBoring(ByVal i As Integer)
        Dim B As MOD_BoringClass.Boring = BoringsTemp(i)
        TXT_Name.Text = B.Name
        TXT_X.Text = B.X
        TXT_Y.Text = B.Y
        DGV_Layers.Rows.Clear()
        Dim ColSoil As DataGridViewComboBoxColumn = DGV_Layers.Columns(1)
        For j As Integer = 1 To B.MyLayers.Count - 1
            Dim S As Object = Nothing
            ' A soil index outside 1 to Soils.Count - 1 leaves the cell blank, so SaveBoring will
            ' demand a soil for that row.
            If B.MyLayers(j).LayerIndx >= 1 And B.MyLayers(j).LayerIndx < Project3D.Soils.Count Then S = SoilText(B.MyLayers(j).LayerIndx)
            DGV_Layers.Rows.Add(B.MyLayers(j).EL, S, B.MyLayers(j).OCR, B.MyLayers(j).Ko)
        Next
    End Sub

    ''' <summary>
    ''' Reads the grid back into boring i. Rows are sorted from the top down; an empty Ko is set
    ''' from the soil as KoNC * OCR ^ nOCR. Returns False (and keeps the boring) on bad input.
    ''' </summary>
    Private Function SaveBoring(ByVal i As Integer) As Boolean
        ' Nothing is loaded (iCur -1), so there is nothing to save and the caller may go on.
        If i < 1 Or i >= BoringsTemp.Count Then Return True
        Dim ColSoil As DataGridViewComboBoxColumn = DGV_Layers.Columns(1)
        Dim L As New List(Of MOD_BoringClass.SoilLayer)
        For Each R As DataGridViewRow In DGV_Layers.Rows
            If R.IsNewRow Then Continue For
            Dim S As New MOD_BoringClass.SoilLayer
            If Not Double.TryParse(CStr(R.Cells(0).Value), S.EL) Then
                MsgBox("Layer top elevation missing or not a number (row " & R.Index + 1 & ").", MsgBoxStyle.Exclamation, Me.Text) : Return False
            End If
            ' An empty or unknown cell gives IndexOf -1, so LayerIndx 0, which is rejected below.
            S.LayerIndx = ColSoil.Items.IndexOf(R.Cells(1).Value) + 1
            If S.LayerIndx < 1 Then
                MsgBox("Select a soil for row " & R.Index + 1 & ".", MsgBoxStyle.Exclamation, Me.Text) : Return False
            End If
            If Not Double.TryParse(CStr(R.Cells(2).Value), S.OCR) OrElse S.OCR <= 0 Then S.OCR = 1
            If Not Double.TryParse(CStr(R.Cells(3).Value), S.Ko) OrElse S.Ko <= 0 Then
                ' Example: KoNC 0.5, nOCR 0.5, OCR 4 gives 0.5 * 4 ^ 0.5 = 1.0.
                S.Ko = Project3D.Soils(S.LayerIndx).KoNC * (S.OCR ^ Project3D.Soils(S.LayerIndx).nOCR)
            End If
            L.Add(S)
        Next
        If L.Count = 0 Then
            MsgBox("A boring needs at least one layer.", MsgBoxStyle.Exclamation, Me.Text) : Return False
        End If
        ' Descending by elevation, so L(0) is the top layer: -3, 0, -6 become 0, -3, -6.
        L.Sort(Function(a, b) b.EL.CompareTo(a.EL))
        Dim Bo As MOD_BoringClass.Boring = BoringsTemp(i)
        ' TryParse writes 0 on failure, so an unreadable X or Y becomes 0.
        Double.TryParse(TXT_X.Text, Bo.X)
        Double.TryParse(TXT_Y.Text, Bo.Y)
        If TXT_Name.Text.Trim <> "" Then Bo.Name = TXT_Name.Text.Trim
        Dim L0 As New MOD_BoringClass.SoilLayer
        ' Layer 0 keeps its other values from the old placeholder, but its elevation follows the
        ' new top layer.
        If Bo.MyLayers.Count > 0 Then Bo.MyLayers(0).Copy(L0)
        L0.EL = L(0).EL
        Bo.MyLayers.Clear()
        Bo.MyLayers.Add(L0)
        Bo.MyLayers.AddRange(L)
        Bo.Z = L(0).EL
        Return True
    End Function

    Private Sub CBX_Boring_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Boring.SelectedIndexChanged
        If Loading Then Exit Sub
        Dim iNew As Integer = CBX_Boring.SelectedIndex + 1
        If iNew = iCur Then Exit Sub
        ' A boring with bad input blocks the switch; the old selection is restored under Loading
        ' so the revert does not re-enter this handler.
        If iCur >= 1 AndAlso Not SaveBoring(iCur) Then
            Loading = True : CBX_Boring.SelectedIndex = iCur - 1 : Loading = False
            Exit Sub
        End If
        iCur = iNew
        LoadBoring(iCur)
    End Sub

    Private Sub BTN_AddBoring_Click(sender As Object, e As EventArgs) Handles BTN_AddBoring.Click
        ' The new boring is selected with iCur -1, so the event loads it without saving again.
        If Not SaveBoring(iCur) Then Exit Sub
        AddBoring()
        iCur = -1
        CBX_Boring.SelectedIndex = CBX_Boring.Items.Count - 1
    End Sub

    Private Sub BTN_AddLayer_Click(sender As Object, e As EventArgs) Handles BTN_AddLayer.Click
        ' The new layer starts below the lowest one, with the soil of the row above.
        Dim n As Integer = DGV_Layers.Rows.Count - If(DGV_Layers.AllowUserToAddRows, 1, 0)
        Dim EL As Double = 0
        Dim S As Object = Nothing
        If n > 0 Then
            Double.TryParse(CStr(DGV_Layers.Rows(n - 1).Cells(0).Value), EL)
            ' Steps down 10 length units when UnitSystem is 1, else 3.
            EL -= If(Project3D.GeneralInfo.UnitSystem = 1, 10, 3)
            S = DGV_Layers.Rows(n - 1).Cells(1).Value
        End If
        ' Ko is left blank so SaveBoring derives it from the soil.
        DGV_Layers.Rows.Add(EL, S, 1, "")
    End Sub

    Private Sub BTN_DeleteLayer_Click(sender As Object, e As EventArgs) Handles BTN_DeleteLayer.Click
        ' The uncommitted new row cannot be removed.
        If DGV_Layers.CurrentRow Is Nothing OrElse DGV_Layers.CurrentRow.IsNewRow Then Exit Sub
        DGV_Layers.Rows.Remove(DGV_Layers.CurrentRow)
    End Sub

    Private Sub TXT_Name_Validated(sender As Object, e As EventArgs) Handles TXT_Name.Validated
        If iCur >= 1 AndAlso TXT_Name.Text.Trim <> "" Then
            BoringsTemp(iCur).Name = TXT_Name.Text.Trim
            Loading = True
            ' Renames the combo entry in place while Loading keeps the selection event quiet.
            CBX_Boring.Items(iCur - 1) = iCur & ": " & BoringsTemp(iCur).Name
            Loading = False
        End If
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        ' Bad input in the shown boring keeps the dialog open and the project unchanged.
        If Not SaveBoring(iCur) Then Exit Sub
        Project3D.Borings.Clear()
        Project3D.Borings.AddRange(BoringsTemp)
        ' The count leaves out the index-0 placeholder.
        ModBorings.Nborings = Project3D.Borings.Count - 1
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        ' The working copies are dropped and GetVals stays False.
        Me.Hide()
    End Sub
End Class
