' Imports a tieback section and switches section types on the tiebacks form. Import opens the
' anchor database form and, if it returns values, either overwrites a section of MyTB1 or appends
' a new one. LST_Tiebacks is kept in step with MyTB1 index by index. The type radio buttons save
' their tag as the selected section's Type, and CheckedChanged shows the panel matching that tag.
Imports System.Windows.Forms.DataVisualization.Charting
Imports Elegant.Ui

Partial Public Class FRM_Tiebacks
    Inherits System.Windows.Forms.Form

    Private Sub BTN_Import_Click(sender As Object, e As EventArgs) Handles BTN_Import.Click
        Dim FRM As New FRM_AnchorDataBase()
        If FRM.PassValues Then
            Dim Mess1 As String = "Select YES to replace the current section with the imported section." + vbNewLine +
                                  "Select No to add the imported section as a new section." + vbNewLine
            ' Response starts as the index of the last section, so adding goes just after it.
            ' Replacing targets the selected section, or the last one when none is selected.
            Dim Response As Integer = MyTB1.GetUpperBound(0)
            ' Yes overwrites a section in place and renames the list item at the same index, so
            ' the list and MyTB1 stay aligned.
            If MsgBox(Mess1, MsgBoxStyle.YesNo, "Warning: Replace section?") = MsgBoxResult.Yes Then
                If LST_Tiebacks.SelectedIndex >= 0 Then Response = LST_Tiebacks.SelectedIndex
                FRM.PassToTieback(MyTB1(Response))
                UpdateMaterials1()
                LST_Tiebacks.Items(Response) = MyTB1(Response).Name
            Else
                ' The new section copies FSgeo and AllSTR from the previous last section before
                ' the import fills it; with three sections (upper bound 2), it becomes index 3 and
                ' copies from index 2.
                Response = Response + 1
                ReDim Preserve MyTB1(Response)
                MyTB1(Response).FSgeo = MyTB1(Response - 1).FSgeo
                MyTB1(Response).AllSTR = MyTB1(Response - 1).AllSTR
                MyTB1(Response).FixColor = Color.Gray
                MyTB1(Response).StrandColor = Color.Black
                FRM.PassToTieback(MyTB1(Response))
                UpdateMaterials1()
                LST_Tiebacks.Items.Add(MyTB1(Response).Name)
            End If
            ' Selects the entry that was just replaced or added.
            LST_Tiebacks.SelectedIndex = Response
        End If
    End Sub

    Private Sub EfgGroupBox_ShearResistance_Enter(sender As Object, e As EventArgs) Handles EfgGroupBox_ShearResistance.Enter

    End Sub

    Private Sub TOG_AdvancedGEO_PressedChanged(sender As Object, e As EventArgs) Handles TOG_AdvancedGEO.PressedChanged
        EfgGroupBox7.Visible = TOG_AdvancedGEO.Pressed
        EfgGroupBox_ShearResistance.Visible = TOG_AdvancedGEO.Pressed

    End Sub

    Private Sub RB_Type_Click(sender As Object, e As EventArgs) Handles RB_Type_2.Click, RB_Type_1.Click, RB_Type_0.Click
        Try
            Dim IT As Integer = LST_Tiebacks.SelectedIndex
            ' With no selection IT is -1, so the array access throws and the Catch leaves the
            ' section and form unchanged.
            MyTB1(IT).Type = sender.tag
            UpdateTBform(MyTB1(IT))
        Catch ex As Exception

        End Try

    End Sub

    Private Sub RB_Type_0_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Type_2.CheckedChanged, RB_Type_1.CheckedChanged, RB_Type_0.CheckedChanged
        Dim Ctype0 As Boolean
        Dim Ctype1 As Boolean
        Dim Ctype2 As Boolean
        ' Only the flag matching the tag becomes True; tag 2 hides both type panels and enables
        ' only PAN_Area.
        Select Case sender.tag
            Case 0
                Ctype0 = True
            Case 1
                Ctype1 = True
            Case 2
                Ctype2 = True

        End Select
        PAN_Type0.Visible = Ctype0
        PAN_Type1.Visible = Ctype1
        PAN_Type0.Enabled = Ctype0
        PAN_Type1.Enabled = Ctype1
        PAN_Area.Enabled = Ctype2
    End Sub

End Class
