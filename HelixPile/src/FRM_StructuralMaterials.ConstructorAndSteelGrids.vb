' Edits a project's structural materials in a modal dialog. The constructor copies each project
' material array into a working array on the form, fills the grids and lists from those copies,
' and selects the requested material and page. It then blocks in ShowDialog. The grid handlers
' edit only the working arrays. Each row index stays equal to an array index because new rows are
' appended and deleted rows are removed from the array and from its index array. Pressing OK sets
' GetVals, and GetMatVals then copies the working arrays back into Project3D; Cancel discards
' them.
Option Explicit On


Imports HelixPile.ModMain
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_3D_Project

Partial Public Class FRM_StructuralMaterials
   Inherits System.Windows.Forms.Form



   ''' <summary>
   ''' The whole dialog lifecycle runs inside this constructor (fill, show, write back, dispose), so
   ''' control returns to the caller only after the user closes the form. nPage1 picks the list that
   ''' receives nMat: 0 steel, 1 concrete, 2 rebar, 3 user, 4 timber.
   ''' </summary>
   Sub New(ByVal nMat As Integer, ByVal nPage1 As Integer, ByVal UseTableViewB As Boolean, ByVal OptRemoveTabs As Boolean)
      ' This call is required by the Windows Form Designer.
      InitializeComponent()

      'Add any initialization after the InitializeComponent() call.
      InitFormLocale()

      ' List_ModeB is the inverse of UseTableViewB. When it is False, the New and Delete buttons
      ' are hidden further down.
      If UseTableViewB Then
         List_ModeB = False
      Else
         List_ModeB = True
      End If

      Dim j, ii, jj As Integer

      ' Steel library names are read from materlib.CSV in the stlw folder under the parent
      ' directory. Any failure is swallowed, so the combo box may stay empty or only partly
      ' filled.
      Try
         '___________________________________________________________________
         'Initialize Materials

         'Steel directory
         SteelWorldDir = ModMain.ParentDirectory & "stlw\"
         tempDataFile = (SteelWorldDir & "materlib.CSV")
         Call Material_ReadNamesfromSteelWDatabase(MSnames, tempDataFile)
         jj = MSnames.GetUpperBound(0)
         For j = 0 To jj
            CBX_SteelMat.Items.Add(MSnames(j).ToString)
         Next

      Catch ex As Exception

      End Try

      'Add Concrete
      jj = Project3D.Concrete.GetUpperBound(0)
      ' Each working array holds copies made by Copy_Material, so grid edits reach Project3D only
      ' through GetMatVals. The matching index array records each entry's original position in the
      ' project array.
      ReDim Mconc(jj)
      ReDim MCindex(jj)
      For j = 0 To jj
         Copy_Material(Project3D.Concrete(j), Mconc(j))
         MCindex(j) = j
      Next
      'Add Steel
      jj = Project3D.Steel.GetUpperBound(0)
      ReDim Msteel(jj)
      ReDim MSindex(jj)
      For j = 0 To jj
         Copy_Material(Project3D.Steel(j), Msteel(j))
         MSindex(j) = j
      Next
      'Add Rebar
      jj = Project3D.RebarSteel.GetUpperBound(0)
      ReDim Mrebar(jj)
      ReDim MRindex(jj)
      For j = 0 To jj
         Copy_Material(Project3D.RebarSteel(j), Mrebar(j))
         MRindex(j) = j
      Next
      'Add User Defined
      Try
         ' These blocks are wrapped in Try: if the project array is Nothing, GetUpperBound throws
         ' and the working array keeps its previous value.
         jj = Project3D.UserMat.GetUpperBound(0)
         ReDim Muser(jj)
         ReDim MUindex(jj)
         For j = 0 To jj
            Copy_Material(Project3D.UserMat(j), Muser(j))
            MUindex(j) = j
         Next
      Catch ex As Exception

      End Try
      'Add Timber
      Try
         jj = Project3D.Timber.GetUpperBound(0)
         ReDim Mwood(jj)
         ReDim MWindex(jj)
         For j = 0 To jj
            Copy_Material(Project3D.Timber(j), Mwood(j))
            MWindex(j) = j
         Next

      Catch ex As Exception

      End Try

      'Update Data Grids
      Call Update_DGRS(Mconc, Msteel, Mrebar)

      ''Update Lists
      Call Update_LST_Mat(LST_CONC, Mconc)
      ' The lists must be filled before the SelectedIndex assignments below, because an index
      ' beyond a list's item count throws.
      Call Update_LST_Mat(LST_STL, Msteel)
      Call Update_LST_Mat(LST_REB, Mrebar)
      Call Update_LST_Mat(LST_User, Muser)
      Call Update_LST_Mat(LST_WOOD, Mwood)
      'Update Units
      Call UpdateMyUnits(MOD_3D_Project.GeneralInfo)


      ' An out-of-range SelectedIndex throws, skipping the rest of that Case, including tab
      ' removal. For example, nPage1 = 0 and nMat = 5 with four steel entries fails at LST_STL,
      ' leaving the later lists and the tabs unchanged.
      Try
         TabCon.SelectedIndex = 0
         'Page Selection
         Select Case nPage1
            Case 0
               LST_CONC.SelectedIndex = 0
               LST_STL.SelectedIndex = nMat
               LST_REB.SelectedIndex = 0
               LST_User.SelectedIndex = 0
               LST_WOOD.SelectedIndex = 0
               ' With OptRemoveTabs, each case removes the tabs of certain other kinds. Tab_User
               ' is removed after the Select for every page.
               If OptRemoveTabs Then
                  TabCon.TabPages.Remove(Tab_Concrete)
                  TabCon.TabPages.Remove(Tab_Rebar)
               End If
            Case 1
               LST_CONC.SelectedIndex = nMat
               LST_STL.SelectedIndex = 0
               LST_REB.SelectedIndex = 0
               LST_User.SelectedIndex = 0
               LST_WOOD.SelectedIndex = 0

               If OptRemoveTabs Then
                  TabCon.TabPages.Remove(Tab_Steel)
                  TabCon.TabPages.Remove(Tab_Rebar)
                  TabCon.TabPages.Remove(TabPage1)
               End If
            Case 2
               LST_CONC.SelectedIndex = 0
               LST_STL.SelectedIndex = 0
               LST_REB.SelectedIndex = nMat
               LST_User.SelectedIndex = 0
               LST_WOOD.SelectedIndex = 0

               If OptRemoveTabs Then
                  TabCon.TabPages.Remove(Tab_Concrete)
                  TabCon.TabPages.Remove(Tab_Steel)
                  TabCon.TabPages.Remove(TabPage1)
               End If
            ' Case 3 removes no tabs itself; only the Tab_User removal below applies.
            Case 3
               LST_CONC.SelectedIndex = 0
               LST_STL.SelectedIndex = 0
               LST_REB.SelectedIndex = 0
               LST_User.SelectedIndex = nMat
               LST_WOOD.SelectedIndex = 0

            Case 4
               LST_CONC.SelectedIndex = 0
               LST_STL.SelectedIndex = 0
               LST_REB.SelectedIndex = 0
               LST_User.SelectedIndex = 0
               LST_WOOD.SelectedIndex = nMat

               If OptRemoveTabs Then
                  TabCon.TabPages.Remove(Tab_Concrete)
                  TabCon.TabPages.Remove(Tab_Steel)
                  TabCon.TabPages.Remove(Tab_Rebar)
               End If
         End Select
      Catch ex As Exception

      End Try

      If OptRemoveTabs Then
         TabCon.TabPages.Remove(Tab_User)
      End If
      CBX_ConcStandard.SelectedIndex = 0
      CBX_RebarStandard.SelectedIndex = 0

      'Should the table be always visible
      If List_ModeB = False Then
         BTNNew.Visible = False
         BTNDelete.Visible = False
      End If
      'Force RowPostSave
      BTNNew.Enabled = False
      BTNDelete.Enabled = False

      '___________________________________________________________________
      'Show
      Call ShowDialog()

      ' ShowDialog returns once BTNOk or BTNCancel hides the form. Only the OK handler sets
      ' GetVals, so Cancel leaves Project3D and the design sections untouched.
      If GetVals Then
         Call GetMatVals()

         ' Design sections are reset only after the new material values have been written into
         ' Project3D.
         Call MOD_DesignSection.ResetALLDesignSections(MOD_3D_Project.DesignSections)

      End If

      '___________________________________________________________________
      'Dispose

      Try
         ' The form disposes itself here, so the caller receives no live form after construction.
         Me.Dispose()
      Catch ex As Exception

      End Try
   End Sub

   ''' <summary>
   ''' Rebuilds the steel, concrete and rebar grids from the given arrays, in that order.
   ''' </summary>
   Private Sub Update_DGRS(ByRef MC() As MOD_Materials.StructuralMaterial, ByRef MS() As MOD_Materials.StructuralMaterial, ByRef MR() As MOD_Materials.StructuralMaterial)
      Call Update_DGR_Steel(MS)
      Call Update_DGR_Conc(MC)
      Call Update_DGR_RebarSteel(MR)


   End Sub
   ''' <summary>
   ''' Row j shows Name, Ft(0), E and g for M(j), with a zero-based header. An exception stops
   ''' filling at that row and leaves the earlier rows in place.
   ''' </summary>
   Private Sub Update_DGR_Steel(ByRef M() As MOD_Materials.StructuralMaterial)
      Dim J As Integer
      Try
         DGR_Steel.Rows.Clear()
      Catch ex As Exception

      End Try

      Try
         For j = 0 To M.GetUpperBound(0)
            DGR_Steel.Rows.Add()
            DGR_Steel.Rows(j).HeaderCell.Value = j.ToString
            DGR_Steel.Item(0, j).Value = M(j).Name
            DGR_Steel.Item(1, j).Value = M(j).Ft(0)
            DGR_Steel.Item(2, j).Value = M(j).E
            DGR_Steel.Item(3, j).Value = M(j).g
         Next
      Catch ex As Exception

      End Try

   End Sub

   ''' <summary>
   ''' The concrete columns place g before E, the reverse of the steel grid, and add FcTP as a fifth
   ''' column.
   ''' </summary>
   Private Sub Update_DGR_Conc(ByRef M() As MOD_Materials.StructuralMaterial)
      Dim J As Integer
      Try
         DGR_Conc.Rows.Clear()
      Catch ex As Exception

      End Try
      Try


         For j = 0 To M.GetUpperBound(0)
            DGR_Conc.Rows.Add()
            DGR_Conc.Rows(j).HeaderCell.Value = j.ToString
            DGR_Conc.Item(0, j).Value = M(j).Name
            DGR_Conc.Item(1, j).Value = M(j).Fc
            DGR_Conc.Item(2, j).Value = M(j).g
            DGR_Conc.Item(3, j).Value = M(j).E
            DGR_Conc.Item(4, j).Value = M(j).FcTP
         Next
      Catch ex As Exception

      End Try
   End Sub

   Private Sub Update_DGR_RebarSteel(ByRef M() As MOD_Materials.StructuralMaterial)
      Dim J As Integer

      Try


         For j = 0 To M.GetUpperBound(0)
         Next
      Catch ex As Exception

      End Try
   End Sub

   ''' <summary>
   ''' Fills the thickness table of one steel material, one row per Ft entry, numbered from 1. TH,
   ''' Fut and Fta are read at the same index, so a shorter array ends the fill through the Catch.
   ''' An Fta of zero or less is shown as N/A.
   ''' </summary>
   Private Sub Update_DGR_SteelM(ByRef M As MOD_Materials.StructuralMaterial)
      Dim J As Integer
      Try
         DGR_SteelM.Rows.Clear()
      Catch ex As Exception

      End Try
      Try


         For j = 0 To M.Ft.GetUpperBound(0)
            DGR_SteelM.Rows.Add()
            DGR_SteelM.Rows(j).HeaderCell.Value = (j + 1).ToString
            DGR_SteelM.Item(0, j).Value = M.TH(j)
            DGR_SteelM.Item(1, j).Value = M.Ft(j)
            DGR_SteelM.Item(2, j).Value = M.Fut(j)
            If M.Fta(j) > 0 Then
               DGR_SteelM.Item(3, j).Value = M.Fta(j)
            Else
               DGR_SteelM.Item(3, j).Value = "N/A"
            End If
         Next
      Catch ex As Exception

      End Try
   End Sub
   ''' <summary>
   ''' Hide, rather than Close, returns ShowDialog to the constructor while the form is still usable
   ''' for GetMatVals.
   ''' </summary>
   Private Sub BTNOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNOk.Click
      GetVals = True
      Call Me.Hide()
   End Sub

   Private Sub BTNCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNCancel.Click
      Call Me.Hide()
   End Sub

   ''' <summary>
   ''' ReDim Preserve resizes each project array to the working count, truncating or extending it,
   ''' and then copies entry by entry. For example, 3 project steels with one deleted gives Msteel
   ''' an upper bound of 1, so Project3D.Steel shrinks to 2. Separate Try blocks keep a failure in
   ''' one kind from skipping the others.
   ''' </summary>
   Private Sub GetMatVals()
      Dim j, ii As Integer
      '----------------------------------------------------------------------------
      'Global Materials
      '-----------------------------------------------------------------------------

      Try
         ii = Msteel.GetUpperBound(0)
         ReDim Preserve Project3D.Steel(ii)
         For j = 0 To ii
            Copy_Material(Msteel(j), Project3D.Steel(j))
         Next
      Catch ex As Exception

      End Try

      Try
         ii = Mconc.GetUpperBound(0)
         ReDim Preserve Project3D.Concrete(ii)
         For j = 0 To ii
            Copy_Material(Mconc(j), Project3D.Concrete(j))
         Next
      Catch ex As Exception

      End Try


      Try
         ii = Mrebar.GetUpperBound(0)
         ReDim Preserve Project3D.RebarSteel(ii)
         For j = 0 To ii
            Copy_Material(Mrebar(j), Project3D.RebarSteel(j))
         Next
      Catch ex As Exception

      End Try

      Try
         ii = Muser.GetUpperBound(0)
         ReDim Preserve Project3D.UserMat(ii)
         For j = 0 To ii
            Copy_Material(Muser(j), Project3D.UserMat(j))
         Next
      Catch ex As Exception

      End Try

      Try
         ii = Mwood.GetUpperBound(0)
         ReDim Preserve Project3D.Timber(ii)
         For j = 0 To ii
            Copy_Material(Mwood(j), Project3D.Timber(j))
         Next
      Catch ex As Exception

      End Try

      Try
         ' MGFRP is copied through CopyList; it is not filled anywhere in this file.
         MOD_GFRP_Material.GFRP_Material.CopyList(MGFRP, Project3D.GFRP_Materials)
      Catch ex As Exception

      End Try

   End Sub

   ''' <summary>
   ''' A user-added grid row appends a copy of the last steel entry. Its MSindex of -1 marks it as
   ''' absent from the project.
   ''' </summary>
   Private Sub DGR_Steel_AddRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DGR_Steel.UserAddedRow
      Dim ii As Integer

      ii = Msteel.GetUpperBound(0)
      ReDim Preserve Msteel(ii + 1)
      ReDim Preserve MSindex(ii + 1)
      Copy_Material(Msteel(ii), Msteel(ii + 1))
      MSindex(ii + 1) = -1
      Try
         ' & binds looser than +, so with a previous upper bound of 2 the new entry at index 3 is
         ' named "Steel 3".
         Msteel(ii + 1).Name = "Steel " & ii + 1
         Call Update_DGR_SteelRow(Msteel(ii + 1), ii + 1)
      Catch ex As Exception

      End Try

   End Sub

   ''' <summary>
   ''' Writes one steel row with the same columns and header as Update_DGR_Steel.
   ''' </summary>
   Private Sub Update_DGR_SteelRow(ByRef M As MOD_Materials.StructuralMaterial, ByVal i As Integer)
      Try
         DGR_Steel.Rows(i).HeaderCell.Value = i.ToString
         DGR_Steel.Item(0, i).Value = M.Name
         DGR_Steel.Item(1, i).Value = M.Ft(0)
         DGR_Steel.Item(2, i).Value = M.E
         DGR_Steel.Item(3, i).Value = M.g
      Catch ex As Exception

      End Try
   End Sub

   ''' <summary>
   ''' Column 0 turns a blank name into a single space. The numeric columns reject negatives by
   ''' setting e.Cancel, which keeps focus in the cell, while zero passes. Throwing lands in the
   ''' empty Catch, so e.Cancel is all that takes effect. Text that CDbl cannot parse throws before
   ''' e.Cancel is set.
   ''' </summary>
   Private Sub DGR_Steel_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DGR_Steel.CellValidating
      Dim j, i As Integer
      Dim CellVal As String
      Dim TestVal As Double = 0

      Try
         j = e.ColumnIndex
         i = e.RowIndex
         CellVal = e.FormattedValue.ToString

         Select Case j
            Case 0
               If CellVal = "" Then CellVal = " "
               DGR_Steel.Item(j, i).Value = CellVal
            Case 1
               If CDbl(CellVal) < TestVal Then
                  e.Cancel = True
                  Throw New System.Exception
               End If
            Case 2
               If CDbl(CellVal) < TestVal Then
                  e.Cancel = True
                  Throw New System.Exception
               End If
            Case 3

               If CDbl(CellVal) < TestVal Then
                  e.Cancel = True
                  Throw New System.Exception
               End If
         End Select
      Catch ex As Exception

      End Try
   End Sub

   ''' <summary>
   ''' Writes the validated cell into Msteel at the same row index, which relies on the row/array
   ''' alignment kept by the add and delete handlers. sender is indexed late-bound as the grid.
   ''' </summary>
   Private Sub DGR_Steel_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGR_Steel.CellValidated
      Dim j, i As Integer
      Dim CellVal As String

      Try
         j = e.ColumnIndex
         i = e.RowIndex

         CellVal = sender(j, i).Value.ToString

         Select Case j
            Case 0
               Msteel(i).Name = CellVal
            Case 1
               Msteel(i).Ft(0) = CDbl(CellVal)
            Case 2
               Msteel(i).E = CDbl(CellVal)
            Case 3
               Msteel(i).g = CDbl(CellVal)
         End Select
      Catch ex As Exception

      End Try
   End Sub

   ''' <summary>
   ''' j = Rows.Count - 1, so a deletion is cancelled when the grid counts one row or fewer.
   ''' Otherwise the same index is removed from both Msteel and MSindex to keep them aligned with
   ''' the rows.
   ''' </summary>
   Private Sub DGR_Steel_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DGR_Steel.UserDeletingRow
      Dim j As Integer
      Try
         j = sender.Rows.Count - 1
         If j <= 0 Then
            e.Cancel = True
         Else
            j = e.Row.Index
            Call Delete_Material(Msteel, j)
            Call Array_RemoveItem(MSindex, j)
         End If

      Catch ex As Exception

      End Try
   End Sub

   ''' <summary>
   ''' Adds a thickness entry to the steel material selected in LST_STL. It does nothing while
   ''' GridsAreUpdatingB is set.
   ''' </summary>
   Private Sub DGR_SteelM_AddRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DGR_SteelM.UserAddedRow
      Dim ii, ns As Integer
      If GridsAreUpdatingB Then
         Exit Sub
      End If
      ns = LST_STL.SelectedIndex
      ii = Msteel(ns).TH.GetUpperBound(0)
      ' At most nine entries are kept (upper bound 8). When the limit is reached and the grid
      ' counts ten or more rows, the last row is removed. For example, Count = 10 gives ii = 9 and
      ' removes row 9.
      If ii >= 8 Then
         ii = DGR_SteelM.Rows.Count - 1
         If ii <= 8 Then

         Else
            DGR_SteelM.Rows.RemoveAt(ii)
         End If

      Else
         ' All four arrays grow together, and the new entry copies the previous one. For example,
         ' a TH upper bound of 2 gives ii = 3, and entry 3 repeats entry 2.
         ii += 1
         ReDim Preserve Msteel(ns).TH(ii)
         ReDim Preserve Msteel(ns).Ft(ii)
         ReDim Preserve Msteel(ns).Fta(ii)
         ReDim Preserve Msteel(ns).Fut(ii)

         If ii > 0 Then
            Msteel(ns).TH(ii) = Msteel(ns).TH(ii - 1)
            Msteel(ns).Ft(ii) = Msteel(ns).Ft(ii - 1)
            Msteel(ns).Fta(ii) = Msteel(ns).Fta(ii - 1)
            Msteel(ns).Fut(ii) = Msteel(ns).Fut(ii - 1)

         End If
         Try
            Call Update_DGR_SteelMRow(Msteel(ns), ii)
         Catch ex As Exception

         End Try
      End If

   End Sub

   Private Sub Update_DGR_SteelMRow(ByRef M As MOD_Materials.StructuralMaterial, ByVal i As Integer)
      Try
         DGR_SteelM.Rows(i).HeaderCell.Value = (i + 1).ToString
         DGR_SteelM.Item(0, i).Value = M.TH(i)
         DGR_SteelM.Item(1, i).Value = M.Ft(i)
         DGR_SteelM.Item(2, i).Value = M.Fut(i)
         If M.Fta(i) <= 0 Then
            DGR_SteelM.Item(3, i).Value = "N/A"
         Else
            DGR_SteelM.Item(3, i).Value = M.Fta(i)
         End If

      Catch ex As Exception

      End Try
   End Sub

   ''' <summary>
   ''' Validates the thickness-table cells against the selected steel material and does nothing
   ''' while GridsAreUpdatingB is set.
   ''' </summary>
   Private Sub DGR_SteelM_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DGR_SteelM.CellValidating
      Dim j, i, n As Integer
      Dim CellVal As String
      Dim TestVal, TestVal1 As Double
      TestVal = 0
      If GridsAreUpdatingB Then
         Exit Sub
      End If
      Dim ns = LST_STL.SelectedIndex

      Try

         j = e.ColumnIndex
         i = e.RowIndex

         CellVal = e.FormattedValue.ToString
         Select Case j
            Case 0

               ' Unparseable text in columns 0 to 2 restores the cell from the array and exits
               ' without cancelling. Negative numbers are cancelled.
               Try
                  TestVal1 = CDbl(CellVal)

               Catch ex As Exception
                  DGR_SteelM.Item(j, i).Value = Msteel(ns).TH(i)
                  Exit Sub
               End Try
               If TestVal1 < TestVal Then
                  If TestVal1 < TestVal Then
                     e.Cancel = True
                     Throw New System.Exception
                  End If
               End If
               ' Only column 0 writes the typed text straight back into the cell during
               ' validation.
               DGR_SteelM.Item(j, i).Value = CellVal
            Case 1
               Try
                  TestVal1 = CDbl(CellVal)
               Catch ex As Exception
                  DGR_SteelM.Item(j, i).Value = Msteel(ns).Ft(i)
                  Exit Sub
               End Try
               If TestVal1 < TestVal Then
                  e.Cancel = True
                  Throw New System.Exception
               End If


            Case 2
               Try
                  TestVal1 = CDbl(CellVal)
               Catch ex As Exception
                  DGR_SteelM.Item(j, i).Value = Msteel(ns).Fut(i)
                  Exit Sub
               End Try
               If TestVal1 < TestVal Then
                  e.Cancel = True
                  Throw New System.Exception
               End If


            Case 3
               ' Unparseable text in column 3 becomes N/A, with Fta stored as -1, the value the
               ' table shows as N/A.
               Try
                  TestVal1 = CDbl(CellVal)
               Catch ex As Exception
                  CellVal = "N/A"
                  DGR_SteelM.Item(j, i).Value = CellVal
                  Msteel(ns).Fta(i) = -1
                  Exit Sub
               End Try
               ' Unlike the other columns, column 3 also rejects zero, because the test here is
               ' <=.
               If TestVal1 <= TestVal Then
                  e.Cancel = True
                  Throw New System.Exception
               End If


         End Select
      Catch ex As Exception

      End Try
   End Sub

End Class
