' Copies the support dialog's controls into a MOD_Supports.Support record and sets which length
' and angle inputs apply to the chosen support type. DisableNotApplicableItemsForTwoWalls works
' from the support type, the current design section's right-wall setting and the support's start
' and end wall indexes. The OK and Cancel handlers only hide the form, and OK sets GetValues, with
' a confirmation first when project results already exist. GetSupport writes one stage MyN into
' the record passed ByRef. It applies fixed defaults per type and range checks that may prompt the
' user. It copies per-stage loads to one stage, a stage range or all stages, and grows the
' per-stage arrays when they are too short.
Imports DevExpress.XtraReports.UI

Partial Public Class FRM_ModSupport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Type is the support-type code and MySP the support being edited. Lfix and its two labels are
    ''' hidden for types that have no fixed length, and the angle and free-length boxes are disabled
    ''' when the support runs between two different walls.
    ''' </summary>
    Private Sub DisableNotApplicableItemsForTwoWalls(ByVal Type As Integer, ByVal MySP As MOD_Supports.Support)

        Dim Enable_LX As Boolean = True
        ' With no current section (nSectionCur = -1), the settings of section 0 are used, so the
        ' lookup below never gets a negative index.
        Dim index As Integer = Math.Max(nSectionCur, 0)


        ' Angle and free-length boxes are only switched here when the section has a right wall;
        ' otherwise their enabled state is left as it was.
        If Project3D.DesignSections(index).UseRightWall Then

            Dim Enable_ANG As Boolean = True
            Dim Enable_LfreeX As Boolean = True

            Select Case Type

                Case 0 '--------------------------------------------------------------------------------------------------------------------

                    ' A support that ends on a second wall has WallIndexEnd >= 0 and different
                    ' from WallIndex. For example, WallIndex 0 and WallIndexEnd 1 locks the angle
                    ' and both lengths, while WallIndexEnd -1 or 0 leaves them editable.
                    If MySP.WallIndexEnd >= 0 And MySP.WallIndexEnd <> MySP.WallIndex Then
                        Enable_ANG = False
                        Enable_LfreeX = False
                        Enable_LX = False
                    End If

                Case 1 '--------------------------------------------------------------------------------------------------------------------
                    If MySP.WallIndexEnd >= 0 And MySP.WallIndexEnd <> MySP.WallIndex Then
                        Enable_ANG = False
                        Enable_LfreeX = False
                        Enable_LX = False
                    End If

                    ' Type 1 never shows Lfix with a right wall, whatever the wall test above
                    ' decided.
                    Enable_LX = False

                Case 2 '--------------------------------------------------------------------------------------------------------------------
                    Enable_LX = False

                Case 3 '--------------------------------------------------------------------------------------------------------------------

                    Enable_LX = False
                    ' Type 3 keeps Lfix hidden in all cases and locks the angle and free length
                    ' only for a two-wall support.
                    If MySP.WallIndexEnd >= 0 And MySP.WallIndexEnd <> MySP.WallIndex Then
                        Enable_ANG = False
                        Enable_LfreeX = False
                    End If

                Case 4, 5, 6 '-----------------------------------------------------------------------------------------

                    Enable_LX = False

            End Select

            TXT_Angle.Enabled = Enable_ANG
            TXT_Lfree.Enabled = Enable_LfreeX

        Else

            ' Without a right wall only the Lfix visibility changes, and only types 2, 4 and 5
            ' hide it.
            Select Case Type

                Case 2  '--------------------------------------------------------------------------------------------------------------------

                    Enable_LX = False

                Case 4, 5 '-----------------------------------------------------------------------------------------------------------------------

                    Enable_LX = False

            End Select

        End If

        ' The Lfix box and its two labels are shown or hidden together, so the dialog never shows
        ' a label without its input.
        TXT_Lfix.Visible = Enable_LX
        Label5.Visible = Enable_LX
        LAB_L6.Visible = Enable_LX

        ' A type 0 support with no end wall that is connected to a heel block with a valid index
        ' shows the heel-block panel instead of the Lfix input. This runs last, so it overrides
        ' the visibility set just above.
        If MySP.Type = 0 AndAlso MySP.WallIndexEnd < 0 AndAlso (MySP.IsConnectedToHeelBlock _
          And MySP.HeelBlockConnectionIndex >= 0) Then

            PAN_HeelBlock.Visible = True
            TXT_Lfix.Visible = False
            Label5.Visible = False
            LAB_L6.Visible = False
        End If
    End Sub

    Private Sub BTNOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNOk.Click

        ' When results already exist, saving asks for confirmation because the new values
        ' invalidate them. GetValues becomes True only on OK, yet the form hides either way.
        If IsCalculated Then

            Dim mystring2 As String = "This action will reset project results." & ControlChars.NewLine
            mystring2 = mystring2 & "Do you want to proceed?"
            Dim MyTitle2 As String = MyProgName & ":  Warning"

            ' LangNumber 1 selects the Italian text for the title and message.
            If LangNumber = 1 Then

                MyTitle2 = MyProgName & ":  Avviso"
                mystring2 = "Questa azione cancellerà i risultati dell' analisi precedente." & ControlChars.NewLine
                mystring2 = mystring2 & "Si desidera procedere?"
            End If

            If MsgBox(mystring2, vbOKCancel, MyTitle2) = vbOK Then

                GetValues = True
            End If

        Else
            GetValues = True
        End If

        Me.Hide()

    End Sub

    ''' <summary>
    ''' Cancel only hides the form and leaves GetValues as it is.
    ''' </summary>
    Private Sub BTNCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNCancel.Click

        Me.Hide()


    End Sub


    ''' <summary>
    ''' MySPT is written in place and MyN is the stage whose per-stage values (activity, prestress,
    ''' loads, temperature) are set. Support-wide fields are overwritten for every stage. CDbl
    ''' throws on any box text that is not a number, which stops the copy part way.
    ''' </summary>
    Private Sub GetSupport(ByRef MySPT As MOD_Supports.Support, ByVal MyN As Integer)

        MySPT.IsActive(MyN) = CHK_Active.Checked

        Dim MyType As Integer = 4
        If CBX_SupportType.SelectedIndex = 0 Then MyType = 0
        If CBX_SupportType.SelectedIndex = 1 Then MyType = 1
        MyType = CBX_SupportType.SelectedIndex

        MySPT.ReleaseSlabVerticalEnds = CHK_ReleaseVerticalReaction.Checked
        MySPT.ReleaseEndReaction = CHK_ReleaseEndReaction.Checked
        MySPT.IsSlave = CHK_IsSlave.Checked
        MySPT.IsHelicalAnchor = CHK_IsHelical.Checked
        MySPT.AllowTension = CHK_AllowTension.Checked
        MySPT.StrutSectionType = CBX_SectionType.SelectedIndex
        MySPT.AdjustStiffness = CHK_AdjustStiffness.Checked

        ' The type ends up equal to the type combo's index. Types 2, 4, 5, 6 and 7 clear
        ' WallIndexEnd to -1, so they are always treated as single-wall supports. Types 4 and 5
        ' ignore the index combo and use 0.
        Select Case MyType

            Case 0, 1, 3, 8, 9, 10
                MySPT.Index = CBX_Index.SelectedIndex
            Case 2, 7
                MySPT.Index = CBX_Index.SelectedIndex
                MySPT.WallIndexEnd = -1
            Case 4
                MySPT.Index = 0
                MySPT.WallIndexEnd = -1
            Case 5
                MySPT.Index = 0
                MySPT.WallIndexEnd = -1
            Case 6
                MySPT.Index = CBX_Index.SelectedIndex
                MySPT.WallIndexEnd = -1
                ' The first Position2 entry maps to -1, so the stored position is one less than
                ' the combo index.
                MySPT.Position = CBX_Position2.SelectedIndex - 1

        End Select


        MySPT.Type = MyType

        Dim Lfree As Double, Lfix As Double, ANGLE As Double, S As Double

        ' Each type takes only the lengths, angle and spacing that apply to it and puts fixed
        ' values in the rest. For example, type 4 stores 1, 1, 0, 1 whatever the boxes hold.
        Select Case MyType

            Case 0, 8, 9, 10

                Lfree = CDbl(TXT_Lfree.Text)
                Lfix = CDbl(TXT_Lfix.Text)
                ANGLE = CDbl(TXT_Angle.Text)
                S = CDbl(TXT_S.Text)


            Case 1


                Lfree = CDbl(TXT_Lfree.Text)
                Lfix = 0.0#
                ANGLE = -180
                S = CDbl(TXT_S.Text)

                ' On a single-wall support the typed angle is kept only when it points straight
                ' along the axis. |cos| is rounded to three decimals, so 0°, 180° and 1.5° (cos ≈
                ' 0.99966, which rounds to 1.000) are kept. 3° (0.999) or 30° (0.866) fall back to
                ' -180.
                If MySPT.WallIndexEnd < 0 And MySPT.WallIndex >= 0 Then

                    ANGLE = CDbl(TXT_Angle.Text)
                    If Math.Round(Math.Abs(Math.Cos(ANGLE * Math.PI / 180)), 3) < 1 Then
                        ANGLE = -180
                    End If


                End If

                ' With auto length on and the free-length box enabled, Lfree is twice the distance
                ' from the wall's right face (X + W) to the section's Xmax. For example, Xmax 30,
                ' X 10 and W 2 give 2 × (30 − 12) = 36. The typed value is then ignored.
                If CHK_AutoLength.Checked And TXT_Lfree.Enabled Then
                    If nSectionCur >= 0 Then

                        Lfree = 2 * (Project3D.DesignSections(nSectionCur).GlobalXY.Xmax - _
                                     (Project3D.DesignSections(nSectionCur).Staging(MySP.WallIndex).MyWall.X + _
                                      Project3D.DesignSections(nSectionCur).Staging(MySP.WallIndex).MyWall.W))
                    End If
                End If

            Case 2

                Lfree = CDbl(TXT_Lfree.Text)
                Lfix = 0.0#
                ANGLE = CDbl(TXT_Angle.Text)
                S = CDbl(TXT_S.Text)

            Case 3

                Lfree = CDbl(TXT_Lfree.Text)
                Lfix = 0.0#
                ANGLE = -180
                S = CDbl(TXT_S.Text)

                ' For slab supports (type 3) the reference spacing is the slab's Bf in display
                ' units, rounded to three decimals. A spacing below it is forced up with a notice.
                ' A spacing above it is only reduced if the user answers Yes.
                Dim DefDimention As Double = Math.Round(Project3D.Slabs(MySPT.Index).Bf * Project3D.GeneralInfo.ConvDX, 3)

                If S < DefDimention Then
                    If (LangNumber <> 1) Then
                        MsgBox("Slab support section spacing cannot be smaller than slab width." & _
                                                   " S set to slab width = " & DefDimention & Project3D.GeneralInfo.UnitL, vbOKOnly, MyProgName & ":  Warning")

                    Else
                        MsgBox("La soletta ha un passo minore della sua larghezza." & _
                               " S= " & DefDimention & Project3D.GeneralInfo.UnitL, vbOKOnly, MyProgName & ":  Avviso")

                    End If
                    S = DefDimention

                ElseIf S > DefDimention Then
                    Dim myresp As MsgBoxResult
                    If (LangNumber <> 1) Then
                        myresp = MsgBox("Slab spacing " & S & Project3D.GeneralInfo.UnitL & " is greater than slab section width " & DefDimention & _
                            Project3D.GeneralInfo.UnitL & ". Would you like to make this slab continuous by changing the spacing to " & _
                                        DefDimention & Project3D.GeneralInfo.UnitL & "?", vbYesNo, MyProgName & ":  Warning")
                    Else
                        myresp = MsgBox("La soletta ha un passo maggiore della sua larghezza." & _
                         " Si desidera rendere la soletta continua impostando un passo di " & _
                                        DefDimention & Project3D.GeneralInfo.UnitL & "?", vbYesNo, MyProgName & ":  Avviso")
                    End If
                    If myresp = MsgBoxResult.Yes Then S = DefDimention
                End If
                If MySPT.WallIndexEnd < 0 And MySPT.WallIndex >= 0 Then

                    ANGLE = CDbl(TXT_Angle.Text)
                    If Math.Round(Math.Abs(Math.Cos(ANGLE * Math.PI / 180)), 3) < 1 Then
                        ANGLE = -180
                    End If


                End If

                If CHK_AutoLength.Checked And TXT_Lfree.Enabled Then
                    If nSectionCur >= 0 Then

                        Lfree = 2 * (Project3D.DesignSections(nSectionCur).GlobalXY.Xmax - _
                                     (Project3D.DesignSections(nSectionCur).Staging(MySP.WallIndex).MyWall.X + _
                                      Project3D.DesignSections(nSectionCur).Staging(MySP.WallIndex).MyWall.W))
                    End If
                End If

            Case 4

                Lfree = 1.0#
                Lfix = 1.0#
                ANGLE = 0.0#
                S = 1.0#

            Case 5

                Lfree = 1.0#
                Lfix = 1.0#
                ANGLE = CDbl(TXT_Angle.Text)
                S = CDbl(TXT_S.Text)
            Case 6

                Lfree = 1.0#
                Lfix = 1.0#
                ANGLE = 0.0#
                ' Type 6 stores 180 only when the box text is exactly "180". Any other text,
                ' including "180.0", stores 0.
                If TXT_Angle.Text = "180" Then ANGLE = 180
                S = 1.0#

            Case 7

                Lfree = CDbl(TXT_Lfree.Text)
                Lfix = CDbl(TXT_Lfix.Text)
                ANGLE = CDbl(TXT_Angle.Text)
                S = CDbl(TXT_S.Text)

                ' For type 7 the nested pile copy is kept in step with the support. Its position,
                ' angle, lengths and index are copied over before the support's own fields are
                ' written below.
                MySPT.MyPile.MyPile.MyPile.X = MySPT.X
                MySPT.MyPile.MyPile.MyPile.Z = MySPT.Z
                MySPT.Angle = ANGLE
                MySPT.MyPile.MyPile.MyPile.Angle = MySPT.Angle
                MySPT.MyPile.MyPile.MyPile.Li(0).Lf = MySPT.Lfix + MySPT.Lfree
                MySPT.MyPile.MyPile.MyPile.Lfree = Lfree
                MySPT.MyPile.MyPile.MyPile.Lfix = Lfix
                MySPT.MyPile.MyPile.MyPile.Index = MySPT.Index

        End Select

        ' These fields are copied for every type, after the per-type values above have been fixed.
        MySPT.AnglePlane = CDbl(TXT_AngleB.Text)

        MySPT.kROT = CDbl(TXT_Krot.Text)
        MySPT.kT = CDbl(TXT_K.Text)
        MySPT.FSP_MAX = CDbl(TXT_FSP_MAX.Text)
        MySPT.FSP_MIN = CDbl(TXT_FSP_MIN.Text)
        MySPT.Lfree = Lfree
        MySPT.Lfix = Lfix
        MySPT.Angle = ANGLE
        MySPT.S = S

        MySPT.X = CDbl(TXT_X.Text)
        MySPT.Z = CDbl(TXT_Z.Text)

        MySPT.UseElastoPlastic = CHK_NonLinear.Checked

        MySPT.BetaTemp = CDbl(TXT_BetaTemp.Text)
        MySPT.UseMaterialStiff = CHK_ELPL_UseMaterial.Checked
        MySPT.ELPL_stiff = CDbl(TXT_ELPL_Stiff.Text)

        MySP.MomentEffective = SLAB_EffectI.Value

        If nSectionCur >= 0 Then
            ' Auto length is stored for stages 0 to Nstages inclusive, so the array must hold
            ' Nstages + 1 entries. Without a current section nothing is written.
            For N0 As Integer = 0 To Project3D.DesignSections(nSectionCur).Nstages
                MySPT.AutoLength(N0) = CHK_AutoLength.Checked
            Next N0
        End If

        Dim Prestress As Double = CDbl(TXT_Prestress.Text)
        ' The three radio buttons pick where the per-stage values go: only stage MyN, stages Pr1
        ' to Pr2, or every stage in IsActive.
        If RB_PrestThisStage.Checked Then

            MySPT.IsPrestressed(MyN) = CHK_AdjustPrestress.Checked
            MySPT.Prestress(MyN) = Prestress
            ' If a per-stage array is too short, the handler grows the five load arrays to the
            ' stage count with ReDim Preserve, which keeps existing entries. It then repeats the
            ' writes. The count comes from the current section, or from IsActive's upper bound
            ' when there is none.
            Try
                MySPT.wL(MyN) = CDbl(TXT_LLslab.Text)
                MySPT.ThermalE(MyN) = CDbl(TXT_ThermalE.Text)
                MySPT.Temperature(MyN) = CDbl(TXT_Temperature.Text)
                MySPT.PaccidentY(MyN) = CDbl(TXT_PyAcc.Text)
                MySPT.PaccidentH(MyN) = CDbl(TXT_PhAcc.Text)
            Catch ex As Exception
                Dim NStages As Integer
                If nSectionCur >= 0 Then
                    NStages = Project3D.DesignSections(nSectionCur).Nstages
                Else
                    NStages = MySPT.IsActive.GetUpperBound(0)
                End If
                ReDim Preserve MySPT.wL(NStages)
                ReDim Preserve MySPT.ThermalE(NStages)
                ReDim Preserve MySPT.PaccidentH(NStages)
                ReDim Preserve MySPT.PaccidentY(NStages)
                ReDim Preserve MySPT.Temperature(NStages)
                MySPT.wL(MyN) = CDbl(TXT_LLslab.Text)
                MySPT.ThermalE(MyN) = CDbl(TXT_ThermalE.Text)
                MySPT.Temperature(MyN) = CDbl(TXT_Temperature.Text)
                MySPT.PaccidentY(MyN) = CDbl(TXT_PyAcc.Text)
                MySPT.PaccidentH(MyN) = CDbl(TXT_PhAcc.Text)
            End Try

            MySPT.TreatSlabAsPlug(MyN) = CHK_TreatAsBaseSlab.Checked

        End If

        If RB_PrestFromTo.Checked Then

            ' Int truncates, so "2.7" gives stage 2. The range includes both ends, and when Pr2 is
            ' less than Pr1 only IsPrestressed at Pr1 is written.
            Dim N0 As Integer = CInt(Int(TXT_Pr1.Text))
            Dim Ng As Integer = CInt(Int(TXT_Pr2.Text))

            ' The prestress flag is set only on the first stage of the range. Every stage in the
            ' range gets the same prestress force and loads.
            MySPT.IsPrestressed(N0) = CHK_AdjustPrestress.Checked
            For NN As Integer = N0 To Ng

                MySPT.Prestress(NN) = Prestress
                Try
                    MySPT.wL(NN) = CDbl(TXT_LLslab.Text)
                    MySPT.ThermalE(NN) = CDbl(TXT_ThermalE.Text)
                    MySPT.TreatSlabAsPlug(NN) = CHK_TreatAsBaseSlab.Checked
                    MySPT.Temperature(NN) = CDbl(TXT_Temperature.Text)
                    MySPT.PaccidentY(NN) = CDbl(TXT_PyAcc.Text)
                    MySPT.PaccidentH(NN) = CDbl(TXT_PhAcc.Text)
                Catch ex As Exception
                    Dim NStages As Integer
                    If nSectionCur >= 0 Then
                        NStages = Project3D.DesignSections(nSectionCur).Nstages
                    Else
                        NStages = MySPT.IsActive.GetUpperBound(0)
                    End If
                    ReDim Preserve MySPT.wL(NStages)
                    ReDim Preserve MySPT.ThermalE(NStages)
                    ReDim Preserve MySPT.PaccidentH(NStages)
                    ReDim Preserve MySPT.PaccidentY(NStages)
                    ReDim Preserve MySPT.Temperature(NStages)
                    MySPT.wL(NN) = CDbl(TXT_LLslab.Text)
                    MySPT.ThermalE(NN) = CDbl(TXT_ThermalE.Text)
                    MySPT.TreatSlabAsPlug(NN) = CHK_TreatAsBaseSlab.Checked
                    MySPT.Temperature(NN) = CDbl(TXT_Temperature.Text)
                    MySPT.PaccidentY(NN) = CDbl(TXT_PyAcc.Text)
                    MySPT.PaccidentH(NN) = CDbl(TXT_PhAcc.Text)
                End Try
            Next NN

        End If

        If RB_PrestALL.Checked Then

            Dim N0 As Integer = 0
            Dim Ng As Integer = MySPT.IsActive.GetUpperBound(0)

            Dim YY As Boolean = False
            ' Only the first active stage gets the IsPrestressed flag. For example, IsActive =
            ' {False, True, True} sets it at stage 1 alone, while all three stages get the
            ' prestress force and loads.
            For NN As Integer = N0 To Ng

                If Not YY And MySPT.IsActive(NN) Then
                    MySPT.IsPrestressed(NN) = CHK_AdjustPrestress.Checked
                    YY = True
                    MySPT.Prestress(NN) = Prestress

                Else
                    MySPT.Prestress(NN) = Prestress

                End If
                Try
                    MySPT.wL(NN) = CDbl(TXT_LLslab.Text)
                    MySPT.ThermalE(NN) = CDbl(TXT_ThermalE.Text)
                    MySPT.Temperature(NN) = CDbl(TXT_Temperature.Text)
                    MySPT.TreatSlabAsPlug(NN) = CHK_TreatAsBaseSlab.Checked
                    MySPT.PaccidentY(NN) = CDbl(TXT_PyAcc.Text)
                    MySPT.PaccidentH(NN) = CDbl(TXT_PhAcc.Text)
                Catch ex As Exception
                    Dim NStages As Integer
                    If nSectionCur >= 0 Then
                        NStages = Project3D.DesignSections(nSectionCur).Nstages
                    Else
                        NStages = MySPT.IsActive.GetUpperBound(0)
                    End If
                    ReDim Preserve MySPT.wL(NStages)
                    ReDim Preserve MySPT.ThermalE(NStages)
                    ReDim Preserve MySPT.PaccidentH(NStages)
                    ReDim Preserve MySPT.PaccidentY(NStages)
                    ReDim Preserve MySPT.Temperature(NStages)
                    MySPT.wL(NN) = CDbl(TXT_LLslab.Text)
                    MySPT.ThermalE(NN) = CDbl(TXT_ThermalE.Text)
                    MySPT.Temperature(NN) = CDbl(TXT_Temperature.Text)
                    MySPT.TreatSlabAsPlug(NN) = CHK_TreatAsBaseSlab.Checked
                    MySPT.PaccidentY(NN) = CDbl(TXT_PyAcc.Text)
                    MySPT.PaccidentH(NN) = CDbl(TXT_PhAcc.Text)
                End Try
            Next NN

        End If

        ' This overwrites the slab live load of every stage, whatever range was chosen above.
        ' Errors are ignored, so stages written before a failure keep the new value.
        If CHK_Slab_ApplySameLoad.Checked Then

            Try

                For N As Integer = 0 To MySPT.IsActive.GetUpperBound(0)
                    MySPT.wL(N) = CDbl(TXT_LLslab.Text)
                Next N
            Catch ex As Exception

            End Try

        End If

        If CHK_UserUnbraced.Checked Then MySPT.UseCustomUnbraced = True Else MySPT.UseCustomUnbraced = False

        ' For slab supports each stage whose plug setting differs from the checkbox triggers a
        ' prompt. Yes sets every stage to match, so no further prompts follow. No leaves the
        ' stages unchanged, and the next differing stage asks again.
        If MySPT.Type = 3 Then

            For N1 As Integer = 0 To MySPT.IsActive.GetUpperBound(0)
                If MySPT.TreatSlabAsPlug(N1) <> CHK_TreatAsBaseSlab.Checked Then
                    Dim myString2 As String = "The concrete slab is not treated the same way for all stages." & ControlChars.NewLine
                    If CHK_TreatAsBaseSlab.Checked Then
                        myString2 = myString2 & "Would you like to include the slab weight on the vertical stress for all stages?"
                    Else
                        myString2 = myString2 & "Would you like to ignore the slab weight on the vertical stress for all stages?"
                    End If

                    If MsgBox(myString2, vbYesNo, "Warning: Apply same slab setting?") = MsgBoxResult.Yes Then
                        For N2 As Integer = 0 To MySPT.IsActive.GetUpperBound(0)
                            MySPT.TreatSlabAsPlug(N2) = CHK_TreatAsBaseSlab.Checked
                        Next
                    End If
                End If

            Next
        End If

        MySPT.MatType = CBX_MatType.SelectedIndex
        MySPT.MatIndex = CBX_ELPL_MatIndex.SelectedIndex

        MySPT.LuH = CDbl(TXT_LuH.Text)
        MySPT.LuV = CDbl(TXT_LuV.Text)
        MySPT.Rfix = CDbl(TXT_Rfix.Text)

        If CBX_Permanent.SelectedIndex = 1 Then
            MySPT.IsPermanent = True
        Else
            MySPT.IsPermanent = False
        End If

        MySPT.IsConnectedToHeelBlock = CHK_ConnectToHeelBlock.Checked
        MySPT.HeelBlockConnectionIndex = CBX_HeelBlocks.SelectedIndex

        MySPT.IncludeSecondaryPY = CHK_SecondaryPY.Checked
        MySPT.StiffAdjustPercent = CDbl(TXT_StiffnessAdjustPercent.Text)
        ' A zero stiffness-adjustment percent is stored as 50.
        If MySPT.StiffAdjustPercent = 0.0# Then MySPT.StiffAdjustPercent = 50
        MySPT.ShareReactionload = CHK_ShareLoad.Checked
        ' The first shared-support entry maps to -1, and later entries to the support index one
        ' lower.
        MySPT.SharedSupportIndex = CBX_SharedSuppIndx.SelectedIndex - 1
        MySPT.BaseSpringMethod = CBX_BaseReaction.SelectedIndex
        MySPT.BaseSubgradeReaction = CDbl(TXT_BaseReactModulus.Text)

        MySPT.MyPile.MyPile.MyPile.Type = 0
        ' The install-method code stored is the combo index plus one.
        MySPT.MyPile.MyPile.MyPile.PileInstallMethod = CBX_PileTypeMethod.SelectedIndex + 1
        MySPT.MyPile.MyPile.MyPile.PrecastTypeDriven = CBX_DrivenConcType.SelectedIndex
        MySPT.MyPile.MyPile.MyPile.PileTipPlugCondition = 0
        If CHK_TipIsPlugged.Checked Then MySPT.MyPile.MyPile.MyPile.PileTipPlugCondition = 1

        ModMain.GetTextBox(TXT_Width, 0.0R, True, MySPT.MyWidth, True)

        ' Type 8 takes its width from the steel strip's b in display units and raises the spacing
        ' to at least that width. For example, b × ConvDX = 0.15 with S = 0.10 stores S = 0.15.
        If MySPT.Type = 8 Then

            Dim MyWidth As Double = Project3D.SteelStrips(MySPT.Index).b * Project3D.GeneralInfo.ConvDX

            MySPT.S = Math.Max(MyWidth, MySPT.S)
            MySPT.MyWidth = MyWidth
        End If

        ' Width is capped at the spacing. For example, width 2.5 with S = 2.0 stores 2.0. This
        ' runs after the type 8 adjustment, so that width never exceeds S.
        MySPT.MyWidth = Math.Min(MySPT.MyWidth, MySPT.S)

        MySPT.MinEccentricity = CDbl(TXT_MinEccentricity.Text)

        MySPT.MinEccentricityY = CDbl(TXT_MinEccentricityY.Text)


        ' The MSE connection strength is stored both as a percent and as a user value, and the
        ' type index selects between them.
        MySPT.MSE_ConnectionPercent = CDbl(TXT_MSE_ConnectionStrengthPercent.Text)
        MySPT.MSE_ConnectionStrengthUser = CDbl(TXT_MSE_ConnectionStrengthUser.Text)
        MySPT.MSE_ConnectionStrengthType = CBX_MSE_ConnectStrengthType.SelectedIndex

    End Sub

End Class
