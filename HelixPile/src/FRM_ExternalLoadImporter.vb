''' <summary>
''' Modal editor for an ExternalLoadImporter. The constructor clones the caller's importer, fills a
''' grid with one row per stage point load, shows the dialog, and on OK writes the edited copy back
''' through the ByRef argument. Each row is tied to its owning connection by the item index kept in
''' the Tag of column 0. Cell validation pushes edits in columns 10 to 16 into that connection and
''' copies them to its other rows. The import button reloads loads from the chosen file and rebuilds
''' the grid, and the single-mat checkbox assigns every connection to one design section at once.
''' </summary>
Public Class FRM_ExternalLoadImporter
    ''' <summary>
    ''' Set only by the OK button; while it stays False the constructor discards all edits, so
    ''' Cancel or closing the form leaves the caller's object untouched.
    ''' </summary>
    Public GetVals As Boolean
    ''' <summary>
    ''' Working copy edited by the grid and buttons; the caller's object is replaced from it only
    ''' after OK.
    ''' </summary>
    Dim obj As New ExternalLoadImporter
    Friend Sub New(ByRef o As ExternalLoadImporter)
        InitializeComponent()
        InitDGV(Project3D.GeneralInfo, Project3D)
        ' Cloning first means grid edits and imports never touch the caller's importer unless the
        ' user confirms.
        obj = o.Clone
        UdpateDGV(obj, DGV)
        CBX_TYPE.SelectedIndex = obj.TYPE
        TXT_FILENAME.Text = obj.FileName
        CHK_PassAlltoSingleMat.Checked = obj.ImportToSingleMat
        ' ShowDialog blocks until the OK or Cancel handler hides the form, so the lines below run
        ' only after the dialog closes.
        Me.ShowDialog()
        If GetVals Then
            obj.TYPE = CBX_TYPE.SelectedIndex
            For Each c In obj.Items
                ' Coordinates edited in columns 11 to 13 live in PT, so they are copied into the
                ' load's own x, y and z before the result is handed back.
                c.MyLoad.x = c.PT.X
                c.MyLoad.y = c.PT.Y
                c.MyLoad.z = c.PT.Z
            Next
            obj.FileName = TXT_FILENAME.Text
            obj.ImportToSingleMat = CHK_PassAlltoSingleMat.Checked
            ' Assigning a fresh clone to the ByRef parameter replaces the caller's reference with
            ' the edited copy.
            o = obj.Clone
        End If
    End Sub

    Private Sub InitDGV(ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
        COL_F1.HeaderText = COL_F1.HeaderText + " (" + MyI.UnitF + ")"
        COL_F2.HeaderText = COL_F2.HeaderText + " (" + MyI.UnitF + ")"
        COL_F3.HeaderText = COL_F3.HeaderText + " (" + MyI.UnitF + ")"
        COL_M1.HeaderText = COL_M1.HeaderText + " (" + MyI.UnitM + ")"
        COL_M2.HeaderText = COL_M2.HeaderText + " (" + MyI.UnitM + ")"
        COL_M3.HeaderText = COL_M3.HeaderText + " (" + MyI.UnitM + ")"
        COL_X.HeaderText = COL_X.HeaderText + " (" + MyI.UnitL + ")"
        COL_Y.HeaderText = COL_Y.HeaderText + " (" + MyI.UnitL + ")"
        COL_Z.HeaderText = COL_Z.HeaderText + " (" + MyI.UnitL + ")"

        ' The two fixed entries sit at indexes 0 and 1, so design section k appears at index k +
        ' 2. This is why DSindex is stored as combo index minus two: -2 means don't connect, -1
        ' means new section, and 0 means the first design section.
        COL_DS_Index.Items.Add("Don't connect")
        COL_DS_Index.Items.Add("To new design section")

        For Each D In P3.DesignSections
            COL_DS_Index.Items.Add(D.Name)
        Next

    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True
        Me.Hide()
    End Sub


    Private Sub UdpateDGV(ByRef e As ExternalLoadImporter, ByRef D As DataGridView)
        ' Running row counter across all connections, and it assumes the grid starts empty. For
        ' example, item 0 with three loads and item 1 with two fill rows 0 to 2 with Tag 0 and
        ' rows 3 and 4 with Tag 1.
        Dim m = -1
        For t = 0 To e.Items.Count - 1
            For Each r In e.Items(t).MyLoad.VAL
                m += 1
                D.Rows.Add()
                UpdateDGVrow(D, m, r, e.Items(t))
                ' The Tag is the only link from a row back to obj.Items, and validation uses it to
                ' find the connection and its other rows.
                D.Item(0, m).Tag = t
            Next
        Next
    End Sub

    Private Sub UpdateDGVrow(ByRef D As DataGridView, ByRef i As Integer, ByRef b As StagePointLoad, ByRef o As ExternalLoadConnection)
        D.Item(0, i).Value = o.JointName
        D.Item(1, i).Value = b.OutputCase
        D.Item(2, i).Value = b.CaseType
        D.Item(3, i).Value = b.StepType
        D.Item(4, i).Value = b.FX
        D.Item(5, i).Value = b.FY
        D.Item(6, i).Value = b.FZ
        D.Item(7, i).Value = b.Mxx
        D.Item(8, i).Value = b.Myy
        D.Item(9, i).Value = b.Mzz

        ' Turns DSindex into a combo item index by adding 2. Min caps it at the last entry, so an
        ' index past the existing design sections shows the last one.
        Dim fi = o.DSindex + 2
        fi = Math.Min(fi, COL_DS_Index.Items.Count - 1)
        D.Item(10, i).Value = COL_DS_Index.Items(fi)
        D.Item(11, i).Value = o.PT.X
        D.Item(12, i).Value = o.PT.Y
        D.Item(13, i).Value = o.PT.Z
        ' DaldaDexTYPE is used directly as the item index of the combo column.
        D.Item(14, i).Value = COL_DaldaDexTYPE.Items(o.DaldaDexTYPE)
        D.Item(15, i).Value = o.DX
        D.Item(16, i).Value = o.DY


    End Sub

    Private Sub DGV_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles DGV.CellValidating
        Dim r = e.RowIndex
        ' Index of the connection that owns the edited row, as set by UdpateDGV.
        Dim Ind As Integer = DGV.Item(0, r).Tag

        Try
            ' Only columns 10 to 16 are written back to the connection. Columns 0 to 9 show load
            ' values and are not stored from here.
            Select Case e.ColumnIndex
                Case 10
                    ' Reverses the +2 mapping from UpdateDGVrow. For example, the third combo
                    ' entry (index 2) gives DSindex 0.
                    Dim fi = COL_DS_Index.Items.IndexOf(e.FormattedValue)
                    obj.Items(Ind).DSindex = fi - 2
                    ' Every row with the same Tag belongs to the same connection, so the new value
                    ' is copied to all of them to keep the grid consistent with obj.
                    For t = 0 To DGV.Rows.Count - 1
                        If t <> r Then
                            If DGV.Item(0, r).Tag = DGV.Item(0, t).Tag Then
                                DGV.Item(10, t).Value = e.FormattedValue
                            End If
                        End If
                    Next

                Case 11
                    ' FormattedValue is converted implicitly. Text that is not numeric throws, and
                    ' the loop below is skipped.
                    obj.Items(Ind).PT.X = e.FormattedValue


                    For t = 0 To DGV.Rows.Count - 1
                        If t <> r Then
                            If DGV.Item(0, r).Tag = DGV.Item(0, t).Tag Then
                                DGV.Item(11, t).Value = e.FormattedValue
                            End If
                        End If
                    Next
                Case 12
                    obj.Items(Ind).PT.Y = e.FormattedValue


                    For t = 0 To DGV.Rows.Count - 1
                        If t <> r Then
                            If DGV.Item(0, r).Tag = DGV.Item(0, t).Tag Then
                                DGV.Item(12, t).Value = e.FormattedValue
                            End If
                        End If
                    Next
                Case 13
                    obj.Items(Ind).PT.Z = e.FormattedValue

                    For t = 0 To DGV.Rows.Count - 1
                        If t <> r Then
                            If DGV.Item(0, r).Tag = DGV.Item(0, t).Tag Then
                                DGV.Item(13, t).Value = e.FormattedValue
                            End If
                        End If
                    Next
                Case 14
                    obj.Items(Ind).DaldaDexTYPE = COL_DaldaDexTYPE.Items.IndexOf(e.FormattedValue)

                    For t = 0 To DGV.Rows.Count - 1
                        If t <> r Then
                            If DGV.Item(0, r).Tag = DGV.Item(0, t).Tag Then
                                DGV.Item(14, t).Value = e.FormattedValue
                            End If
                        End If
                    Next
                Case 15
                    obj.Items(Ind).DX = e.FormattedValue

                    For t = 0 To DGV.Rows.Count - 1
                        If t <> r Then
                            If DGV.Item(0, r).Tag = DGV.Item(0, t).Tag Then
                                DGV.Item(15, t).Value = e.FormattedValue
                            End If
                        End If
                    Next
                Case 16
                    obj.Items(Ind).DY = e.FormattedValue

                    For t = 0 To DGV.Rows.Count - 1
                        If t <> r Then
                            If DGV.Item(0, r).Tag = DGV.Item(0, t).Tag Then
                                DGV.Item(16, t).Value = e.FormattedValue
                            End If
                        End If
                    Next
            End Select
        Catch ex As Exception
            ' Cancelling keeps the cell in edit mode, so a value that fails conversion is never
            ' accepted.
            e.Cancel = True
        End Try
    End Sub

    Private Sub BTN_IMPORT_Click(sender As Object, e As EventArgs) Handles BTN_IMPORT.Click
        ' ImportLoads reads the file name and type from obj, so both are copied from the controls
        ' first.
        obj.FileName = TXT_FILENAME.Text
        obj.TYPE = CBX_TYPE.SelectedIndex

        ExternalConnectionLoadGenerator.ImportLoads(Project3D, obj, True, False, False)
        ' The import can replace obj.Items, and UdpateDGV only appends rows, so the old rows must
        ' be cleared first.
        DGV.Rows.Clear()
        UdpateDGV(obj, DGV)
    End Sub

    Private Sub BTN_FILE_Click(sender As Object, e As EventArgs) Handles BTN_FILE.Click
        Dim OFD As New OpenFileDialog

        OFD.Filter = "(*.TXT)|*.TXT"
        ' The extension filter follows the importer type: index 1 gives sdb, index 5 gives rtd,
        ' and any other index gives TXT.
        If CBX_TYPE.SelectedIndex = 1 Then OFD.Filter = "(*.sdb)|*.sdb"
        If CBX_TYPE.SelectedIndex = 5 Then OFD.Filter = "(*.rtd)|*.rtd"

        OFD.ShowDialog()
        ' An empty name means the dialog was dismissed, so the previous file stays.
        If OFD.FileName <> "" Then TXT_FILENAME.Text = OFD.FileName : obj.FileName = OFD.FileName

    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    Private Sub CHK_PassAlltoSingleMat_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_PassAlltoSingleMat.Click
        ' Runs on click but acts only when the box becomes checked. Unchecking leaves the current
        ' assignments as they are.
        If Not CHK_PassAlltoSingleMat.Checked Then Exit Sub
        ' An upper bound of 0 means there is exactly one design section.
        Dim t = Project3D.DesignSections.GetUpperBound(0)
        ' UseIP True means connect everything to a new design section. It stays True unless a
        ' branch below picks an existing section; the 0 and 1 assigned below convert to False and
        ' True.
        Dim UseIP = True
        Dim iandex = 0
        If t = 0 Then 'If only one design section, ask the user if they want to generate the new pile footing in this design section
            If Project3D.DesignSections(0).ModelType = 0 Then
                If MsgBox("Would you like to create the new mat foundation in the initial design section?", vbYesNo, MyProgName + ": Select option for generating a mat foundation ") = MsgBoxResult.Yes Then UseIP = 0 : iandex = 0
            End If
        Else
            If MsgBox("Would you like to create the new mat foundation in a new design section?", vbYesNo, MyProgName + ": Select option for generating a mat foundation") = MsgBoxResult.Yes Then
                UseIP = 1
            Else
                UseIP = 0
                Dim FR As FRM_SelectFromList
                Dim S = Project3D.ReturnListOfDesignSectionNames
                FR = New FRM_SelectFromList(S, iandex, "Select design section to create mat foundation")
                ' A negative result from the list form exits without changing any assignment.
                If FR.val < 0 Then Exit Sub
                iandex = FR.val
                iandex = GetMyDSparent(Project3D.DesignSections, iandex)
            End If

        End If

        If UseIP = False Then
            For i = 0 To DGV.Rows.Count - 1
                ' Uses the same +2 offset as UpdateDGVrow, so design section iandex shows as its
                ' own name.
                DGV.Item(10, i).Value = COL_DS_Index.Items(iandex + 2)
                DGV.Item(14, i).Value = COL_DaldaDexTYPE.Items(1)
            Next
            For Each A In obj.Items
                A.DSindex = iandex
                A.DaldaDexTYPE = 1
            Next
        Else
            For i = 0 To DGV.Rows.Count - 1
                ' Combo item 1 is the new-section entry, matching DSindex -1 set below.
                DGV.Item(10, i).Value = COL_DS_Index.Items(1)
                DGV.Item(14, i).Value = COL_DaldaDexTYPE.Items(1)
            Next
            For Each A In obj.Items
                A.DSindex = -1
                A.DaldaDexTYPE = 1
            Next
        End If


    End Sub
End Class
