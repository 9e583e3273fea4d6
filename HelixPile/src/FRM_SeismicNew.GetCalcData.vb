' Collects the seismic inputs typed into this dialog and copies them into the stage records of a
' design section. It also handles the OK and Cancel buttons and a set of small helpers that fill
' in single input boxes. Most helpers either pop up a context menu beside a button or write the
' chosen menu item's Tag into a text box. The rest derive R, the allowed displacement, Abase or Ax
' from other text boxes. OK and GetCalcData share the form-level IsCalculated and GetValues flags
' and the section selected by nDesignSection in Project3D. OK always sets GetValues before it
' hides the form.
Partial Public Class FRM_SeismicNew
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Picks the range of stages to write. With CheckBox2 unchecked, only stage MyN is written.
    ''' With it checked, the range runs from 0 through the stage count that the section at
    ''' nDesignSection reports, inclusive, and that section may not be the DS passed in. For
    ''' example, if GetNumberOfStages returns 3, stages 0 to 3 are written, which is four stages.
    ''' </summary>
    Private Sub GetCalcData(ByVal MyN As Integer, ByVal EditRight As Boolean, ByVal EditBoth As Boolean, ByRef DS As DesignSection)
        Dim k As Integer, kk As Integer
        If CheckBox2.Checked = False Then
            k = MyN
            kk = MyN
        Else
            k = 0
            kk = Project3D.DesignSections(nDesignSection).GetNumberOfStages
        End If
        ' EQ_Use goes only to stage MyN, even when the loop below covers every stage.
        DS.Stages(MyN).EQ_Use = CH_UseEQ.Checked
        'FILL TABLE/Calculate
        If EditRight = False Or EditBoth Then
            For i = k To kk
                ' The text box contents are assigned directly and converted implicitly to each
                ' member's type.
                DS.Stages(i).EQ_ax = TXT_Ax.Text
                DS.Stages(i).EQ_ay = TXT_Ay.Text
                DS.Stages(i).EQ_B = TXT_EQ_B.Text
                DS.Stages(i).EQ_aHbase = TXT_AxBase.Text
                DS.Stages(i).EQ_DXallowDes = TXT_EQ_Dx.Text
                DS.Stages(i).EQ_Gamma = TXT_EQ_I.Text
                DS.Stages(i).EQ_S = TXT_EQ_S.Text
                DS.Stages(i).EQ_R = TXT_EQ_R.Text
                DS.Stages(i).EQ_aMax = TXT_aMax.Text
                DS.Stages(i).EQ_vMax = TXT_Vmax.Text
                DS.Stages(i).EQ_VmaxByAmax = TXT_VmaxByAmax.Text
                Dim cI As Integer

                'MONONOBE------------------------------
                cI = 0
                DS.Stages(i).EQ_Hexc = RB_EQtoHexc.Checked
                DS.Stages(i).EQ_Method = CBX_Method.SelectedIndex
                DS.Stages(i).MononobeFormulation = CBX_MO_Formulation.SelectedIndex

                DS.Stages(i).EQ_Utop = TXT_EQ_Ptop.Text
                DS.Stages(i).EQ_Ubot = TXT_EQ_Pbot.Text
                DS.Stages(i).EQ_Ztop = TXT_EQ_Ztop.Text
                DS.Stages(i).EQ_Zbot = TXT_EQ_Zbot.Text
                DS.Stages(i).EQ_UseCustomTrapezoid = CHK_EQ_UseCustomTrapezoi.Checked
                DS.Stages(i).EQ_TrapTopPercent = TXT_EQ_TrapezoidTop.Text
                DS.Stages(i).EQ_IgnoreFreeWaterHydrodynamic = CHK_IgnoreFreeWaterHydrodynamic.Checked

                DS.Stages(i).EQ_Ru = TXT_EQ_Ru.Text
                ' Maps the water option to EQ_kFlag: pervious is 1, impervious is 0 and automatic
                ' is -1. If none of the three is checked, the stage keeps its previous flag.
                If RB_EQ_Pervious.Checked Then
                    DS.Stages(i).EQ_kFlag = 1
                ElseIf RB_EQ_Impervious.Checked Then
                    DS.Stages(i).EQ_kFlag = 0
                ElseIf RB_EQwatAuto.Checked Then
                    DS.Stages(i).EQ_kFlag = -1
                End If
                DS.Stages(i).EQ_SoilType = LST_EQ_SoilClass.Text
                DS.Stages(i).EQ_UseCodeAx = CHK_EQ_UseCodeAx.Checked
                DS.Stages(i).EQ_CodeIndex = LST_EQ_Code.SelectedIndex
                DS.Stages(i).EQ_WallIsRigid = RB_Wall_Rigid.Checked
                DS.Stages(i).EQ_UseWallInertia = CHK_IncludeWallInertia.Checked

                DS.Stages(i).EQ_St = TXT_EQ_St.Text
                DS.Stages(i).EQ_Hwall = TXT_Hwall.Text
                DS.Stages(i).EQ_UseCustomHwall = CHK_ItaManual.Checked
                DS.Stages(i).EQ_ITA_alpha = TXT_ITA_aFactor.Text
                DS.Stages(i).EQ_ITA_beta = TXT_ITA_bFactor.Text
                DS.Stages(i).EQ_ITA_Us = TXT_ITA_Us.Text
                'MONONOBE OKABE-------------------------

                'RICHARDS
                cI = 0
                ' Each checked option overwrites cI in turn, so a later button wins if several
                ' report Checked. With none checked the index stays 0, the same as the user
                ' option.
                If RB_R_User.Checked Then cI = 0
                If RB_R_BuildingCode.Checked Then cI = 1
                If RB_R_LiaoWhitman.Checked Then cI = 2
                If RB_R_RichardsElms.Checked Then cI = 3
                DS.Stages(i).EQ_Rmethod = cI
                DS.Stages(i).EQ_Fo = TXT_EQ_Fo.Text
                DS.Stages(i).EQ_HydroDynamic_UsePressures = CHK_EQ_HydroPressures.Checked


            Next
        End If
    End Sub


    ''' <summary>
    ''' If results exist, the user must confirm. Confirming clears IsCalculated on the form and on
    ''' every stage from 0 to GetNumberOfStages, then sets GetValues to True. Declining sets
    ''' GetValues to False. Every path hides the form instead of closing it.
    ''' </summary>
    Private Sub RBTN_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_ok.Click
        If IsCalculated = True Then
            Dim ask As String
            ask = "This action will reset calculated results." & vbNewLine
            ask = ask & "Do you want to proceed?"
            Beep()
            If MsgBox(ask, MsgBoxStyle.OkCancel, "DEEP WARNING") = MsgBoxResult.Ok Then
                IsCalculated = False
                For i = 0 To Project3D.DesignSections(nDesignSection).GetNumberOfStages
                    Project3D.DesignSections(nDesignSection).Stages(i).IsCalculated = False
                Next i
                GetValues = True
                Me.Hide()
            Else
                GetValues = False : Me.Hide()
            End If
        Else
            GetValues = True : Me.Hide()
        End If

    End Sub

    ''' <summary>
    ''' Only hides the form, and GetValues keeps whatever value it already had.
    ''' </summary>
    Private Sub RBTN_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_cancel.Click
        Me.Hide()
    End Sub


    ''' <summary>
    ''' One handler serves all five importance menu items and copies the clicked item's Tag,
    ''' converted to Double, into TXT_EQ_I. If the Tag is missing or not numeric, the empty Catch
    ''' leaves the box unchanged.
    ''' </summary>
    Private Sub BuildingsCat1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BuildingsCat1ToolStripMenuItem.Click, BuildingsCat214ToolStripMenuItem.Click, BuildingsCat310ToolStripMenuItem.Click, BridgesCat113ToolStripMenuItem.Click, BridgesCat210ToolStripMenuItem.Click
        Try
            Dim i As Double
            i = sender.tag
            TXT_EQ_I.Text = i
        Catch ex As Exception

        End Try
    End Sub


    Private Sub BTN_I_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_I.Click
        Try
            Dim pnt As Point
            ' Places the menu 4 pixels to the right of the button. The positions of GRB2 and GRB2B
            ' are added to bring the button's position up to form coordinates.
            pnt.X = GRB2.Location.X + GRB2B.Location.X + sender.location.X + sender.Width + 4
            pnt.Y = GRB2.Location.Y + GRB2B.Location.Y + BTN_I.Location.Y
            CNTM_Importance.Show(Me, pnt)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Sets R to exactly 1.
    ''' </summary>
    Private Sub SETR_To1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SETR_To1.Click
        Try
            Dim rr As Double = 1
            TXT_EQ_R.Text = rr
        Catch ex As Exception

        End Try
    End Sub


    Private Sub SETR_AdmitableDX1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SETR_AdmitableDX.Click
        Try
            Dim abOLD As Double
            Dim ab As Double
            Dim vm As Double
            Dim r As Double
            Dim sc As Double
            Dim st As Double
            Dim dX As Double
            ' TXT_EQ_I is read into dX and passed as the last constructor argument. The first
            ' argument is fixed at 0.0.
            abOLD = TXT_AxBase.Text
            r = TXT_EQ_R.Text
            st = TXT_EQ_St.Text
            sc = TXT_EQ_S.Text
            dX = TXT_EQ_I.Text

            Dim DxAdm As EST_DxPermissibleEC8_EQ = New EST_DxPermissibleEC8_EQ(0.0, r, sc, st, abOLD, dX)
            ' When Result is False, none of the boxes change.
            If DxAdm.Result Then
                Dim msg As String = "A new acceleration Abase was calculated, AbaseNew= " & Math.Round(DxAdm.MyAbase, 3) & " g." & vbNewLine
                msg = msg & "The initial Abase was AbaseOld=" & abOLD & " g." & vbNewLine
                msg = msg & "Would you like to use the new Abase = " & Math.Round(DxAdm.MyAbase, 3) & " g?"
                ' MyR and DX are written back without asking the user. Only the Abase change is
                ' offered for confirmation.
                TXT_EQ_R.Text = DxAdm.MyR
                TXT_EQ_Dx.Text = DxAdm.DX
                ' The comparison is made after rounding to 3 decimals. For example, an old value
                ' of 0.25 and a new value of 0.2504 both round to 0.25, so no prompt appears.
                If Math.Round(DxAdm.MyAbase, 3) <> Math.Round(abOLD, 3) Then
                    If MsgBox(msg, MsgBoxStyle.YesNo, "Warning: New Values") = MsgBoxResult.Yes Then
                        TXT_AxBase.Text = Math.Round(DxAdm.MyAbase, 3)
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Warning: Equation Cannot be Used.")

        End Try

    End Sub

    ''' <summary>
    ''' Derives R from the allowed displacement. The part variable records which input check failed
    ''' so the Catch can show the matching message and focus that box. When part is 0, the failure
    ''' came from a conversion or from the calculator call, and the exception's own message is
    ''' shown.
    ''' </summary>
    Private Sub SetR_AdmitableDX_EQ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetR_AdmitableDX_EQ.Click
        Dim msg As String
        Dim part As Integer
        Try
            Dim ab As Double
            Dim vm As Double
            Dim r As Double
            Dim sc As Double
            Dim ac2 As Double
            Dim st As Double
            Dim dX As Double
            ab = TXT_AxBase.Text
            sc = TXT_EQ_S.Text
            st = TXT_EQ_St.Text
            ac2 = TXT_EQ_Dx.Text
            dX = TXT_EQ_I.Text
            ' An exact zero Abase is rejected before the calculation runs.
            If ab = 0.0 Then
                msg = "You must specify a base acceleration" & vbNewLine
                msg = msg & "in order to use the equaction."
                part = 1
                ' The bare exception carries no message. It only jumps to the Catch, where msg and
                ' part are used.
                Throw New Exception
            End If
            If sc = 0.0 Then
                msg = "You must specify a site factor greater than 0" & vbNewLine
                msg = msg & "in order to use the equaction."
                part = 2
                Throw New Exception
            End If
            ' The value in TXT_EQ_Dx is passed as ac2, and TXT_EQ_I is passed as dX. The unit
            ' system comes from the project's general info.
            Dim r2 As Double = SeismicWallResultCalculator.R_SeismicFromDallow(ac2, sc, ab, Project3D.GeneralInfo.UnitSystem, st, dX)
            TXT_EQ_R.Text = Math.Round(r2, 3)
        Catch ex As Exception
            If part = 0 Then msg = ex.Message
            MsgBox(msg, MsgBoxStyle.OkOnly, "Warning: Equation Cannot be Used.")
            If part = 1 Then
                TXT_AxBase.Focus()
            End If
            If part = 2 Then
                TXT_EQ_S.Focus()
            End If
        End Try
    End Sub

    Private Sub BTN_EQ_R_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_EQ_R.Click
        Try
            Dim pnt As Point
            ' The X offset adds the positions of GRB3C and GRB_3C1, while the Y offset also adds
            ' GRB3.
            pnt.X = GRB3C.Location.X + GRB_3C1.Location.X + sender.location.X + sender.Width + 4
            pnt.Y = GRB3.Location.Y + GRB3C.Location.Y + GRB_3C1.Location.Y + sender.Location.Y
            ContextMenuStrip1.Show(Me, pnt)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Copies the clicked site-class item's Tag, as a Double, into TXT_EQ_S. Conversion errors are
    ''' swallowed.
    ''' </summary>
    Private Sub S_CatA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles S_CatA.Click, S_CatB.Click, S_CatE.Click, S_CatC.Click, S_catF.Click, S_CatD.Click
        Try
            Dim sf As Double
            sf = sender.tag
            TXT_EQ_S.Text = sf
        Catch ex As Exception

        End Try
    End Sub


    Private Sub BTN_EQ_S_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_EQ_S.Click
        Try
            Dim pnt As Point
            ' The doubled plus sign is a unary plus and does not change the sum.
            pnt.X = GRB2.Location.X + GRB2B.Location.X + +sender.location.X + sender.Width + 4
            pnt.Y = GRB2.Location.Y + GRB2B.Location.Y + +sender.Location.Y
            CNTM_S.Show(Me, pnt)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Copies the clicked zone item's Tag, as a Double, into the base acceleration box.
    ''' </summary>
    Private Sub Zone1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Zone1.Click, Zone2.Click, Zone3.Click, Zone4.Click, Zone5.Click
        Try
            Dim sf As Double
            sf = sender.tag
            TXT_AxBase.Text = sf
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BTN_aBase_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_aBase.Click
        Try
            Dim pnt As Point
            pnt.X = GRB2.Location.X + GRB2B.Location.X + sender.location.X + sender.Width + 4
            pnt.Y = GRB2.Location.Y + GRB2B.Location.Y + sender.Location.Y
            CNTM_Abase.Show(Me, pnt)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Computes Ax = aBase·S·I·St / R and rounds it to 3 decimals.
    ''' </summary>
    Private Sub BTN_ComputeAx_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_ComputeAx.Click
        Try
            Dim aBase As Double = TXT_AxBase.Text
            Dim ac As Double
            Dim C As Double = TXT_EQ_S.Text
            Dim i As Double = TXT_EQ_I.Text
            Dim r As Double = TXT_EQ_R.Text
            Dim st As Double = TXT_EQ_St.Text
            ' R is replaced by 1 unless the wall is flexible and the method index is not 4.
            ' Example with aBase 0.3, S 1.2, I 1, St 1 and R 1.5: a flexible wall gives 0.36 / 1.5
            ' = 0.24, and a rigid wall gives 0.36.
            If RB_Wall_Flexible.Checked = False Then
                r = 1
            Else
                If CBX_Method.SelectedIndex = 4 Then
                    r = 1
                End If
            End If
            ' This is Double arithmetic, so an R of zero on a flexible wall produces a non-finite
            ' value instead of an exception.
            ac = (aBase * C * i * st) / r
            TXT_Ax.Text = Math.Round(ac, 3)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Warning")

        End Try


    End Sub

    ''' <summary>
    ''' Stores the clicked item's Tag as the Vmax/Amax ratio and then calls Calc_aX_Displacement.
    ''' The mode passed is 1 when Liao–Whitman is selected and 0 otherwise. Any exception, including
    ''' one raised by that call, is swallowed.
    ''' </summary>
    Private Sub Vmax_Rock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Vmax_Rock.Click, Vmax_Soil.Click
        Try
            Dim vMaxByAmax As Double
            vMaxByAmax = sender.tag
            TXT_VmaxByAmax.Text = vMaxByAmax
            Dim mt As Integer = 0
            If RB_R_LiaoWhitman.Checked Then
                mt = 1
            End If
            Calc_aX_Displacement(mt)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub BTN_VmaxByAmax_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_VmaxByAmax.Click
        Try
            Dim pnt As Point
            ' Uses the same offset scheme as the R menu, with GRB_3C2 in place of GRB_3C1.
            pnt.X = GRB3C.Location.X + GRB_3C2.Location.X + sender.location.X + sender.Width + 4
            pnt.Y = GRB3.Location.Y + GRB3C.Location.Y + GRB_3C2.Location.Y + sender.Location.Y
            CNTM_VmaxByAmax.Show(Me, pnt)
        Catch ex As Exception

        End Try
    End Sub

End Class
