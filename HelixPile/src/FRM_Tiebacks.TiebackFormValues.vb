' Edits a working list of tiebacks held in MyTB1 and listed by name in LST_Tiebacks, whose
' selected index picks the entry each handler writes to. Changes to controls and materials go
' straight into the selected entry. Bar, strand diameter, steel grade and rebar material changes
' also recompute the strand area and two axial capacities: Fmax uses the steel code's Rtb factor
' and Fall uses the tieback's own AllSTR factor. GetTBform reads the whole form back into one
' tieback, and GetTiebackValues copies the finished list into Project3D and clamps support indexes
' to the new list size. OK and Cancel only set GetValues and hide the form; OK over calculated
' results first asks the user to confirm that the current section and stage lose their calculated
' state.
Partial Public Class FRM_Tiebacks
    Inherits Form
    ''' <summary>
    ''' Copies the form into the passed tieback through ByRef. Each numeric box goes through CDbl,
    ''' so blank or non-numeric text raises an exception partway through, after the earlier fields
    ''' have already been written.
    ''' </summary>
    Private Sub GetTBform(ByRef MyT As Tieback)
        MyT.Name = TXT_Name.Text
        Dim BarName As String
        ' An empty bar name is stored as a single space, the same way
        ' CBX_Rtop_SelectedIndexChanged stores it.
        If CBX_Rtop.Text = "" Then
            BarName = " "
        Else
            BarName = CBX_Rtop.Text
        End If
        MyT.BarName = BarName
        MyT.Afix = CDbl(TXT_Afix.Text)
        MyT.Efix = CDbl(TXT_Efix.Text)
        MyT.Dfix = CDbl(TXT_Dfix.Text)
        MyT.Fc = CDbl(TXT_Fc.Text)
        MyT.IsPressured = CHK_Pressure.Checked
        MyT.Pressure = CDbl(TXT_Pressure.Text)
        MyT.Afree = CDbl(TXT_Afree.Text)
        MyT.Nstrands = CDbl(TXT_Nstrands.Text)
        MyT.Dstrand = CDbl(CBX_Dstrand.Text)
        MyT.Efree = CDbl(TXT_Efree.Text)

        ' Capacities are taken as the boxes show them, not recomputed, so they hold the last
        ' recomputed or typed values.
        MyT.Fmax = CDbl(TXT_Fmax.Text)
        MyT.Fall = CDbl(TXT_Fall.Text)

        MyT.FixColor = BTN_FixColor.BackColor
        MyT.StrandColor = BTN_FreeColor.BackColor

        MyT.AllSTR = CDbl(TXT_Allfactor.Text)
        MyT.FSgeo = CDbl(TXT_FSgeotech.Text)
        MyT.FallGEO = CDbl(TXT_FallGeo.Text)
        MyT.FmaxGEO = CDbl(TXT_FmaxGeo.Text)
        If CHK_UserGeoCap.Checked Then
            MyT.UserGeoCap = True
        Else
            MyT.UserGeoCap = False
        End If
        Dim useCden As Boolean = CHK_Cdens.Checked
        MyT.Cmult = CDbl(TXT_Cdens.Text)
        MyT.aC1 = CDbl(TXT_Ca1.Text)
        MyT.aC2 = CDbl(TXT_Ca2.Text)
        MyT.Clim1 = CDbl(TXT_Clim1.Text)
        MyT.Clim2 = CDbl(TXT_Clim2.Text)
        If CHK_FRdens.Checked Then MyT.UseDFR_mult = True Else MyT.UseDFR_mult = False

        MyT.DFRmult = CDbl(TXT_DFR_dens.Text)
        Dim useAdh As Boolean = CHK_UseAdhesion.Checked

        MyT.UseWire = CHK_UseWire.Checked
        ' Materials are kept as list positions, so they follow the order of the lists filled by
        ' UpdateMaterials1.
        MyT.ConcMatIndex = CBX_ConcMat.SelectedIndex
        MyT.RebarMatIndex = CBX_RebarMat.SelectedIndex
        MyT.Ixx = CDbl(TXT_Ixx.Text)
        MyT.Sxx = CDbl(TXT_Sxx.Text)
        MyT.Zxx = CDbl(TXT_Zxx.Text)
        ' Type keeps its previous value when none of the three buttons is checked.
        If RB_Type_0.Checked Then MyT.Type = 0
        If RB_Type_1.Checked Then MyT.Type = 1
        If RB_Type_2.Checked Then MyT.Type = 2

    End Sub


    ''' <summary>
    ''' Takes the newly selected yield strength from the sender's text, stores it as Fy and
    ''' recomputes both capacities. Both a grade and a tieback must be selected, otherwise nothing
    ''' changes.
    ''' </summary>
    Private Sub TXT_fy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_fy.SelectedIndexChanged
        Dim MatIndex As Integer = TXT_fy.SelectedIndex
        Dim iTB As Integer = LST_Tiebacks.SelectedIndex
        If MatIndex < 0 Then Exit Sub
        If iTB < 0 Then Exit Sub

        Dim nText As String = sender.text
        ' A failure here is swallowed, such as text that CDbl cannot parse or an out-of-range
        ' section or code index, so the boxes keep their previous capacities.
        Try
            Dim tfy As Double = CDbl(sender.text)
            MyTB1(iTB).Fy = tfy
            ' Fmax uses the Rtb factor of the ultimate steel code of the current design section.
            ' Fall calls the same TiebackFmax with the tieback's AllSTR factor instead. Both are
            ' rounded to two decimals.
            MyTB1(iTB).Fmax = Math.Round(MyTB1(iTB).TiebackFmax(MOD_3D_Project.GeneralInfo, SteelCodes(MOD_3D_Project.DesignSections(nDesignSection).MySupportSteelCodeULT).Rtb), 2)
            MyTB1(iTB).Fall = Math.Round(MyTB1(iTB).TiebackFmax(MOD_3D_Project.GeneralInfo, MyTB1(iTB).AllSTR), 2)
            TXT_Fmax.Text = MyTB1(iTB).Fmax

            TXT_Fall.Text = MyTB1(iTB).Fall

        Catch ex As Exception

        End Try

    End Sub

    Private Sub BTNOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        'controllo se è calcolato, in caso chiedere conferma
        If IsCalculated Then
            Dim Msg As String
            Dim Resp As Integer
            ' LangNumber 1 selects the Italian wording; any other value uses English.
            If LangNumber = 1 Then
                Msg = "Questa azione cancellerà i risultati dell' analisi precedente." & vbCrLf
                Msg = Msg & "Si desidera procedere?"
                Beep()
                Resp = MsgBox(Msg, MsgBoxStyle.OkCancel, MyProgName & " Avviso")

            Else
                Msg = "This action will reset project results." & vbCrLf
                Msg = Msg & "Do you want to proceed?"
                Beep()
                Resp = MsgBox(Msg, MsgBoxStyle.OkCancel, MyProgName & " WARNING")

            End If
            ' Only an Ok reply marks the current section and its current stage as uncalculated. On
            ' Cancel, GetValues is not assigned, and the form hides in both cases.
            If Resp = MsgBoxResult.Ok Then
                GetValues = True
                DesignSections(nSectionCur).IsCalculated = False
                DesignSections(nSectionCur).Stages(DesignSections(nSectionCur).StageCur).IsCalculated = False
            End If
        Else
            GetValues = True
        End If
        ' Hiding instead of closing keeps the form instance and its working list alive.
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNCancel.Click
        ' Clears GetValues so a cancel can be told apart from OK.
        GetValues = False
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Publishes the working list into Project3D.Tiebacks, resized to the same upper bound so
    ''' entries beyond it are dropped.
    ''' </summary>
    Private Sub GetTiebackValues()
        'copy tieback array to 3D project
        Dim MxT As Integer = MyTB1.GetUpperBound(0)
        ReDim Preserve Project3D.Tiebacks(MxT)
        For iT As Integer = 0 To MxT
            Project3D.Tiebacks(iT) = MyTB1(iT)
        Next
        'correct the index of supports pointing beyond the tieback available
        Try
            For [iS] As Integer = 0 To DesignSections().GetUpperBound(0)
                ' The inner Try skips a section whose supports cannot be read without stopping the
                ' remaining sections.
                Try
                    For i As Integer = 0 To DesignSections([iS]).PileSupports.Count - 1
                        ' Supports of type 0 refer to a tieback by index, and after deletions that
                        ' index may pass the new upper bound, so it is clamped to the last
                        ' tieback. Example: with three tiebacks MxT is 2, and a support pointing
                        ' at index 4 is moved to 2.
                        If DesignSections([iS]).PileSupports(i).MyPile.Type = 0 Then
                            DesignSections([iS]).PileSupports(i).MyPile.Index = Math.Min(DesignSections([iS]).PileSupports(i).MyPile.Index, MxT)
                        End If
                    Next i

                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Recomputes strand area, capacities and section properties when a nominal strand diameter is
    ''' chosen.
    ''' </summary>
    Private Sub CBX_Dstrand_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_Dstrand.SelectedIndexChanged
        Dim iTB As Integer = LST_Tiebacks.SelectedIndex
        Dim ID As Integer = CBX_Dstrand.SelectedIndex
        If iTB < 0 OrElse ID < 0 Then Exit Sub
        MyTB1(iTB).Dstrand = CDbl(CBX_Dstrand.Text)
        ' The internal diameter must stay below the outer one, or the area would be zero or
        ' negative, so it is reset to zero.
        If MyTB1(iTB).Dinternal >= MyTB1(iTB).Dstrand Then
            MyTB1(iTB).Dinternal = 0.0#
            TXT_Dinternal.Text = 0
        End If
        ' The area is that of a ring, π(D² − d²)/4. Example: D 15 and d 0 give about 176.71, and
        ' with 4 strands Afree is 706.858347 after rounding to six decimals.
        MyTB1(iTB).Astrand = Math.PI * (MyTB1(iTB).Dstrand ^ 2.0# - MyTB1(iTB).Dinternal ^ 2.0#) / 4.0#
        MyTB1(iTB).Afree = Math.Round(MyTB1(iTB).Astrand * MyTB1(iTB).Nstrands, 6)
        TXT_Afree.Text = MyTB1(iTB).Afree

        Try
            MyTB1(iTB).Fmax = Math.Round(MyTB1(iTB).TiebackFmax(MOD_3D_Project.GeneralInfo, SteelCodes(MOD_3D_Project.DesignSections(nDesignSection).MySupportSteelCodeULT).Rtb), 2)
            MyTB1(iTB).Fall = Math.Round(MyTB1(iTB).TiebackFmax(MOD_3D_Project.GeneralInfo, MyTB1(iTB).AllSTR), 2)
            ' Ixx, Sxx and Zxx are recomputed from the updated strand data before they are shown.
            MyTB1(iTB).Tieback_SetSxxZxxIxx(MOD_3D_Project.GeneralInfo)
            TXT_Ixx.Text = MyTB1(iTB).Ixx
            TXT_Sxx.Text = MyTB1(iTB).Sxx
            TXT_Zxx.Text = MyTB1(iTB).Zxx
            TXT_Fmax.Text = MyTB1(iTB).Fmax
            TXT_Fall.Text = MyTB1(iTB).Fall
            ' A directly chosen diameter no longer matches a catalog bar, so the bar box shows
            ' None.
            CBX_Rtop.Text = "None"

        Catch ex As Exception

        End Try

    End Sub

    Private Sub CHK_UserGeoCap_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_UserGeoCap.CheckedChanged
        Dim iTB As Integer = LST_Tiebacks.SelectedIndex
        ' Checking the box unlocks the two boxes for the allowable and maximum geotechnical loads;
        ' clearing it locks them again.
        If CHK_UserGeoCap.Checked Then
            MyTB1(iTB).UserGeoCap = True
            TXT_FallGeo.Enabled = True
            TXT_FmaxGeo.Enabled = True
        Else
            MyTB1(iTB).UserGeoCap = False
            TXT_FallGeo.Enabled = False
            TXT_FmaxGeo.Enabled = False
        End If

    End Sub

    Private Sub CHK_FRdens_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_FRdens.CheckedChanged
        Dim iT As Integer = LST_Tiebacks.SelectedIndex
        If CHK_FRdens.Checked Then
            MyTB1(iT).UseDFR_mult = True
        Else
            MyTB1(iT).UseDFR_mult = False

        End If
        ' The multiplier box is visible only while the option is on.
        TXT_DFR_dens.Visible = CHK_FRdens.Checked

    End Sub

    Private Sub CHK_Cdens_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_Cdens.CheckedChanged
        Dim iTB As Integer = LST_Tiebacks.SelectedIndex
        Dim f As Boolean = CHK_Cdens.Checked
        ' Shows or hides the multiplier box; its value reaches Cmult through GetTBform.
        TXT_Cdens.Visible = CHK_Cdens.Checked

    End Sub

    Private Sub CHK_UseAdhesion_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_UseAdhesion.CheckedChanged
        Dim iTB As Integer = LST_Tiebacks.SelectedIndex
        Dim f As Boolean = CHK_UseAdhesion.Checked
        ' Only the visibility of the adhesion panel changes here.
        PAN_Adhesion2.Visible = CHK_UseAdhesion.Checked

    End Sub

    Private Sub CHK_Pressure_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_Pressure.CheckedChanged
        Dim iTB As Integer = LST_Tiebacks.SelectedIndex
        ' A pressured tieback enables the pressure box and disables the shear resistance group;
        ' clearing the box reverses both.
        If CHK_Pressure.Checked Then
            MyTB1(iTB).IsPressured = True
            EfgGroupBox_ShearResistance.Enabled = False
            TXT_Pressure.Enabled = True
        Else
            MyTB1(iTB).IsPressured = False
            EfgGroupBox_ShearResistance.Enabled = True
            TXT_Pressure.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Applies a catalog bar to the selected tieback: the bar area becomes the strand area, and the
    ''' diameter is that of a circle with equal area.
    ''' </summary>
    Private Sub CBX_Rtop_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_Rtop.SelectedIndexChanged
        Dim iTB As Integer = LST_Tiebacks.SelectedIndex
        Dim ID As Integer = CBX_Rtop.SelectedIndex
        Dim BarName As String = CBX_Rtop.SelectedItem
        If ID < 0 OrElse iTB < 0 Then Exit Sub
        If BarName = "" Then BarName = " "

        MyTB1(iTB).BarName = BarName
        ' Index 0 stores only the name; from index 1 on, the bar is looked up by name in Rebars.
        If ID >= 1 Then
            Dim MyBar As Rebar = RebarFrom(Rebars(), BarName)
            ' A catalog bar is treated as solid, so the internal diameter is cleared.
            MyTB1(iTB).Dinternal = 0.0#
            TXT_Dinternal.Text = 0
            'nsTRAND
            If DesignSections(nSectionCur).MyInfo.UnitSystem = 1 Then
                MyTB1(iTB).Astrand = MyBar.Ast
                ' The equivalent diameter is sqrt(4·Ast/π), so Ast 100 gives 11.283792. Afree is
                ' bar area times strand count.
                MyTB1(iTB).Dstrand = Math.Round(Math.Sqrt(4.0# * MyBar.Ast / Math.PI), 6)
                MyTB1(iTB).Afree = MyBar.Ast * MyTB1(iTB).Nstrands
            End If
            ' Unit systems 2 and above take the same values as system 1; below 1, no area is
            ' updated.
            If DesignSections(nSectionCur).MyInfo.UnitSystem >= 2 Then
                With DesignSections(nSectionCur).MyInfo
                    MyTB1(iTB).Astrand = MyBar.Ast
                    MyTB1(iTB).Dstrand = Math.Round(Math.Sqrt(4.0# * MyBar.Ast / Math.PI), 6)
                    MyTB1(iTB).Afree = MyBar.Ast * MyTB1(iTB).Nstrands
                End With

            End If

            Dim nText As String = sender.text
            Try
                ' The derived diameter and area are shown before the capacities are recomputed. An
                ' exception leaves the remaining boxes unchanged.
                CBX_Dstrand.Text = MyTB1(iTB).Dstrand
                TXT_Afree.Text = MyTB1(iTB).Afree
                MyTB1(iTB).Fmax = Math.Round(MyTB1(iTB).TiebackFmax(MOD_3D_Project.GeneralInfo, SteelCodes(MOD_3D_Project.DesignSections(nDesignSection).MySupportSteelCodeULT).Rtb), 2)
                MyTB1(iTB).Fall = Math.Round(MyTB1(iTB).TiebackFmax(MOD_3D_Project.GeneralInfo, MyTB1(iTB).AllSTR), 2)
                TXT_Fmax.Text = MyTB1(iTB).Fmax
                TXT_Fall.Text = MyTB1(iTB).Fall

            Catch ex As Exception

            End Try

        End If

    End Sub

    Private Sub CHK_UseWire_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_UseWire.CheckedChanged
        Dim iT As Integer = -1
        Try
            iT = LST_Tiebacks.SelectedIndex
            If iT < 0 Then Exit Sub
            ' The wire option is stored only when a tieback is selected.
            MyTB1(iT).UseWire = CHK_UseWire.Checked
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Appends a tieback that starts from the last entry's values and gets a sequential name, then
    ''' selects it. Example: with upper bound 2, the new entry sits at index 3 and is named Tieback
    ''' 4.
    ''' </summary>
    Private Sub BTNNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBTN_New1.Click
        Try
            Dim nTBmax As Integer = MyTB1.GetUpperBound(0)
            nTBmax += 1
            ReDim Preserve MyTB1(nTBmax)
            MyTB1(nTBmax) = MyTB1(nTBmax - 1)
            ' Because + binds tighter than &, the number is added before it is joined to the text.
            MyTB1(nTBmax).Name = "Tieback " & nTBmax + 1
            LST_Tiebacks.Items.Add(MyTB1(nTBmax).Name)
            ' Selecting the new row raises LST_Tiebacks_SelectedIndexChanged_1, which loads it
            ' into the form.
            LST_Tiebacks.SelectedIndex = nTBmax
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Refills both material lists from the project. Separate Try blocks let the rebar list fill
    ''' even if the concrete one fails.
    ''' </summary>
    Private Sub UpdateMaterials1()

        Try
            UpdateMaterialList(CBX_ConcMat, Project3D.Concrete)
        Catch ex As Exception

        End Try
        Try
            UpdateMaterialList(CBX_RebarMat, Project3D.RebarSteel)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs when the concrete list is validated as focus leaves it. Besides showing the chosen
    ''' concrete's Fc and E, it writes the material index and the four material boxes into the
    ''' selected tieback.
    ''' </summary>
    Private Sub CBX_ConcMat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_ConcMat.Validated
        Dim CmatInd As Integer = CBX_ConcMat.SelectedIndex
        If CmatInd < 0 Then Exit Sub
        Try
            'fck
            TXT_Fc.Text = Concrete(CmatInd).Fc
            TXT_Efix.Text = Math.Round(Concrete(CmatInd).E, 2)
            Dim nText As String = sender.text
            Dim iny As Integer = LST_Tiebacks.SelectedIndex
            MyTB1(iny).ConcMatIndex = CmatInd
            ' The strings are converted on assignment, so a non-numeric box throws and the rest of
            ' the copy is skipped.
            MyTB1(iny).Fy = TXT_fy.Text
            MyTB1(iny).Fc = TXT_Fc.Text
            MyTB1(iny).Efix = TXT_Efix.Text
            MyTB1(iny).Efree = TXT_Efree.Text
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Validation counterpart for rebar steel: shows Ft(0) as fy and E, stores them with the other
    ''' material boxes, then recomputes both capacities with the new fy.
    ''' </summary>
    Private Sub CBX_RebarMat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_RebarMat.Validated

        Dim CmatInd As Integer = CBX_RebarMat.SelectedIndex
        If CmatInd < 0 Then Exit Sub
        Try
            TXT_fy.Text = RebarSteel(CmatInd).Ft(0)
            TXT_Efree.Text = Math.Round(RebarSteel(CmatInd).E, 2)
            Dim nText As String = sender.text
            Dim i As Integer = LST_Tiebacks.SelectedIndex
            MyTB1(i).RebarMatIndex = CmatInd
            MyTB1(i).Fy = TXT_fy.Text
            MyTB1(i).Fc = TXT_Fc.Text
            MyTB1(i).Efix = TXT_Efix.Text
            MyTB1(i).Efree = TXT_Efree.Text

            Try
                MyTB1(i).Fmax = Math.Round(MyTB1(i).TiebackFmax(MOD_3D_Project.GeneralInfo, SteelCodes(MOD_3D_Project.DesignSections(nDesignSection).MySupportSteelCodeULT).Rtb), 2)
                MyTB1(i).Fall = Math.Round(MyTB1(i).TiebackFmax(MOD_3D_Project.GeneralInfo, MyTB1(i).AllSTR), 2)
                TXT_Fmax.Text = MyTB1(i).Fmax
                TXT_Fall.Text = MyTB1(i).Fall

            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Runs on every selection change and only previews the concrete's Fc and E; the Validated
    ''' handler is what writes them to the tieback.
    ''' </summary>
    Private Sub CBX_ConcMat_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_ConcMat.SelectedIndexChanged
        Dim CmatInd As Integer
        Try
            CmatInd = CBX_ConcMat.SelectedIndex
            If CmatInd < 0 Then Exit Sub
            'fck
            TXT_Fc.Text = Concrete(CmatInd).Fc
            TXT_Efix.Text = Math.Round(Concrete(CmatInd).E, 2)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub CBX_RebarMat_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_RebarMat.SelectedIndexChanged
        Dim CmatInd As Integer

        Try
            CmatInd = CBX_RebarMat.SelectedIndex
            If CmatInd < 0 Then Exit Sub
            ' Only previews the first Ft value as fy; storing happens in the Validated handler.
            TXT_fy.Text = RebarSteel(CmatInd).Ft(0)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the selected tieback after a Yes reply. When only one tieback remains, it cannot be
    ''' deleted.
    ''' </summary>
    Private Sub RBTN_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBTN_Delete1.Click
        Try
            Dim iTB As Integer = LST_Tiebacks.SelectedIndex
            Dim nTieMax As Integer = MyTB1.GetUpperBound(0)
            If nTieMax <= 0 Then Exit Sub
            Dim resp As MsgBoxResult = MsgBox("This action will erase this section." & vbCrLf & _
                                              "Would you like to proceed?", MsgBoxStyle.YesNo, "WARNING: DELETE SECTION?")
            If resp <> MsgBoxResult.Yes Then Exit Sub

            ' Removing the final entry needs no shifting.
            If iTB = nTieMax Then
                nTieMax -= 1
                ReDim Preserve MyTB1(nTieMax)
                LST_Tiebacks.Items.RemoveAt(iTB)
                LST_Tiebacks.SelectedIndex = nTieMax
                Exit Sub
            End If
            'shift up towards removed item
            For i As Integer = iTB To nTieMax - 1
                ' Each later entry moves down one slot over the removed one. Example: with upper
                ' bound 3 and index 1 removed, entries 2 and 3 move to 1 and 2, and the bound
                ' becomes 2.
                MyTB1(i) = MyTB1(i + 1)
            Next
            'remove last
            nTieMax -= 1
            ReDim Preserve MyTB1(nTieMax)
            LST_Tiebacks.Items.RemoveAt(iTB)
            ' The selection goes to the new last entry, not to the neighbour of the removed one,
            ' and that selection reloads the form.
            LST_Tiebacks.SelectedIndex = nTieMax
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Loads the chosen tieback into the form. With no selection the index is -1, so the array
    ''' access throws and the exception is ignored.
    ''' </summary>
    Private Sub LST_Tiebacks_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LST_Tiebacks.SelectedIndexChanged
        Try
            Dim i As Integer = LST_Tiebacks.SelectedIndex
            UpdateTBform(MyTB1(i))
        Catch ex As Exception
        End Try

    End Sub

    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub

    Private Sub FRM_Tiebacks_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

End Class
