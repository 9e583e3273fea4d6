' Handles the seismic options part of the form. It back-calculates the horizontal coefficient aX
' from a permissible wall displacement using Richards-Elms or Liao-Whitman. It runs the Italian
' DM08 coefficient calculation and shows or hides the group boxes that go with the chosen
' reduction method, building code and wall type. Both calculations read their inputs from shared
' text boxes. They write aX, and for DM08 also aY, and then derive the reduction factor R back
' into TXT_EQ_R, so the result depends on whatever those boxes hold at click time. The
' radio-button handlers keep the method choices mutually exclusive by clearing each other by hand.
Imports DeepEx
Imports OpenTK
Imports HelixPile.MOD_Seismic
Imports HelixPile.MOD_3D_Project
Imports System.Math
Partial Public Class FRM_SeismicNew
    Inherits System.Windows.Forms.Form

    Private Sub BTN_CalcRdisplacement_Click(sender As Object, e As EventArgs) Handles BTN_CalcRdisplacement.Click
        Try
            ' Beta semirigid is reset to 1 before the method check, so it changes even when the
            ' user is told no method is selected.
            TXT_EQ_B.Text = 1
            ' A value of -1 means no displacement method is chosen. If both radios were somehow
            ' checked, Richards-Elms wins because its test runs second.
            Dim MyMethod As Integer = -1
            If RB_R_LiaoWhitman.Checked Then MyMethod = 1 ' 1 = Liao - Whitman
            If RB_R_RichardsElms.Checked Then MyMethod = 0 ' 0 =  Richards - Elms
            If MyMethod = -1 Then
                MsgBox("This option can be used only with Liao-Whitman, or Richards-Elms selected", MsgBoxStyle.OkOnly + MsgBoxStyle.DefaultButton1, "Note: Method not selected")
                Exit Sub
            End If

            ' Only 0 or 1 can reach the calculation from here. Any exception it lets escape is
            ' swallowed by the empty catch below.
            Calc_aX_Displacement(MyMethod)
        Catch ex As Exception

        End Try
    End Sub


    'Calculate Ax based on user-provided displacement
    Private Sub Calc_aX_Displacement(ByVal MyMethod As Integer)
        'Inputs and related checks
        Dim Step1 As Integer = 1
        ' ErrorString is set only by the zero checks below, and Step1 starts at 1. A CDbl failure
        ' therefore reaches the catch with no message text, shows its own message instead and
        ' moves focus to the displacement field.
        Dim ErrorString As String
        Try
            ' The fields are parsed before any zero check. R is read here but never tested, and it
            ' is overwritten at the end with the value derived from aX.
            Dim Ao As Double = CDbl(TXT_AxBase.Text)
            Dim S As Double = CDbl(TXT_EQ_S.Text)
            Dim St As Double = CDbl(TXT_EQ_St.Text)
            Dim R As Double = CDbl(TXT_EQ_R.Text)
            Dim I As Double = CDbl(TXT_EQ_I.Text)
            Dim Dx As Double = CDbl(TXT_EQ_Dx.Text)
            ' The zero checks run in the order Dx, Ao, S, I, and only the first zero found is
            ' reported. Step1 records which field gets focus in the catch.
            If Dx = 0 Then
                ErrorString = "You must specify a permissible displacement" & vbNewLine
                ErrorString = ErrorString & "to use this equation."
                Throw New System.Exception
            End If
            If Ao = 0 Then
                Step1 = 2
                ErrorString = "You must specify a base acceleration" & vbNewLine
                ErrorString = ErrorString & "to use this equation."
                Throw New System.Exception
            End If
            If S = 0 Then
                Step1 = 3
                ErrorString = "You must specify a site factor" & vbNewLine
                ErrorString = ErrorString & "to use this equation."
                Throw New System.Exception
            End If
            If I = 0 Then
                Step1 = 4
                ErrorString = "You must specify an importance factor" & vbNewLine
                ErrorString = ErrorString & "to use this equation."
                Throw New System.Exception
            End If

            ' The Vmax/amax ratio is parsed only after the zero checks pass. A bad value here
            ' still leaves Step1 at 1, so focus goes to the displacement field.
            Dim VmaxByAmax As Double = CDbl(TXT_VmaxByAmax.Text)

            'Section 2: calculate aX and perform the check
            Dim aX As Double
            ' Vmax and amax start at 0. They are displayed as they stand once the calculator call
            ' returns.
            Dim Vmax As Double
            Dim amax As Double
            ' The method code picks the calculator routine. Both take the same arguments,
            ' including the project unit system and the topographic factor St.
            Select Case MyMethod
                Case 0 'Richards-Elms
                    aX = SeismicWallResultCalculator.Ax_FromEC8_DxAllow(Dx, S, R, I, Ao, VmaxByAmax, amax, Vmax, Project3D.GeneralInfo.UnitSystem, St)
                Case 1 'Liao-Whitman
                    aX = SeismicWallResultCalculator.Ax_FromLiaoWhitman_DxAllow(Dx, S, R, I, Ao, VmaxByAmax, amax, Vmax, Project3D.GeneralInfo.UnitSystem, St)
            End Select
            ' The three displayed results are rounded to 3 decimals. The unrounded aX is still
            ' used for R below.
            TXT_aMax.Text = Math.Round(amax, 3)
            TXT_Vmax.Text = Math.Round(Vmax, 3)
            TXT_Ax.Text = Math.Round(aX, 3)

            ' R is back-solved as the unreduced acceleration divided by aX. Example: Ao=0.25,
            ' S=1.2, I=1, St=1, aX=0.1 gives 0.3/0.1 = 3. If aX were 0, Double division yields
            ' Infinity rather than throwing, and that value would be written.
            R = Ao * S * I * St / aX
            R = Math.Round(R, 3)
            TXT_EQ_R.Text = R
        Catch ex As Exception
            ' A thrown zero-check exception has no useful message, so the prepared text is used.
            ' Otherwise the runtime message (for example a parse failure) is shown.
            If ErrorString Is Nothing Then ErrorString = ex.Message
            MsgBox(ErrorString, MsgBoxStyle.OkOnly + MsgBoxStyle.DefaultButton1, "Warning: Equation Cannot be Used.")
            ' Step1 decides focus: 1 for Dx or any parse error, 2 for Ao, 3 for S, 4 for I.
            If Step1 = 1 Then TXT_EQ_Dx.Focus()
            If Step1 = 2 Then TXT_AxBase.Focus()
            If Step1 = 3 Then TXT_EQ_S.Focus()
            If Step1 = 4 Then TXT_EQ_I.Focus()
        End Try
    End Sub

    ''' <summary>
    ''' LST is late-bound, so any object with an Items collection works. A failed Clear is ignored
    ''' and the add step still runs.
    ''' </summary>
    Private Sub UpdateSoilTypeClassForCode(ByRef nCode As Integer, ByRef LST As Object)
        Try
            LST.Items.Clear()
        Catch ex As Exception
        End Try
        Try
            ' Code 0 gets only "None". Code 1 gets "None" plus classes A to E. Code 2 and any
            ' other index, including -1, leave the list empty.
            Select Case nCode
                Case 0
                    LST.Items.Add("None")
                Case 1
                    LST.Items.Add("None")
                    LST.Items.Add("A")
                    LST.Items.Add("B")
                    LST.Items.Add("C")
                    LST.Items.Add("D")
                    LST.Items.Add("E")
                Case 2

            End Select

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Runs on SelectedValueChanged. It rebuilds the soil list for the new code and resets its text
    ''' to "None". GRB_3C3 is shown only for index 1.
    ''' </summary>
    Private Sub LST_EQ_Code_SelectionChanged(sender As Object, e As EventArgs) Handles LST_EQ_Code.SelectedValueChanged
        ' Update Lists
        Try
            Dim ind_EQcode As Integer = LST_EQ_Code.SelectedIndex
            UpdateSoilTypeClassForCode(ind_EQcode, LST_EQ_SoilClass)
            LST_EQ_SoilClass.Text = "None"
            If ind_EQcode = 1 Then
                GRB_3C3.Visible = True
            Else
                GRB_3C3.Visible = False
                ' With a code other than index 1, the building-code method is dropped in favour of
                ' the user method.
                If RB_R_BuildingCode.Checked Then RB_R_User.Checked = True
            End If
            ' Guarantees one reduction method is always selected, defaulting to the user method
            ' when all four are clear.
            If Not RB_R_User.Checked And Not RB_R_RichardsElms.Checked And Not RB_R_LiaoWhitman.Checked And Not RB_R_BuildingCode.Checked Then ' Nessuno ?
                RB_R_User.Checked = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Does the same list rebuild and GRB_3C3 visibility as the SelectedValueChanged handler, but
    ''' without the fallback that forces a method to be checked.
    ''' </summary>
    Private Sub LST_EQ_Code_SelectionValueChanged(sender As Object, e As EventArgs) Handles LST_EQ_Code.ValueMemberChanged
        ' Update Lists
        Try
            Dim ind_EQcode As Integer = LST_EQ_Code.SelectedIndex
            UpdateSoilTypeClassForCode(ind_EQcode, LST_EQ_SoilClass)
            LST_EQ_SoilClass.Text = "None"
            If ind_EQcode = 1 Then
                GRB_3C3.Visible = True
            Else
                GRB_3C3.Visible = False
                If RB_R_BuildingCode.Checked Then RB_R_User.Checked = True
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub CHK_EQ_UseCodeAx_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_EQ_UseCodeAx.CheckedChanged
        ' Both code lists are editable only while code-based aX is enabled.
        LST_EQ_Code.Enabled = CHK_EQ_UseCodeAx.Checked
        LST_EQ_SoilClass.Enabled = CHK_EQ_UseCodeAx.Checked
        Dim bSemirigid As Double
        ' TryParse leaves 0 on failure, so a blank or non-numeric beta counts as different from 1
        ' and triggers the reset.
        Double.TryParse(TXT_EQ_B.Text, bSemirigid)
        Dim LST_EQ_CodeIndex As Integer = LST_EQ_Code.SelectedIndex
        If (CHK_EQ_UseCodeAx.Checked And LST_EQ_CodeIndex = 1 And bSemirigid <> 1) Then
            MsgBox("Warning: Italian Code used. Beta Semirigid changed to 1", MsgBoxStyle.OkOnly + MsgBoxStyle.DefaultButton1, "Warning: Code Value Change")
            TXT_EQ_B.Text = 1
        End If
    End Sub

    Private Sub BTN_EQ_St_Click(sender As Object, e As EventArgs) Handles BTN_EQ_St.Click
        Dim MyPOS As New Point
        Try
            With MyPOS
                ' Places the context menu just right of the clicked button. The group-box offsets
                ' are added because the button's location is relative to its container. Example:
                ' GRB2.X=10, GRB2B.X=20, button X=30, width 25 gives 10+20+30+25+4 = 89.
                .X = CInt((GRB2.Location.X + GRB2B.Location.X) + sender.location.X + sender.Width + 4)
                .Y = CInt(GRB2.Location.Y + GRB2B.Location.Y + sender.Location.Y)
            End With
            CNTM_Stopo.Show(Me, MyPOS)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub S_TopoA_Click(sender As Object, e As EventArgs) Handles T1_St.Click, T2_St.Click, T3_St.Click, T4_St.Click
        Try
            ' Each menu item stores its St value in Tag. A non-numeric or missing tag is ignored
            ' and the St field is left unchanged.
            Dim MyA As Double = CDbl(sender.tag)
            TXT_EQ_St.Text = MyA
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Each method radio clears the other three itself. Their handlers act only when Checked is
    ''' True, so clearing them does not re-enter this logic.
    ''' </summary>
    Private Sub RB_R_User_CheckedChanged(sender As Object, e As EventArgs) Handles RB_R_User.CheckedChanged
        If RB_R_User.Checked Then
            ' The user method enables GRB_3C1 and hides both GRB_3C2 and GRB_3C3. GRB_3C2's
            ' Enabled state is left as it was.
            GRB_3C1.Enabled = True
            GRB_3C3.Enabled = False
            GRB_3C2.Visible = False
            GRB_3C3.Visible = False
            GRB_3C2.Visible = False
            RB_R_RichardsElms.Checked = False
            RB_R_LiaoWhitman.Checked = False
            RB_R_BuildingCode.Checked = False
        End If
    End Sub
    Private Sub RB_R_RichardsElms_CheckedChanged(sender As Object, e As EventArgs) Handles RB_R_RichardsElms.CheckedChanged
        ' Richards-Elms and Liao-Whitman share the GRB_3C2 layout. GRB_3C1 is disabled and GRB_3C3
        ' hidden.
        If RB_R_RichardsElms.Checked Then
            GRB_3C1.Enabled = False
            GRB_3C2.Enabled = True
            GRB_3C3.Enabled = False
            GRB_3C2.Visible = True
            GRB_3C3.Visible = False
            RB_R_User.Checked = False
            RB_R_LiaoWhitman.Checked = False
            RB_R_BuildingCode.Checked = False


        End If
    End Sub
    Private Sub RB_R_LiaoWhitman_CheckedChanged(sender As Object, e As EventArgs) Handles RB_R_LiaoWhitman.CheckedChanged
        ' The same layout as Richards-Elms, because both methods use the displacement calculation.
        If RB_R_LiaoWhitman.Checked Then
            GRB_3C1.Enabled = False
            GRB_3C2.Enabled = True
            GRB_3C3.Enabled = False
            GRB_3C2.Visible = True
            GRB_3C3.Visible = False
            RB_R_User.Checked = False
            RB_R_RichardsElms.Checked = False
            RB_R_BuildingCode.Checked = False
        End If
    End Sub
    Private Sub RB_R_BuildingCode_CheckedChanged(sender As Object, e As EventArgs) Handles RB_R_BuildingCode.CheckedChanged
        ' GRB_3C3 is moved onto GRB_3C2's position, so the two boxes occupy the same slot and only
        ' one is ever made visible.
        If RB_R_BuildingCode.Checked Then
            'Set Group Display
            GRB_3C3.Location = GRB_3C2.Location

            Dim rGRB_3C1 As Boolean = False
            Dim rGRB_3C2 As Boolean = False
            Dim rGRB_3C3 As Boolean = False
            ' The layout changes only while code-based aX is on. Otherwise the previous box states
            ' remain.
            If CHK_EQ_UseCodeAx.Checked Then
                'Uncheck user method
                RB_R_User.Checked = False
                'Check building code
                RB_R_RichardsElms.Checked = False
                RB_R_LiaoWhitman.Checked = False
                Try
                    ' Index 1 shows the Italian box GRB_3C3. Indexes 0 and 2 enable GRB_3C1. No
                    ' selection (-1) leaves all three flags False.
                    Select Case LST_EQ_Code.SelectedIndex
                        Case 0 ' None
                            rGRB_3C1 = True
                        Case 1 ' ITA
                            rGRB_3C3 = True
                        Case 2 ' EC8
                            rGRB_3C1 = True
                    End Select
                Catch ex As Exception

                End Try

                GRB_3C1.Enabled = rGRB_3C1
                GRB_3C2.Enabled = rGRB_3C2
                GRB_3C3.Enabled = rGRB_3C3
                GRB_3C2.Visible = rGRB_3C2
                GRB_3C3.Visible = rGRB_3C3

                ' The Italian displacement field is editable only when the Italian box is active.
                TXT_ITA_Us.Enabled = rGRB_3C3
            End If
        End If
    End Sub
    ''' <summary>
    ''' A mouse click re-applies the building-code layout without checking CHK_EQ_UseCodeAx. A click
    ''' therefore sets the layout even when CheckedChanged skipped it.
    ''' </summary>
    Private Sub RB_R_BuildingCode_Click(sender As Object, e As EventArgs) Handles RB_R_BuildingCode.Click
        RB_R_BuildingCode.Checked = True
        RB_R_RichardsElms.Checked = False
        RB_R_LiaoWhitman.Checked = False
        RB_R_User.Checked = False


        'Set Group Display
        GRB_3C3.Location = GRB_3C2.Location

        Dim rGRB_3C1 As Boolean = False
        Dim rGRB_3C2 As Boolean = False
        Dim rGRB_3C3 As Boolean = False
        'Uncheck user method
        RB_R_User.Checked = False
        'Check building code
        RB_R_RichardsElms.Checked = False
        RB_R_LiaoWhitman.Checked = False
        Try
            Select Case LST_EQ_Code.SelectedIndex
                Case 0 ' None
                    rGRB_3C1 = True
                Case 1 ' ITA
                    rGRB_3C3 = True
                Case 2 ' EC8
                    rGRB_3C1 = True
            End Select
        Catch ex As Exception

        End Try

        GRB_3C1.Enabled = rGRB_3C1
        GRB_3C2.Enabled = rGRB_3C2
        GRB_3C3.Enabled = rGRB_3C3
        GRB_3C2.Visible = rGRB_3C2
        GRB_3C3.Visible = rGRB_3C3

        TXT_ITA_Us.Enabled = rGRB_3C3
    End Sub

    ''' <summary>
    ''' Handles both Click and CheckedChanged, so it may run twice per click. Every step is
    ''' idempotent.
    ''' </summary>
    Private Sub RB_Wall_Rigid_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Wall_Rigid.Click, RB_Wall_Rigid.CheckedChanged
        If RB_Wall_Rigid.Checked Then
            ' A rigid wall uses R = 1, and the flexible-wall groups are disabled.
            TXT_EQ_R.Text = 1
            GRB3C.Enabled = False
            GRB3B.Enabled = False

            PANEL_RIGIG.Visible = True
            PANEL_FLEXIBLE.Visible = False
            ' Clearing the flexible radio fires its handler, which does nothing while unchecked.
            RB_Wall_Flexible.Checked = False
            EFG_Water.Enabled = True
            RB_EQ_Impervious.Enabled = True
            RB_EQ_Pervious.Enabled = True
            RB_EQwatAuto.Enabled = True
        End If
    End Sub

    Private Sub RB_Wall_Flexible_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Wall_Flexible.Click, RB_Wall_Flexible.CheckedChanged
        If RB_Wall_Flexible.Checked Then
            GRB3C.Enabled = True
            GRB3B.Enabled = True

            PANEL_RIGIG.Visible = False
            PANEL_FLEXIBLE.Visible = True
            RB_Wall_Rigid.Checked = False
            ' Method index 0 enables the water options. Index 4 enables GRB3 and re-disables GRB3B
            ' and GRB3C, overriding the lines above. Other indexes leave the water controls as
            ' they were.
            Select Case CBX_Method.SelectedIndex
                Case 0 'Circular-torsional
                    RB_EQ_Impervious.Enabled = True
                    RB_EQ_Pervious.Enabled = True
                    RB_EQwatAuto.Enabled = True
                Case 4 'Italian 2008
                    GRB3.Enabled = True
                    GRB3B.Enabled = False
                    GRB3C.Enabled = False
            End Select

        End If
    End Sub
    Private Sub CHK_ItaManual_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ItaManual.CheckedChanged
        Try
            ' The wall height can be typed only in manual Italian mode.
            TXT_Hwall.Enabled = CHK_ItaManual.Checked
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LST_EQ_Code_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST_EQ_Code.SelectedIndexChanged
        ' Update Lists
        Dim ind_EQcode As Integer
        ' e3 is never assigned and is passed as Nothing. The called handler does not read its
        ' arguments.
        Dim e3 As EventArgs
        ' When code-based aX is off, ind_EQcode stays 0, so CodeOptionsChanged1 receives 0
        ' whatever the list shows.
        If CHK_EQ_UseCodeAx.Checked Then
            Try
                ind_EQcode = LST_EQ_Code.SelectedIndex

                ' Re-applies the building-code group layout for the new index. It acts only if
                ' that radio is checked.
                RB_R_BuildingCode_CheckedChanged(sender, e3)
                If ind_EQcode = 1 Then
                    GRB_3C3.Visible = True
                Else
                    GRB_3C3.Visible = False
                    If RB_R_BuildingCode.Checked Then RB_R_User.Checked = True
                End If

                If Not RB_R_User.Checked And
                    Not RB_R_RichardsElms.Checked And
                    Not RB_R_LiaoWhitman.Checked And
                    Not RB_R_BuildingCode.Checked Then ' Nessuno ?
                    RB_R_User.Checked = True
                End If
            Catch ex As Exception

            End Try
        End If

        CodeOptionsChanged1(ind_EQcode)

    End Sub

    ''' <summary>
    ''' Step1 starts at 0, so any failure other than the missing displacement shows the exception
    ''' message.
    ''' </summary>
    Private Sub BTN_R_DM08_ITA_Calc_Clicked(sender As Object, e As EventArgs) Handles BTN_R_DM08_Calculate.Click
        'Solo suolo
        Dim Us As Double
        Dim hx As Double
        Dim aX As Double
        Dim aY As Double
        Dim aX_DM08 As Double
        Dim aY_DM08 As Double
        Dim Step1 As Integer
        Dim ErrorString As String
        Try
            hx = CDbl(TXT_Hwall.Text)
            Us = CDbl(TXT_ITA_Us.Text)
            Dim SoilClass As String = CStr(LST_EQ_SoilClass.SelectedItem)
            'Section 1: Calculate ah and av Required by this code
            If Us = 0 Then
                Step1 = 1
                ErrorString = "You must specify a design displacement first" & vbNewLine
                ErrorString = ErrorString & "in order to use the Italian 08 equations."
                ' The warning is shown here and the throw only jumps to the catch. Step1 = 1 stops
                ' a second message there and moves focus to the displacement field.
                MsgBox(ErrorString, MsgBoxStyle.OkOnly + MsgBoxStyle.DefaultButton1, "Warning: Data Missing")
                Throw New System.Exception
            End If

            Dim MyA_DM08_M01 As Double
            Dim MyB_DM08_M01 As Double

            Try
                ' If the calculator call fails, a factor of 1 is used, so the product below falls
                ' back to b (or to 1).
                MyA_DM08_M01 = SeismicWallResultCalculator.DM08_EQ_a(hx, Project3D.GeneralInfo.UnitSystem, SoilClass)
            Catch ex As Exception
                MyA_DM08_M01 = 1
            End Try

            Try
                MyB_DM08_M01 = SeismicWallResultCalculator.DM08_EQ_b(Us, Project3D.GeneralInfo.UnitSystem)
            Catch ex As Exception
                MyB_DM08_M01 = 1
            End Try

            ' Beta semirigid is forced to 1 whenever the DM08 calculation runs.
            TXT_EQ_B.Text = 1
            Dim Ao As Double = CDbl(TXT_AxBase.Text)
            Dim S As Double = CDbl(TXT_EQ_S.Text)
            Dim St As Double = CDbl(TXT_EQ_St.Text)
            Dim I As Double = CDbl(TXT_EQ_I.Text)
            aX = CDbl(TXT_Ax.Text)
            aY = CDbl(TXT_Ay.Text)
            Dim Ratio As Double
            ' The current aY/aX ratio is kept so the new aY scales with the new aX. With aX = 0
            ' the ratio falls back to 1.
            If aX <> 0 Then
                Ratio = aY / aX
            Else
                Ratio = 1
            End If

            '2008 Code. Section 7.11.6.3
            aX_DM08 = Math.Round(Ao * S * St * Max(MyB_DM08_M01 * MyA_DM08_M01, 0.2) * I, 3)
            aY_DM08 = aX_DM08 * Ratio

            Dim eR As Double

            If aX_DM08 = 0 Then
                eR = 1
            Else
                ' Continuing the example: 0.24/0.048 gives eR = 5.
                eR = Math.Round(Ao * S * St * I / aX_DM08, 3)
            End If

            TXT_EQ_R.Text = eR
            aY_DM08 = Math.Round(aY_DM08, 3)
            TXT_Ax.Text = aX_DM08
            TXT_Ay.Text = aY_DM08

            ' The displayed a and b factors show 1 whenever their calculator call failed.
            TXT_ITA_bFactor.Text = Math.Round(MyB_DM08_M01, 3)
            TXT_ITA_aFactor.Text = Math.Round(MyA_DM08_M01, 3)

        Catch ex As Exception
            If Step1 <> 1 Then MsgBox(ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.DefaultButton1, "Warning: Equation Cannot be Used.")
            If Step1 = 1 Then TXT_ITA_Us.Focus()
        End Try

    End Sub

End Class
