' Edits the form's material libraries, which live in shared arrays (Msteel, Mconc, Mrebar, Muser,
' Mwood) with matching index arrays (MSindex, MCindex, MRindex, MUindex, MWindex), and in the
' Mgfrp and MGFRPindex lists. Choosing an item in a list box loads that material into its panel
' through the Update_*_Panel routines. Editor events write changes back into the entry at the
' list's SelectedIndex. Import buttons overwrite the selected entry from a database, and Add
' buttons append one. BTNNew and BTNdelete act on whichever tab TabCon shows. Every path keeps the
' material array, its index array and the list box items at the same positions, so list index i
' always refers to array element i.
Imports System.ComponentModel
Imports HelixPile.MOD_Materials
Imports HelixPile.MODprojectInfo

Partial Public Class FRM_StructuralMaterials
    Inherits Form

    ''' <summary>
    ''' Runs only when TXT_FvuWood_Validating did not cancel, so the text has already passed
    ''' ValidatePositiveNumber. The handler clears any earlier error and stores the text in Fv of
    ''' the timber entry chosen in LST_WOOD, relying on VB's late-bound string-to-number conversion.
    ''' </summary>
    Private Sub TXT_FvuWood_Validated(sender As Object, e As EventArgs) Handles TXT_W_Fvu.Validated
        Me.ErrorProvider1.SetError(CType(sender, Control), "")
        Dim ss As String = sender.text
        Dim ii As Integer = LST_WOOD.SelectedIndex
        Mwood(ii).Fv = sender.text
    End Sub
    ''' <summary>
    ''' ValidatePositiveNumber reports failure by throwing. The exception message goes to the
    ''' ErrorProvider, and setting Cancel keeps focus in the box, so the Validated handler does not
    ''' store a rejected value.
    ''' </summary>
    Private Sub TXT_FvuWood_Validating(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_W_Fvu.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch error_Renamed As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(CType(sender, Control), error_Renamed.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the rebar selected in LST_REB with the database entry named in CBX_RebarSteel. If
    ''' no standard is chosen, SelectedIndex is -1 and Math.Max turns it into 0, so the first
    ''' standard is used. A missing combo selection (SelectedItem is Nothing) or a missing list
    ''' selection (ID = -1) throws inside the first Try, and the handler shows the message and
    ''' stops.
    ''' </summary>
    Private Sub BTN_Import_RebarSteel_Click(sender As Object, e As EventArgs) Handles BTN_Import_RebarSteel.Click
        Dim S As String
        Dim teeID As Integer
        Dim ID As Integer

        Try
            S = CBX_RebarSteel.SelectedItem.ToString
            ID = LST_REB.SelectedIndex
            teeID = CBX_RebarStandard.SelectedIndex
            teeID = Math.Max(teeID, 0)
            ReinforcementMaterials_GetFromDataBase(S, teeID, Project3D.GeneralInfo, Mrebar(ID))
        Catch ex As Exception
            MsgBox(ex.ToString, , "ERROR: IMPORTING Rebar material from database")
            Exit Sub
        End Try


        ' Each step has its own Try; a failed import returns before the panel and list refresh.
        Try
            Update_REB_Panel(Mrebar(ID))
        Catch ex As Exception

        End Try


        Try
            ' Rewrites the list text at the same position so that a name brought in by the import
            ' appears in LST_REB.
            LST_REB.Items(ID) = Mrebar(ID).Name
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the rebar import, but for the concrete selected in LST_CONC,
    ''' using CBX_Conc and CBX_ConcStandard, with the standard index clamped to 0 in the same way.
    ''' </summary>
    Private Sub BTN_Import_Conc_Click(sender As Object, e As EventArgs) Handles BTN_Import_Conc.Click
        Dim S As String
        Dim teeID As Integer
        Dim ID As Integer

        Try
            S = CBX_Conc.SelectedItem.ToString
            ID = LST_CONC.SelectedIndex
            teeID = CBX_ConcStandard.SelectedIndex
            teeID = Math.Max(teeID, 0)
            ConcreteMaterials_GetFromDataBase(S, teeID, Project3D.GeneralInfo, Mconc(ID))
        Catch ex As Exception
            MsgBox(ex.ToString, , "ERROR: IMPORTING Concrete material from database")
            Exit Sub
        End Try


        Try
            Update_Conc_Panel(Mconc(ID))
        Catch ex As Exception

        End Try


        Try
            LST_CONC.Items(ID) = Mconc(ID).Name
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>The steel library (stlw\materlib.CSV) entry picked in CBX_SteelMat replaces the selected steel.</summary>
    Private Sub BTN_ImportSteel_Click(sender As Object, e As EventArgs) Handles BTN_ImportSteel.Click
        Dim S As String
        Dim ID As Integer

        Try
            S = CBX_SteelMat.SelectedItem.ToString
            ID = LST_STL.SelectedIndex
            Material_fromSteelWDatabase(S, tempDataFile, Msteel(ID), Project3D.GeneralInfo.UnitSystem)
        Catch ex As Exception
            MsgBox(ex.ToString, , "ERROR: IMPORTING Steel material from database")
            Exit Sub
        End Try

        ' The panel refresh and the list rename share one Try, so if Update_STL_Panel fails, the
        ' list text is not renamed.
        Try
            Update_STL_Panel(Msteel(ID))
            LST_STL.Items(ID) = Msteel(ID).Name
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>Adds the steel library entry picked in CBX_SteelMat as a new steel; a name the library lacks adds nothing.</summary>
    Private Sub BTN_AddSteel_Click(sender As Object, e As EventArgs) Handles BTN_AddSteel.Click
        Dim teeMatName As String = CBX_SteelMat.Text
        Dim ii As Integer
        Dim Tmat As StructuralMaterial
        ResetMat(Tmat)

        ' Nothing changes unless the lookup returns True. Msteel and MSindex grow by one slot only
        ' on success.
        If Material_fromSteelWDatabase(teeMatName, tempDataFile, Tmat, Project3D.GeneralInfo.UnitSystem) Then
            ' The new slot is one past the current upper bound. For example, with three steels at
            ' indices 0 to 2, ii is 3.
            ii = Msteel.GetUpperBound(0) + 1
            ReDim Preserve Msteel(ii)
            ' MSindex is kept the same length as Msteel, and the new slot is set to -1.
            ReDim Preserve MSindex(ii)
            MSindex(ii) = -1
            Copy_Material(Tmat, Msteel(ii))
            LST_STL.Items.Add(Msteel(ii).Name)
            ' Selecting the new item raises LST_STL_SelectedIndexChanged, which loads it into the
            ' steel panel.
            LST_STL.SelectedIndex = ii
        End If
    End Sub

    ''' <summary>
    ''' The empty Catch absorbs the IndexOutOfRangeException from Msteel(-1) when the list has no
    ''' selection. The concrete, rebar and timber list handlers below work the same way.
    ''' </summary>
    Private Sub LST_STL_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST_STL.SelectedIndexChanged
        Try
            Update_STL_Panel(Msteel(LST_STL.SelectedIndex))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LST_CONC_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST_CONC.SelectedIndexChanged
        Try
            Update_Conc_Panel(Mconc(LST_CONC.SelectedIndex))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LST_REB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST_REB.SelectedIndexChanged
        Try
            Update_REB_Panel(Mrebar(LST_REB.SelectedIndex))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Appends a concrete from the database entry whose name is typed or picked in CBX_Conc. Unlike
    ''' BTN_Import_Conc_Click, this handler passes CBX_ConcStandard.SelectedIndex to the lookup
    ''' without clamping it.
    ''' </summary>
    Private Sub BTN_Add_Conc_Click(sender As Object, e As EventArgs) Handles BTN_Add_Conc.Click
        Dim teeMatName As String
        Dim ii As Integer
        Dim iOld As Integer

        Try
            iOld = CBX_Conc.SelectedIndex
        Catch ex As Exception
            iOld = 0

        End Try
        If iOld < 0 Then iOld = 0
        Dim Tmat As StructuralMaterial
        ResetMat(Tmat)

        Dim ISOK As Boolean
        Try
            teeMatName = CBX_Conc.Text
            ISOK = ConcreteMaterials_GetFromDataBase(teeMatName, CBX_ConcStandard.SelectedIndex, Project3D.GeneralInfo, Tmat)


        Catch ex As Exception
            MsgBox(ex.ToString, , "ERROR: IMPORTING Concrete material from database")
            ISOK = False
        End Try

        Try
            ' On success, Mconc and MCindex grow together. The new name is added to LST_CONC
            ' without being selected, so the panel is filled directly from the new entry.
            If ISOK = True Then

                ii = Mconc.GetUpperBound(0)
                ii = ii + 1
                ReDim Preserve Mconc(ii)
                ReDim Preserve MCindex(ii)
                MCindex(ii) = -1
                Copy_Material(Tmat, Mconc(ii))

                LST_CONC.Items.Add(Mconc(ii).Name)
                Update_Conc_Panel(Mconc(ii))

            End If


        Catch ex As Exception

        End Try



    End Sub

    ''' <summary>
    ''' TabCon pages map to materials as 0 steel, 1 concrete, 2 rebar, 3 user, 4 timber and 5 GFRP.
    ''' For the array-backed kinds, the new entry starts as a copy of the last entry, gets a
    ''' numbered name and is selected, which refreshes that tab's panel. Copying element ii - 1
    ''' requires the array to hold at least one entry.
    ''' </summary>
    Private Sub BTNNew_Click(sender As Object, e As EventArgs) Handles BTNNew.Click
        Dim ii As Integer
        Select Case TabCon.SelectedIndex
            Case 1
                ii = Mconc.GetUpperBound(0)
                ii = ii + 1
                ReDim Preserve MCindex(ii)
                ReDim Preserve Mconc(ii)
                MCindex(ii) = -1
                Mconc(ii) = Mconc(ii - 1)
                ' The number in the name is the new index. For example, with two concretes the new
                ' one is Mconc(2), named "New conc 2".
                Mconc(ii).Name = "New conc " & ii
                LST_CONC.Items.Add(Mconc(ii).Name)
                LST_CONC.SelectedIndex = ii
            Case 2
                ii = Mrebar.GetUpperBound(0)
                ii = ii + 1
                ReDim Preserve Mrebar(ii)
                ReDim Preserve MRindex(ii)
                MRindex(ii) = -1
                Mrebar(ii) = Mrebar(ii - 1)
                Mrebar(ii).Name = "New rebar " & ii


                LST_REB.Items.Add(Mrebar(ii).Name)
                LST_REB.SelectedIndex = ii
            Case 0
                ii = Msteel.GetUpperBound(0)
                ii = ii + 1
                ReDim Preserve Msteel(ii)
                ReDim Preserve MSindex(ii)
                MSindex(ii) = -1
                Msteel(ii) = Msteel(ii - 1)
                Msteel(ii).Name = "New steel " & ii


                LST_STL.Items.Add(Msteel(ii).Name)
                LST_STL.SelectedIndex = ii

            Case 3

                ii = Muser.GetUpperBound(0)
                ii = ii + 1
                ReDim Preserve Muser(ii)
                ReDim Preserve MUindex(ii)
                MUindex(ii) = -1
                Muser(ii) = Muser(ii - 1)
                Muser(ii).Name = "New user mat" & ii


                LST_User.Items.Add(Muser(ii).Name)
                LST_User.SelectedIndex = ii
            Case 4

                ii = Mwood.GetUpperBound(0)
                ii = ii + 1
                ReDim Preserve Mwood(ii)
                ReDim Preserve MWindex(ii)
                MWindex(ii) = -1
                Mwood(ii) = Mwood(ii - 1)
                Mwood(ii).Name = "New timber mat" & ii
                LST_WOOD.Items.Add(Mwood(ii).Name)
                LST_WOOD.SelectedIndex = ii
            Case 5

                ' Count read before Add equals the index the new item will take. For example, with
                ' three GFRP materials the new one is index 3, named "GFRP-3". It starts from the
                ' ASTM D7957 defaults in the project unit system. MGFRPindex receives that index,
                ' not the -1 used for the array-backed kinds.
                ii = Mgfrp.Count
                Dim M As New GFRP_Material
                M.SetStandardASTM_D7957(GeneralInfo.UnitSystem)
                M.Name = "GFRP-" & ii
                MGFRPindex.Add(ii)
                Mgfrp.Add(M)
                LST_GFRP.Items.Add(Mgfrp(ii).Name)
                LST_GFRP.SelectedIndex = ii
        End Select
    End Sub

    ''' <summary>
    ''' Each case deletes only when more than one entry exists (upper bound above 0, or Count - 1
    ''' above 0), so every library keeps at least one material. The material, its index entry and
    ''' its list item are removed at the same position. Selecting item 0 afterwards reloads the
    ''' panel.
    ''' </summary>
    Private Sub BTNdelete_Click(sender As Object, e As EventArgs) Handles BTNDelete.Click
        Dim Ii As Integer
        Select Case TabCon.SelectedIndex
            Case 1
                Ii = LST_CONC.SelectedIndex
                If Mconc.GetUpperBound(0) > 0 Then
                    Delete_Material(Mconc, Ii)
                    Array_RemoveItem(MCindex, Ii)
                    LST_CONC.Items.RemoveAt(Ii)
                    LST_CONC.SelectedIndex = 0
                End If
            Case 2
                Ii = LST_REB.SelectedIndex
                If Mrebar.GetUpperBound(0) > 0 Then
                    Delete_Material(Mrebar, Ii)
                    Array_RemoveItem(MRindex, Ii)
                    LST_REB.Items.RemoveAt(Ii)
                    LST_REB.SelectedIndex = 0
                End If
            Case 0
                Ii = LST_STL.SelectedIndex
                If Msteel.GetUpperBound(0) > 0 Then
                    Delete_Material(Msteel, Ii)
                    Array_RemoveItem(MSindex, Ii)
                    LST_STL.Items.RemoveAt(Ii)
                    LST_STL.SelectedIndex = 0
                End If
            Case 3
                Ii = LST_User.SelectedIndex
                If Muser.GetUpperBound(0) > 0 Then
                    Delete_Material(Muser, Ii)
                    Array_RemoveItem(MUindex, Ii)
                    LST_User.Items.RemoveAt(Ii)
                    LST_User.SelectedIndex = 0
                End If
            Case 4
                Ii = LST_WOOD.SelectedIndex
                If Mwood.GetUpperBound(0) > 0 Then
                    Delete_Material(Mwood, Ii)
                    Array_RemoveItem(MWindex, Ii)
                    LST_WOOD.Items.RemoveAt(Ii)
                    LST_WOOD.SelectedIndex = 0
                End If
            Case 5
                Ii = LST_GFRP.SelectedIndex

                If Mgfrp.Count - 1 > 0 Then
                    Mgfrp.RemoveAt(Ii)
                    MGFRPindex.RemoveAt(Ii)

                    LST_GFRP.Items.RemoveAt(Ii)
                    LST_GFRP.SelectedIndex = 0
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Copies unit strings from the given project information into the form. Stress labels show
    ''' UnitFy, unit-weight labels show UnitgMat, and the steel grid headers take UnitD for
    ''' thickness and UnitE for Fy, Fu and Fall.
    ''' </summary>
    Private Sub UpdateMyUnits(ByRef MyI As MODprojectInfo.ProjectInformation)
        LAB_FC1.Text = MyI.UnitFy
        LAB_FC2.Text = MyI.UnitFy
        LAB_FC3.Text = MyI.UnitFy
        LAB_FC4.Text = MyI.UnitFy

        LAB_Fc5.Text = MyI.UnitFy
        LAB_Fc6.Text = MyI.UnitFy
        LAB_Fc7.Text = MyI.UnitFy
        LAB_FC8.Text = MyI.UnitFy

        LAB_Fc11.Text = MyI.UnitFy
        LAB_Fc12.Text = MyI.UnitFy
        LAB_Fc13.Text = MyI.UnitFy
        LAB_Fc10.Text = MyI.UnitFy
        LAB_Fc14.Text = MyI.UnitFy

        LAB_G1.Text = MyI.UnitgMat
        LAB_G2.Text = MyI.UnitgMat
        LAB_g4.Text = MyI.UnitgMat

        DGR_SteelM.Columns(0).HeaderText = "Thick " & MyI.UnitD
        DGR_SteelM.Columns(1).HeaderText = "Fy " & MyI.UnitE
        DGR_SteelM.Columns(2).HeaderText = "Fu " & MyI.UnitE
        DGR_SteelM.Columns(3).HeaderText = "Fall " & MyI.UnitE
    End Sub

    Private Sub PAN_CONC_Paint(sender As Object, e As PaintEventArgs)

    End Sub

    Private Sub LST_Wood_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST_WOOD.SelectedIndexChanged
        'Wood 
        Try
            Dim Ii As Integer
            Ii = LST_WOOD.SelectedIndex
            Update_WOOD_Panel(Mwood(Ii))
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Only the first tensile strength, Ft(0), is shown. The numeric fields become text through
    ''' implicit conversion.
    ''' </summary>
    Private Sub Update_WOOD_Panel(ByRef M As StructuralMaterial)
        TXT_W_Name.Text = M.Name
        TXT_W_Fcu.Text = M.Fc
        TXT_W_Fbu.Text = M.Fb
        TXT_W_Ftu.Text = M.Ft(0)
        TXT_W_Fvu.Text = M.Fv
        TXT_W_g.Text = M.g
        TXT_W_E.Text = M.E
    End Sub

    ''' <summary>
    ''' Reloads CBX_Conc with the materials of the chosen standard and selects the first one. If the
    ''' reloaded list is empty, setting SelectedIndex to 0 throws, and the second Try absorbs it.
    ''' </summary>
    Private Sub CBX_ConcStandard_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_ConcStandard.SelectedIndexChanged
        Try
            ConcreteMaterials_ReadDataBaseList(CBX_Conc, CBX_ConcStandard.SelectedIndex)
        Catch ex As Exception

        End Try
        Try
            CBX_Conc.SelectedIndex = 0
        Catch ex As Exception

        End Try

    End Sub

    Private Sub InitFormLocale()
        Dim f As Form = Me
        ' The form is passed to the shared localization routine of MOD_Localization.
        MOD_Localization.InitFormLocale(f)

    End Sub

    ''' <summary>
    ''' Does the same for rebar: reloads CBX_RebarSteel for the chosen standard and selects its
    ''' first entry.
    ''' </summary>
    Private Sub CBX_RebarStandard_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_RebarStandard.SelectedIndexChanged
        Try
            ReinforcementMaterials_ReadDataBaseList(CBX_RebarSteel, CBX_RebarStandard.SelectedIndex)
        Catch ex As Exception

        End Try
        Try
            CBX_RebarSteel.SelectedIndex = 0
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Uses the same steps as BTN_Add_Conc_Click, but appends to Mrebar and MRindex from the
    ''' CBX_RebarSteel entry under the standard chosen in CBX_RebarStandard.
    ''' </summary>
    Private Sub BTN_Add_RebarSteel_Click(sender As Object, e As EventArgs) Handles BTN_Add_RebarSteel.Click
        Dim teeMatName As String
        Dim ii As Integer
        Dim iOld As Integer

        Try
            iOld = CBX_RebarSteel.SelectedIndex
        Catch ex As Exception
            iOld = 0

        End Try
        If iOld < 0 Then iOld = 0
        Dim Tmat As StructuralMaterial
        ResetMat(Tmat)

        Dim ISOK As Boolean
        Try
            teeMatName = CBX_RebarSteel.Text
            ISOK = ReinforcementMaterials_GetFromDataBase(teeMatName, CBX_RebarStandard.SelectedIndex, Project3D.GeneralInfo, Tmat)


        Catch ex As Exception
            MsgBox(ex.ToString, , "ERROR: IMPORTING Concrete material from database")
            ISOK = False
        End Try

        Try
            If ISOK = True Then

                ii = Mrebar.GetUpperBound(0)
                ii = ii + 1
                ReDim Preserve Mrebar(ii)
                ReDim Preserve MRindex(ii)
                MRindex(ii) = -1
                Copy_Material(Tmat, Mrebar(ii))

                LST_REB.Items.Add(Mrebar(ii).Name)
                Update_REB_Panel(Mrebar(ii))

            End If


        Catch ex As Exception

        End Try



    End Sub

    Private Sub BTN_TIMBER_DEFAULT_Click(sender As Object, e As EventArgs) Handles BTN_TIMBER_DEFAULT.Click
        DefaultTimberMaterials(Mwood, Project3D.GeneralInfo.UnitSystem)
        ' ReDim Preserve resizes MWindex to the upper bound of the rebuilt Mwood, so the two
        ' arrays keep the same length. Any added slots hold Integer's default of 0, not the -1
        ' that the add paths assign.
        ReDim Preserve MWindex(Mwood.GetUpperBound(0))
        Update_LST_Mat(LST_WOOD, Mwood)
        LST_WOOD.SelectedIndex = 0
    End Sub

    Public Sub Form_loading(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Public Sub Form_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged

    End Sub

    Private Sub LST_GFRP_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST_GFRP.SelectedIndexChanged
        Dim ID As Integer = LST_GFRP.SelectedIndex
        ' SelectedIndex is -1 while LST_GFRP has no selection, and Mgfrp(-1) would throw.
        If ID >= 0 Then

            UpdateGRPMmat(Mgfrp(ID))


        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the material's combos: row i shows DiamCombos(i), with diameter d in
    ''' column 0 and fy in column 1. The cell and row handlers below depend on this row-to-combo
    ''' position match.
    ''' </summary>
    Private Sub UpdateGRPMmat(ByRef M As GFRP_Material)
        TXT_GFRP_Name.Text = M.Name
        TXT_GFRP_E.Text = M.E
        DGV_GFRP.Rows.Clear()
        Dim i As Integer = -1
        For Each comb As DiamStressCombo In M.DiamCombos
            DGV_GFRP.Rows.Add()
            i = i + 1
            DGV_GFRP.Item(0, i).Value = comb.d
            DGV_GFRP.Item(1, i).Value = comb.fy
        Next
    End Sub

    Private Sub TXT_GFRP_Name_Validated(sender As Object, e As EventArgs) Handles TXT_GFRP_Name.Validated
        Me.ErrorProvider1.SetError(CType(sender, Control), "")
        Dim ss As String = sender.text
        Dim ii As Integer = LST_GFRP.SelectedIndex
        ' An empty name is stored as a single space, and the same text replaces the list item so
        ' LST_GFRP matches Mgfrp.
        If ss = "" Then ss = " "
        Mgfrp(ii).Name = ss
        LST_GFRP.Items(ii) = ss
    End Sub

    Private Sub TXT_EGfrp_Validated(sender As Object, e As EventArgs) Handles TXT_GFRP_E.Validated
        Me.ErrorProvider1.SetError(CType(sender, Control), "")
        Dim ss As String = sender.text
        Dim ii As Integer = LST_GFRP.SelectedIndex
        ' Reached only after TXT_GFRP_E_Validating accepts the text as a positive number. The
        ' value converts implicitly into E of the selected GFRP material.
        Mgfrp(ii).E = sender.Text
    End Sub

    Private Sub TXT_GFRP_E_Validating(sender As Object, e As CancelEventArgs) Handles TXT_GFRP_E.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch error_Renamed As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(CType(sender, Control), error_Renamed.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Keeps DiamCombos the same length as the grid when the user adds a row. The new combo copies
    ''' the last one, with its diameter raised by 10%; for example, a last d of 12 gives 13.2. The
    ''' code needs at least one existing combo, because idxLast - 1 must be a valid index.
    ''' </summary>
    Private Sub DGV_GFRP_AddRow(sender As Object, e As DataGridViewRowEventArgs) Handles DGV_GFRP.UserAddedRow
        Dim ID = LST_GFRP.SelectedIndex
        Dim idxLast As Integer = Mgfrp(ID).DiamCombos.Count
        Dim S As New DiamStressCombo
        Mgfrp(ID).DiamCombos(idxLast - 1).CopyTo(S)
        S.d = Mgfrp(ID).DiamCombos(idxLast - 1).d * (1 + 0.1)
        Mgfrp(ID).DiamCombos.Add(S)

    End Sub
    ''' <summary>
    ''' Writes one combo into grid row i and labels the row header with its index. The empty Catch
    ''' absorbs a row index that does not exist.
    ''' </summary>
    Private Sub Update_GFRP_Row(ByRef M As DiamStressCombo, ByVal i As Integer)
        Try
            DGV_GFRP.Rows(i).HeaderCell.Value = i.ToString
            DGV_GFRP.Item(0, i).Value = M.d
            DGV_GFRP.Item(1, i).Value = M.fy

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' In column 0, empty text is written back as a single space. In column 1, a value below dmin
    ''' (0) sets Cancel, which keeps the user in the cell. The Throw that follows just jumps to the
    ''' empty Catch.
    ''' </summary>
    Private Sub DGV_GFRP_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles DGV_GFRP.CellValidating
        Dim ColumnIndex As Integer
        Dim RowIndex As Integer
        Dim Cvalue As String
        Dim dmin As Double = 0

        Try
            ColumnIndex = e.ColumnIndex
            RowIndex = e.RowIndex
            Cvalue = e.FormattedValue.ToString
            Select Case ColumnIndex
                Case 0
                    If Cvalue = "" Then Cvalue = " "
                    DGV_GFRP.Item(ColumnIndex, RowIndex).Value = Cvalue

                Case 1
                    If CDbl(Cvalue) < dmin Then
                        e.Cancel = True
                        Throw New Exception
                    End If
            End Select
            RowIndex = RowIndex
        Catch ex As Exception

        End Try

    End Sub

    Private Sub DGV_GFRP_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_GFRP.CellValidated
        Dim ColumnIndex As Integer
        Dim RowIndex As Integer
        Dim Cvalue As String

        Dim ID As Integer = LST_GFRP.SelectedIndex
        Try
            ColumnIndex = e.ColumnIndex
            RowIndex = e.RowIndex
            ' The late-bound sender(column, row) reads the committed cell value from the grid. Its
            ' row index selects the matching combo, by the row order that UpdateGRPMmat builds.
            Cvalue = sender(ColumnIndex, RowIndex).Value.ToString
            Select Case ColumnIndex

                Case 0
                    ' A blank or non-numeric diameter makes CDbl throw, the Catch absorbs it, and
                    ' the combo keeps its previous d.
                    Mgfrp(ID).DiamCombos(RowIndex).d = CDbl(Cvalue)

                Case 1
                    Mgfrp(ID).DiamCombos(RowIndex).fy = CDbl(Cvalue)
            End Select
            RowIndex = RowIndex
        Catch ex As Exception

        End Try

    End Sub
    Private Sub DGV_GFRP_UserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles DGV_GFRP.UserDeletingRow
        Dim ID As Integer = LST_GFRP.SelectedIndex
        Dim Rcount As Integer
        Try
            ' Rcount first holds the last valid index. For example, one combo gives 0, which
            ' cancels the delete. Rcount is then reused to hold the row being removed.
            Rcount = (Mgfrp(ID).DiamCombos.Count - 1)

            ' The delete is cancelled when only one combo remains. Otherwise the combo at the
            ' deleted row's index is removed, so the grid rows and DiamCombos stay aligned by
            ' position.
            If Rcount <= 0 Then
                e.Cancel = True
            Else
                Rcount = e.Row.Index
                Mgfrp(ID).DiamCombos.RemoveAt(Rcount)


            End If
        Catch ex As Exception

        End Try

    End Sub


End Class
