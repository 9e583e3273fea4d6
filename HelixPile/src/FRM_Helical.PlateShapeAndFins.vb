' Event handlers for the helical pile form that manage saved helical plate configurations, plate
' shape, an external reinforced-concrete section and fin settings. Each handler that edits a pile
' takes LST_Tiebacks.SelectedIndex as the index into Htemp and writes straight to that entry.
' CBX_Configs and CBX_FINS both hold a placeholder at index 0, so combo index n stands for list
' entry n-1.
Imports HelixPile.MOD_3D_Project

Partial Public Class FRM_Helical
    Inherits System.Windows.Forms.Form

    Private Sub TXT_Dp_TextChanged(sender As Object, e As EventArgs) Handles TXT_Dp.TextChanged

    End Sub

    Private Sub BTN_SelectConfig_Click(sender As Object, e As EventArgs) Handles BTN_SelectConfig.Click
        ' Index 0 is the placeholder, so only a real configuration is copied onto the pile; its
        ' plates then reach the grid through UpdateDGV.
        If Me.CBX_Configs.SelectedIndex > 0 Then
            Dim HIDin As Integer = Me.LST_Tiebacks.SelectedIndex
            Dim CONFIGin As Integer = Me.CBX_Configs.SelectedIndex - 1
            Me.Htemp(HIDin).HelicalPlateConfigs(CONFIGin).PassConfigurationToPile(Me.Htemp(HIDin))
            Call UpdateDGV(Me.Htemp(HIDin))
            Me.CHK_UseDifferentPlates.Checked = True
        Else
            'None
        End If
    End Sub
    ''' <summary>
    ''' Builds a configuration from the pile's current plates and overwrites the selected one.
    ''' Example: combo index 3 overwrites entry 2 and index 3 is selected again afterwards.
    ''' </summary>
    Private Sub BTN_SaveConfig_Click(sender As Object, e As EventArgs) Handles BTN_SaveConfig.Click
        Dim ConfigNow As New MOD_Helical.HelicalPlateConfiguration(MOD_3D_Project.GeneralInfo().UnitSystem)
        Dim Index As Integer = Me.LST_Tiebacks.SelectedIndex
        Call ConfigNow.PassPileSectionPlatesToConfig(Me.Htemp(Index), True)
        Dim NCCs As Integer = Me.Htemp(Index).HelicalPlateConfigs.Count
        Dim IndexOfConfigToSave As Integer
        If NCCs > 0 Then
            IndexOfConfigToSave = Me.CBX_Configs.SelectedIndex - 1
            If IndexOfConfigToSave >= 0 Then
                Me.Htemp(Index).HelicalPlateConfigs(IndexOfConfigToSave) = ConfigNow
                ' NCCs now holds the combo index of the saved entry rather than a count.
                NCCs = IndexOfConfigToSave + 1
            Else
                ' With the placeholder selected on a non-empty list, nothing is saved and the
                ' method returns.
                Call MsgBox("Please select another configuration to save. Otherwise select add configuration.", vbOKOnly, MyProgName & ": Warning")
                Exit Sub
            End If
        Else
            ' On an empty list the first configuration is appended, and its count of 1 is also its
            ' combo index.
            Call Me.Htemp(Index).HelicalPlateConfigs.Add(ConfigNow)
            NCCs = Me.Htemp(Index).HelicalPlateConfigs.Count
        End If
        Call UpdatePlateConfigList(Me.Htemp(Index))
        Me.CBX_Configs.SelectedIndex = NCCs
    End Sub
    Private Sub BTN_AddConfig_Click(sender As Object, e As EventArgs) Handles BTN_AddConfig.Click
        Dim ConfigNow As New MOD_Helical.HelicalPlateConfiguration(MOD_3D_Project.GeneralInfo().UnitSystem)
        Dim Index As Integer = Me.LST_Tiebacks.SelectedIndex
        Call ConfigNow.PassPileSectionPlatesToConfig(Me.Htemp(Index), True)
        Call Me.Htemp(Index).HelicalPlateConfigs.Add(ConfigNow)
        Call UpdatePlateConfigList(Me.Htemp(Index))
        ' Because of the placeholder, the new count equals the combo index of the entry just
        ' appended. Example: two configs plus one gives count 3, which selects combo index 3.
        Dim NCCs As Integer = Me.Htemp(Index).HelicalPlateConfigs.Count
        Me.CBX_Configs.SelectedIndex = NCCs
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim IndexAnc As Integer = Me.LST_Tiebacks.SelectedIndex
        Dim IndexConfig As Integer = Me.CBX_Configs.SelectedIndex
        ' Index 0 is the placeholder, so nothing is removed; the list is rebuilt and reset to the
        ' placeholder either way.
        If IndexConfig >= 1 Then
            Call Me.Htemp(IndexAnc).HelicalPlateConfigs.RemoveAt(IndexConfig - 1)
        End If
        Call UpdatePlateConfigList(Me.Htemp(IndexAnc))
        Me.CBX_Configs.SelectedIndex = 0
    End Sub
    Private Sub BTN_Ideal_Click(sender As Object, e As EventArgs) Handles BTN_Ideal.Click
        Call OpenStandardManufacturer("Ideal")
    End Sub
    Private Sub CBX_PlateShape_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_PlateShape.SelectedIndexChanged
        ' The combo index is compared with ShapeOfPlate values, so its items must follow the
        ' enum's order. Any other index leaves column visibility as it was.
        Select Case Me.CBX_PlateShape.SelectedIndex
            Case MOD_Helical.ShapeOfPlate.Circular, MOD_Helical.ShapeOfPlate.Boot
                Me.COL_Dh.Visible = True
                Me.COL_B.Visible = False
                Me.COL_Bext.Visible = False
            Case MOD_Helical.ShapeOfPlate.Trapezoidal
                Me.COL_Dh.Visible = True
                Me.COL_B.Visible = True
                Me.COL_Bext.Visible = False
            Case MOD_Helical.ShapeOfPlate.Rectangular
                Me.COL_Dh.Visible = False
                Me.COL_B.Visible = True
                Me.COL_Bext.Visible = True
            Case Else

        End Select
    End Sub
    ''' <summary>
    ''' Runs only on a user-committed choice, and only when it differs from the pile's stored shape,
    ''' so plate areas are not recalculated needlessly.
    ''' </summary>
    Private Sub CBX_PlateShape_SelecttionCommitted(sender As Object, e As EventArgs) Handles CBX_PlateShape.SelectionChangeCommitted
        Dim LSTind As Integer = Me.LST_Tiebacks.SelectedIndex
        If LSTind >= 0 Then
            If Not Me.Htemp(LSTind).PlateShape = Me.CBX_PlateShape.SelectedIndex Then
                Me.Htemp(LSTind).PlateShape = Me.CBX_PlateShape.SelectedIndex
                ' The shaft area does not depend on the plate, so it is computed once before the
                ' loop.
                Dim A_shaft As Double = Me.Htemp(LSTind).ReturnFullShaftArea()
                Dim P() As MOD_Helical.Helical_Plate = Me.Htemp(LSTind).MyPlates
                For i As Integer = 0 To P.Length - 1
                    With P(i)
                        ' Each plate takes the new shape before RecalculateArea, so the area
                        ' follows that shape.
                        .Shape = Me.Htemp(LSTind).PlateShape
                        .AhelixEffective = .RecalculateArea(Me.Htemp(LSTind).Dp, Project3D.GeneralInfo, A_shaft) 'This change will influence: BueringArea, Efficiency and DFTM
                    End With
                Next
                Call UpdateDGV(Me.Htemp(LSTind))
            End If
        End If
    End Sub
    Private Sub BTN_EditRC_Click(sender As Object, e As EventArgs) Handles BTN_EditRC.Click
        Dim i As Integer = Me.LST_Tiebacks.SelectedIndex
        If i >= 0 Then
            Dim lw0t As Boolean = False
            Dim infl As Integer = 1
            ' Hands the pile's RC object to the concrete section form, with 1 and False as its
            ' other two arguments.
            Dim F As New FRM_ConcreteSectionsNew(infl, Me.Htemp(i).RC, lw0t)
        End If
    End Sub
    Private Sub CHK_UseRC_Click(sender As Object, e As EventArgs) Handles CHK_UseRC.Click
        Dim IOfA As Integer = Me.LST_Tiebacks.SelectedIndex
        If IOfA >= 0 Then
            Me.Htemp(IOfA).HasExternalRC = Me.CHK_UseRC.Checked
            ' Any click clears HasExternalPipe, so RC and pipe are never both set through this
            ' box.
            Me.Htemp(IOfA).HasExternalPipe = False
        End If
    End Sub
    ''' <summary>
    ''' Puts the placeholder first, then one name per configuration in list order, so combo index
    ''' i+1 matches entry i.
    ''' </summary>
    Private Sub UpdateCBXfins(ByRef c As ComboBox, ByRef L As List(Of MOD_PileFins.PileFinConfiguration))
        c.Items.Clear()
        c.Items.Add("Not selected")
        For Each m As MOD_PileFins.PileFinConfiguration In L
            c.Items.Add(m.NAME)
        Next

    End Sub
    Private Sub CBX_FINS_SelectedValChanged(sender As Object, e As EventArgs) Handles CBX_FINS.SelectionChangeCommitted
        Dim IOfA As Integer = Me.LST_Tiebacks.SelectedIndex
        If IOfA >= 0 Then
            ' The pile keeps the configuration's TAG, not its index; BTN_FINS_EDIT looks the index
            ' back up from that TAG.
            Dim ind As Integer = Me.CBX_FINS.SelectedIndex - 1
            If ind < 0 Then
                Me.Htemp(IOfA).MyFin.CONFIG_TAG = ""
            Else
                Me.Htemp(IOfA).MyFin.CONFIG_TAG = Project3D.PileFinConfigs(ind).TAG
            End If

        End If
    End Sub
    Private Sub CHK_UseFins_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseFins.CheckedChanged
        ' CheckedChanged also fires on changes made in code, so the panel follows the box when
        ' BTN_FINS_EDIT unchecks it.
        Me.PAN_FINS.Visible = Me.CHK_UseFins.Checked
    End Sub
    Private Sub CHK_UseFins_Click(sender As Object, e As EventArgs) Handles CHK_UseFins.Click
        Dim IOfA As Integer = Me.LST_Tiebacks.SelectedIndex
        If IOfA >= 0 Then
            ' Click fires only for user clicks, so HasFins is stored here and not in
            ' CheckedChanged.
            Me.Htemp(IOfA).HasFins = Me.CHK_UseFins.Checked
        End If
    End Sub
    Private Sub TXT_FIN_START_Validated(sender As Object, e As EventArgs) Handles TXT_FIN_START.Validated
        Dim IOfA As Integer = Me.LST_Tiebacks.SelectedIndex
        If IOfA >= 0 Then
            ' CDbl throws if the text is not a number.
            Me.Htemp(IOfA).MyFin.LSTART = CDbl(Me.TXT_FIN_START.Text)
        End If
    End Sub
    ''' <summary>
    ''' Copies the TXT_FIN_START_ROT text into THETA_DEG with CDbl, which throws on non-numeric
    ''' text.
    ''' </summary>
    Private Sub TXT_FIN_THETA_Validated(sender As Object, e As EventArgs)
        Dim IOfA As Integer = Me.LST_Tiebacks.SelectedIndex
        If IOfA >= 0 Then
            Me.Htemp(IOfA).MyFin.THETA_DEG = CDbl(Me.TXT_FIN_START_ROT.Text)
        End If
    End Sub
    Private Sub BTN_FINS_EDIT_Click(sender As Object, e As EventArgs) Handles BTN_FINS_EDIT.Click
        Dim IOfA As Integer = Me.LST_Tiebacks.SelectedIndex
        If IOfA >= 0 Then
            Dim iii As Integer = MOD_PileFins.PileFinConfiguration.ReturnIndexFromTag(Project3D.PileFinConfigs, Me.Htemp(IOfA).MyFin.CONFIG_TAG)
            Dim F As New FRM_PileFins(Project3D.PileFinConfigs, iii)

            ' The combo is rebuilt only when the fin form returns true from GetVals, since the
            ' configuration list may have changed.
            If F.GetVals Then
                Dim c As ComboBox = Me.CBX_FINS
                UpdateCBXfins(c, Project3D.PileFinConfigs)
                Me.CBX_FINS = c
                ' The TAG is looked up again because the edit may have moved or removed the pile's
                ' configuration.
                iii = MOD_PileFins.PileFinConfiguration.ReturnIndexFromTag(Project3D.PileFinConfigs, Me.Htemp(IOfA).MyFin.CONFIG_TAG)
                Me.CBX_FINS.SelectedIndex = iii + 1
                ' If the TAG is no longer found, iii+1 selects the placeholder, and the pile's TAG
                ' and fin flags are cleared so nothing points to a missing configuration.
                If iii < 0 Then
                    Me.Htemp(IOfA).MyFin.CONFIG_TAG = ""
                    Me.Htemp(IOfA).HasFins = False
                    Me.CHK_UseFins.Checked = False
                End If
            End If
        End If
    End Sub
End Class
