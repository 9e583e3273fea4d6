' Fills the result fields of a support-editing form for one construction stage, switches which
' labels, text boxes and tabs appear for each support type, lists a design section's heel blocks
' in a combo box, and checks the position and spacing text boxes. UpdateResults reads per-stage
' values from the Support, indexed by CurStage, and rounds them with the project's rounding
' settings. Most of its work sits inside Try blocks that swallow errors, so a failing read leaves
' the later fields showing their previous text. Each Validating handler sets e.Cancel and an
' ErrorProvider message when a check fails, and the matching Validated handler clears that
' message. The whole file is compiled only when CONFIG is not "iPhone".
#If CONFIG <> "iPhone" Then
Imports DevExpress.Utils
Imports System.ComponentModel
Imports ZedGraph
Imports Microsoft.Office.Interop


Partial Public Class FRM_ModSupport
    Inherits Form

    ''' <summary>
    ''' Shows the stored results of MySPT for stage CurStage. RoundF is the decimal count used for
    ''' forces and RoundM the one used for moments. The slab-effect slider and the Paratie status
    ''' update still run after the outer Try, even when the stage has no results.
    ''' </summary>
    Private Sub UpdateResults(ByVal MySPT As Support, ByVal CurStage As Integer)
        Dim RoundF As Integer = Project3D.GeneralInfo.RoundF
        Dim RoundM As Integer = Project3D.GeneralInfo.RoundM
        '9/2/2021 In the next block: I added in explicit "( RoundF" to get rid of intermediate rounding

        Try
            ' When the stage has no results, none of the result boxes change and they keep
            ' whatever they showed before.
            If MySPT.ResultsExist(CurStage) Then
                TXT_Paxial.Text = Math.Round(MySPT.Fx(CurStage), 1)
                ' Dividing by the spacing S gives the load per unit of spacing. For example, Fx =
                ' 120 with S = 2 shows 60.
                TXT_PaxialLF.Text = Math.Round(MySPT.Fx(CurStage) / MySPT.S, 1)
                TXT_M.Text = Math.Round(MySPT.M(CurStage), 1)
                TXT_Flat.Text = Math.Round(MySPT.Flat(CurStage), 1)
                TXT_FlatLF.Text = Math.Round(MySPT.Flat(CurStage) / MySPT.S, 2)
                ' The flat-load fields, the geotechnical factor-of-safety labels and the
                ' slab-results tab are hidden here first. Only the type cases below turn them back
                ' on, so a switch of support type does not leave them showing.
                TXT_Flat.Visible = False
                TXT_FlatLF.Visible = False
                Label9.Visible = False
                Label15.Visible = False
                LAB_FL2.Visible = False
                LAB_F9.Visible = False
                LAB_F60.Text = Project3D.GeneralInfo.UnitF
                LAB_FSgeoUSED.Visible = False
                LAB_FSgeo.Visible = False
                TAB_SlabResults.Visible = False
                ' Each support type turns on its own set of moment, factor-of-safety and slab
                ' controls. Types with no case keep the defaults set above.
                Select Case MySPT.Type
                    Case SupportType.StandardTieback
                        LAB_FSgeoUSED.Visible = True
                        LAB_FSgeo.Visible = True
                    Case SupportType.ParatieSheetPileLateral, SupportType.ParatieSheetPileVertical, SupportType.ParatieSheetPileVertical2
                        ' The FE maximum is shown only when FEMres is set. Any exception is
                        ' ignored, so the panel keeps its earlier visibility and text.
                        Try
                            If Not MySPT.FEMres Is Nothing Then
                                TXT_TmaxFE.Text = Math.Round(MySPT.SoilReinfResults(CurStage).TmaxFE, Project3D.GeneralInfo.RoundF)
                                PAN_MAX_FE_REACT.Visible = True
                            End If
                        Catch ex As Exception

                        End Try
                    Case SupportType.ConcreteStrut
                        LAB_MxALL.Visible = True
                        LAB_MyALL.Visible = True
                        LAB_MxULT.Visible = True
                        LAB_MyULT.Visible = True
                        TXT_MxALL.Visible = True
                        TXT_MyALL.Visible = True
                        TXT_MxULT.Visible = True
                        TXT_MyULT.Visible = True
                        LAB_M2.Visible = True
                        LAB_M3.Visible = True
                        LAB_M4.Visible = True
                        LAB_M5.Visible = True
                        LAB_FS_STRused.Visible = True
                        LAB_FS_STR.Visible = True
                    Case SupportType.WaleHelix
                        LAB_MxALL.Visible = True
                        LAB_MyALL.Visible = True
                        LAB_MxULT.Visible = True
                        LAB_MyULT.Visible = True
                        TXT_MxALL.Visible = True
                        TXT_MyALL.Visible = True
                        TXT_MxULT.Visible = True
                        TXT_MyULT.Visible = True
                        LAB_M2.Visible = True
                        LAB_M3.Visible = True
                        LAB_M4.Visible = True
                        LAB_M5.Visible = True
                        LAB_FS_STRused.Visible = True
                        LAB_FS_STR.Visible = True
                        ' The flat-load fields are shown only for a WaleHelix that is a pile.
                        If MySPT.IsPile Then
                            TXT_Flat.Visible = True
                            TXT_FlatLF.Visible = True
                            Label9.Visible = True
                            Label15.Visible = True
                            LAB_FL2.Visible = True
                            LAB_F9.Visible = True
                        End If
                    ' This type shows only x-axis moment controls, plus the slab-results tab with
                    ' end moments, end shears and their factored values.
                    Case SupportType.UserDefinedStiffness
                        LAB_MxULT.Visible = True
                        LAB_MxALL.Visible = True
                        TXT_MxALL.Visible = True
                        TXT_MxULT.Visible = True
                        LAB_M3.Visible = True
                        LAB_M2.Visible = True
                        LAB_FS_STRused.Visible = True
                        LAB_FS_STR.Visible = True

                        TAB_SlabResults.Visible = True
                        LAB_MUC1.Visible = True
                        TXT_MuC.Visible = True
                        LAB_M12.Visible = True

                        ' Values are rounded to 2 decimals, except uBottom, which uses RoundA. If
                        ' one per-stage read throws, the boxes after it keep their old text.
                        Try
                            TXT_ML.Text = Math.Round(MySPT.ML(CurStage), 2)
                            TXT_MLfactored.Text = Math.Round(MySPT.MLfactored(CurStage), 2)
                            TXT_MR.Text = Math.Round(MySPT.MR(CurStage), 2)
                            TXT_MRfactored.Text = Math.Round(MySPT.MRfactored(CurStage), 2)
                            TXT_VL.Text = Math.Round(MySPT.VL(CurStage), 2)
                            TXT_VLdesign.Text = Math.Round(MySPT.VLfactored(CurStage), 2)
                            TXT_VR.Text = Math.Round(MySPT.VR(CurStage), 2)
                            TXT_VRdesign.Text = Math.Round(MySPT.VRfactored(CurStage), 2)
                            TXT_MuC.Text = Math.Round(MySPT.MCFactored(CurStage), 2)
                            TXT_VcapL.Text = Math.Round(MySPT.VultL(CurStage), 2)
                            TXT_VCapR.Text = Math.Round(MySPT.VultR(CurStage), 2)
                            Label19.Text = Math.Round(MySPT.MxULTtop(CurStage), 2)
                            TXT_Ubotton.Text = Math.Round(MySPT.uBottom(CurStage), Project3D.GeneralInfo.RoundA)
                        Catch ex As Exception

                        End Try
                    ' This case follows the same steps as UserDefinedStiffness, with these
                    ' differences: it hides the bottom-displacement box and its labels, renames
                    ' the two slab tabs, shows the right waler-support panel and also fills
                    ' Rnormal.
                    Case SupportType.RakerHinged
                        LAB_MxULT.Visible = True
                        LAB_MxALL.Visible = True
                        TXT_MxALL.Visible = True
                        TXT_MxULT.Visible = True
                        LAB_M3.Visible = True
                        LAB_M2.Visible = True
                        LAB_FS_STRused.Visible = True
                        LAB_FS_STR.Visible = True

                        TAB_SlabResults.Visible = True
                        LAB_MUC1.Visible = True
                        TXT_MuC.Visible = True
                        LAB_M12.Visible = True
                        TXT_Ubotton.Visible = False
                        Label39.Visible = False
                        LAB_WL1.Visible = False
                        TabPage6.Text = "Moments at ends"
                        TabPage7.Text = "Shears at ends"


                        Panel_WalerSupportR.Visible = True

                        Try
                            TXT_ML.Text = Math.Round(MySPT.ML(CurStage), 2)
                            TXT_MLfactored.Text = Math.Round(MySPT.MLfactored(CurStage), 2)
                            TXT_MR.Text = Math.Round(MySPT.MR(CurStage), 2)
                            TXT_MRfactored.Text = Math.Round(MySPT.MRfactored(CurStage), 2)
                            TXT_VL.Text = Math.Round(MySPT.VL(CurStage), 2)
                            TXT_VLdesign.Text = Math.Round(MySPT.VLfactored(CurStage), 2)
                            TXT_VR.Text = Math.Round(MySPT.VR(CurStage), 2)
                            TXT_VRdesign.Text = Math.Round(MySPT.VRfactored(CurStage), 2)
                            TXT_MuC.Text = Math.Round(MySPT.MCFactored(CurStage), 2)
                            TXT_VcapL.Text = Math.Round(MySPT.VultL(CurStage), 2)
                            TXT_VCapR.Text = Math.Round(MySPT.VultR(CurStage), 2)
                            Label19.Text = Math.Round(MySPT.MxULTtop(CurStage), 2)
                            TXT_Ubotton.Text = Math.Round(MySPT.uBottom(CurStage), Project3D.GeneralInfo.RoundA)
                            TXT_Rnormal.Text = Math.Round(MySPT.Rnormal(CurStage), 2)
                        Catch ex As Exception

                        End Try
                    ' A bearing pile shows the geotechnical factor of safety and only the
                    ' allowable-x moment label. The moment text boxes are hidden here, but
                    ' TXT_MxALL is made visible again in the moment section below.
                    Case SupportType.BearingPile
                        LAB_FSgeoUSED.Visible = True
                        LAB_FSgeo.Visible = True
                        LAB_MxALL.Visible = True
                        LAB_MxULT.Visible = False
                        LAB_MyULT.Visible = False
                        TXT_MxALL.Visible = False
                        TXT_MyALL.Visible = False
                        TXT_MxULT.Visible = False
                        TXT_MyULT.Visible = False
                        LAB_M2.Visible = True
                        LAB_M3.Visible = False
                        LAB_M4.Visible = False
                        LAB_M5.Visible = False
                        LAB_FS_STRused.Visible = True
                        LAB_FS_STR.Visible = True
                    Case Else

                End Select
                ' The structural factor of safety is shown to 3 decimals. When FS_ULT has no value
                ' for this stage, the label keeps its old text.
                Try
                    LAB_FS_STRused.Text = Math.Round(MySPT.FS_ULT(CurStage), 3)
                Catch ex As Exception
                End Try

#Region "Loads to Anchor"

                ' Ground nail wall types skip the capacity and moment section and take the Else
                ' branch below, which fills "N/A".
                If Not MySPT.Type = SupportType.GroundNailWall And Not MySPT.Type = SupportType.GroundNailWallEC Then 'Temporarily hide irrelevant results for GNW
                    TXT_PallSTR.Text = Math.Round(MySPT.PallSTR(CurStage), RoundF)
                    TXT_PultSTR.Text = Math.Round(MySPT.PultSTR(CurStage), RoundF)
                    TXT_Pall.Text = Math.Round(MySPT.Pall(CurStage), RoundF)
                    TXT_Pult.Text = Math.Round(MySPT.Pult(CurStage), RoundF)
                    ' Tiebacks and the three Paratie sheet-pile types show both geotechnical
                    ' capacities. The geotechnical factor of safety is shown only when
                    ' WallIndexEnd is negative.
                    If MySPT.Type = SupportType.StandardTieback Or MySPT.Type = SupportType.ParatieSheetPileLateral Or MySPT.Type = SupportType.ParatieSheetPileVertical2 Or MySPT.Type = SupportType.ParatieSheetPileVertical Then
                        TXT_PallGEO.Text = Math.Round(MySPT.PallGEO(CurStage), RoundF)
                        TXT_PultGEO.Text = Math.Round(MySPT.PultGEO(CurStage), RoundF)
                        If MySPT.WallIndexEnd < 0 Then
                            Try 'Avoid code failure at newly created anchor with cleared results
                                LAB_FSgeoUSED.Text = Math.Round(MySPT.FS_GEO(CurStage), 3)
                            Catch ex As Exception
                            End Try
                        End If
                    ElseIf MySPT.Type = SupportType.WaleHelix And MySPT.IsPile Then
                        ' A WaleHelix that is a pile takes this branch even if it is also
                        ' connected to a heel block. A WaleHelix that is connected to a heel block
                        ' but is not a pile shows only the allowable geotechnical capacity.
                        TXT_PallGEO.Text = Math.Round(MySPT.PallGEO(CurStage), RoundF)
                        TXT_PultGEO.Text = Math.Round(MySPT.PultGEO(CurStage), RoundF)
                    ElseIf MySPT.Type = SupportType.WaleHelix And MySPT.IsConnectedToHeelBlock Then
                        TXT_PallGEO.Text = Math.Round(MySPT.PallGEO(CurStage), RoundF)
                    ElseIf MySPT.Type = SupportType.BearingPile Then
                        TXT_PallGEO.Text = Math.Round(MySPT.PallGEO(CurStage), RoundF)
                        TXT_PultGEO.Text = Math.Round(MySPT.PultGEO(CurStage), RoundF)
                    Else
                        ' Every other type has no geotechnical capacity, so both boxes read "N/A".
                        TXT_PallGEO.Text = "N/A"
                        TXT_PultGEO.Text = "N/A"
                    End If
#End Region

#Region "Moments at anchor relationship"
                    ' Strut, wale and bearing-pile types show moments about both axes.
                    ' UserDefinedStiffness and RakerHinged show only x moments. All other types
                    ' show "N/A" in every moment box.
                    Select Case MySPT.Type
                        Case SupportType.ConcreteStrut, SupportType.WaleHelix, SupportType.BearingPile
                            TXT_MxALL.Text = Math.Round(MySPT.MxALL(CurStage), RoundM)
                            TXT_MyALL.Text = Math.Round(MySPT.MyALL(CurStage), RoundM)
                            TXT_MxULT.Text = Math.Round(MySPT.MxULT(CurStage), RoundM)
                            TXT_MyULT.Text = Math.Round(MySPT.MyULT(CurStage), RoundM)
                            TXT_MxALL.Visible = True
                        Case SupportType.UserDefinedStiffness, SupportType.RakerHinged
                            TXT_MxULT.Text = Math.Round(MySPT.MxULT(CurStage), RoundM)
                            TXT_MxALL.Text = Math.Round(MySPT.MxALL(CurStage), RoundM)
                            TXT_MyALL.Text = "N/A"
                            TXT_MyULT.Text = "N/A"
                        Case Else
                            TXT_MxULT.Text = "N/A"
                            TXT_MxALL.Text = "N/A"
                            TXT_MyALL.Text = "N/A"
                            TXT_MyULT.Text = "N/A"
                    End Select
#End Region
                    Try
                        ' The stress check is shown to 3 decimals. If reading it fails, the box
                        ' keeps its old value.
                        TXT_StressCheck.Text = Math.Round(MySPT.StressCheck(CurStage), 3)
                    Catch ex As Exception

                    End Try

                Else
                    ' The axial loads are written again here with the same values as at the top of
                    ' the method, and every other capacity and moment box reads "N/A".
                    TXT_Paxial.Text = Math.Round(MySPT.Fx(CurStage), 1)
                    TXT_PaxialLF.Text = Math.Round(MySPT.Fx(CurStage) / MySPT.S, 1)
                    TXT_PallSTR.Text = "N/A"
                    TXT_PallGEO.Text = "N/A"
                    TXT_PultSTR.Text = "N/A"
                    TXT_PultGEO.Text = "N/A"
                    TXT_StressCheck.Text = "N/A"
                    TXT_Pall.Text = "N/A"
                    TXT_Pult.Text = "N/A"
                    TXT_MxULT.Text = "N/A"
                    TXT_MxALL.Text = "N/A"
                    TXT_MyALL.Text = "N/A"
                    TXT_MyULT.Text = "N/A"
                    LAB_FSgeoUSED.Text = "N/A"
                End If
                ' The calculation texts are replaced only when they are set for this stage.
                ' Otherwise the boxes keep the text of whatever was shown before.
                If Not MySPT.CapGEOcalc(CurStage) Is Nothing Then TXT_GeoCalc.Text = MySPT.CapGEOcalc(CurStage)
                If Not MySPT.CapSTRcalc(CurStage) Is Nothing Then TXT_STR_Calc.Text = MySPT.CapSTRcalc(CurStage)

                ' For a tieback that does not end on a wall (WallIndexEnd < 0), a structural
                ' ultimate capacity below the geotechnical one raises the warning. For example,
                ' STR 400 and GEO 450 show it. This method only ever makes the label visible and
                ' never hides it.
                If MySPT.Type = SupportType.StandardTieback Then
                    If MySPT.WallIndexEnd < 0 Then
                        If MySPT.PultSTR(CurStage) < MySPT.PultGEO(CurStage) Then
                            LAB_Warnings.Visible = True
                            LAB_Warnings.Text = "Warning: Ultimate geotechnical tieback capacity > Ultimate structural capacity. EC standards recommend GEO<STR."
                            LAB_Warnings.ForeColor = Color.Black
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        ' This step is outside the results Try, so it runs for every call, whether or not results
        ' exist.
        SLAB_EffectI.Value = MySPT.MomentEffective
        Try
            ' Any error from the Paratie status update is ignored.
            UpdateStatusParatie()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Items are appended to whatever CBX_HeelBlocks already holds. Each entry is "index: name",
    ''' for example "0: HB1", so the list position matches the heel block's index in DS.HeelBlocks.
    ''' </summary>
    Private Sub UpdateHeelBlocks(ByRef DS As DesignSection)
        ' With no heel blocks, the connect check box and the combo box are disabled, and a single
        ' placeholder item is added.
        If DS.HeelBlocks.Count = 0 Then
            CHK_ConnectToHeelBlock.Enabled = False
            CBX_HeelBlocks.Items.Add("No heelblocks")
            CBX_HeelBlocks.Enabled = False
        Else
            For IndexHB As Integer = 0 To DS.HeelBlocks.Count - 1
                CBX_HeelBlocks.Items.Add(CStr(IndexHB) & ": " & DS.HeelBlocks.Item(IndexHB).Name)
            Next IndexHB
        End If

    End Sub

    ''' <summary>
    ''' Blank and non-numeric text are rejected, and so is any value below zero, such as "-0.4".
    ''' Zero is accepted.
    ''' </summary>
    Private Sub ValidatePositiveNumber(ByVal sender As Object)
        ' Text is read late-bound from sender, so any control with a Text property can be passed.
        ' A blank field fails before the numeric test runs.
        If sender.Text.Length = 0 Then _
               Throw New Exception("This is a required field")
        Dim IsNum As Boolean = IsNumeric(CStr(sender.Text))
        If IsNum = False Then _
            Throw New Exception("Enter a numeric value")

        ' The check below parses the text only after IsNumeric has passed, so CDbl cannot fail on
        ' non-numeric input here.
        If IsNum = True Then
            If CDbl(sender.Text) < 0 Then _
                Throw New Exception("Enter a positive value")
        End If
    End Sub

    ''' <summary>
    ''' Unlike ValidatePositiveNumber, this sets a blank field to "0" in the control itself and
    ''' accepts it. Negative numbers pass, and there is no range check.
    ''' </summary>
    Private Sub ValidateNumber(ByVal sender As Object)
        If sender.Text.Length = 0 Then sender.Text = "0"
        Dim IsNum As Boolean = IsNumeric(CStr(sender.Text))
        If IsNum = False Then _
            Throw New Exception("Enter a numeric value")
    End Sub

    ''' <summary>
    ''' Clears the error icon once TXT_X passes validation.
    ''' </summary>
    Private Sub TXT_X_Validated(sender As Object, e As EventArgs) Handles TXT_X.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' Checks the X coordinate. The range limits come from the form fields MyXmin and MyXmax, and
    ''' the test is applied only when OptionLimitX is set and TXT_X is enabled.
    ''' </summary>
    Private Sub TXT_X_Validating(sender As Object, e As CancelEventArgs) Handles TXT_X.Validating
        Try
            ValidateNumber(sender)
            Dim Xcheck As Double = sender.Text
            ' Z is read from TXT_Z to find the wall's X limits at that elevation. If Z is not
            ' numeric, the conversion error is reported on the X box.
            Dim ZCheck As Double = TXT_Z.Text
            ' When the support's wall uses an RT_Wall, Find_RT_Xlimits_AtEL is called with that
            ' wall, Z and the MyXmin/MyXmax fields before the range test reads those fields.
            If MySP.WallIndex >= 0 AndAlso
                Project3D.DesignSections(nSectionCur).Staging(MySP.WallIndex).MyWall.UseRT_Wall Then
                Dim CurWall As RT_Wall = Project3D.DesignSections(nSectionCur).RT_Wal(MySP.WallIndex)
                Find_RT_Xlimits_AtEL(CurWall, ZCheck, MyXmin, MyXmax)
            End If
            If TXT_X.Enabled Then
                ' Both bounds are inclusive. With limits 0 and 10, X = 10 is accepted and X =
                ' 10.01 is rejected with a message showing both limits to 2 decimals.
                If OptionLimitX AndAlso (Xcheck < MyXmin Or Xcheck > MyXmax) Then
                    Throw New Exception("X must be between " & CStr(Math.Round(MyXmin, 2)) & " & " & CStr(Math.Round(MyXmax, 2)))
                End If
            End If


        Catch ex As Exception
            ' Cancelling keeps focus in the box until the value passes, and the message is shown
            ' through ErrorProvider1.
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Clears the error icon once TXT_Z passes validation.
    ''' </summary>
    Private Sub TXT_Z_Validated(sender As Object, e As EventArgs) Handles TXT_Z.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' Checks Z against the form's MyZmin and MyZmax, both inclusive. The test runs only while
    ''' TXT_Z is enabled, and unlike the X check it has no option flag.
    ''' </summary>
    Private Sub TXT_Z_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Z.Validating
        Try
            ValidateNumber(sender)
            Dim Xcheck As Double = sender.Text
            If TXT_Z.Enabled Then
                If Xcheck < MyZmin Or Xcheck > MyZmax Then
                    Throw New Exception("Zmust be between " & CStr(Math.Round(MyZmin, 2)) & " & " & CStr(Math.Round(MyZmax, 2)))
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Clears the error icon once TXT_S passes validation.
    ''' </summary>
    Private Sub TXT_S_Validated(sender As Object, e As EventArgs) Handles TXT_S.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' Spacing must be a non-blank number that is zero or more. After that, it is compared with
    ''' typical minimums for the unit system and the selected support type (index 0 or 1). A value
    ''' below the minimum only prompts the user: answering No keeps the value, and validation still
    ''' passes.
    ''' </summary>
    Private Sub TXT_S_Validating(sender As Object, e As CancelEventArgs) Handles TXT_S.Validating
        Try
            ValidatePositiveNumber(sender)
            ' Xcheck holds the value as typed, so setting sender.Text in one prompt does not
            ' change the comparison in the next. For example, with English units, index 0 and S =
            ' 3, the user is asked whether to use 5 ft.
            Dim Xcheck As Double = sender.Text
            If Project3D.DesignSections(nSectionCur).MyInfo.UnitSystem = SystemUnitType.English Then
                If Xcheck < (5) And (CBX_SupportType.SelectedIndex = 0) Then
                    Dim chk As MsgBoxResult
                    chk = MsgBox("NOTE: Typical tieback spacing >= 5 ft " & vbNewLine &
                                 "Do you want to use 5 ft?", vbYesNo)

                    If chk = vbYes Then sender.Text = 5
                End If
                If Xcheck < (10) And (CBX_SupportType.SelectedIndex = 1) Then

                    Dim chk As MsgBoxResult
                    chk = MsgBox("NOTE: Typical strut spacing >= 10 ft " & vbNewLine &
                                 "Do you want to use 10 ft?", vbYesNo)

                    If chk = vbYes Then sender.Text = 10
                End If
            Else
                ' Metric minimums are 1.5 m for index 0 and 3 m for index 1. For example, S = 2
                ' with index 1 asks whether to use 3 m.
                If Xcheck < (1.5) And (CBX_SupportType.SelectedIndex = 0) Then
                    Dim chk As MsgBoxResult
                    chk = MsgBox("NOTE: Typical tieback spacing >= 1.5 m " & vbNewLine &
                                 "Do you want to use 1.5?", vbYesNo)
                    If chk = vbYes Then sender.Text = 1.5
                End If
                If Xcheck < (3) And (CBX_SupportType.SelectedIndex = 1) Then

                    Dim chk As MsgBoxResult
                    chk = MsgBox("NOTE: Typical strut spacing >= 3 m" & vbNewLine &
                                 "Do you want to use 3m?", vbYesNo)

                    If chk = vbYes Then sender.Text = 3
                End If
            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Clears the error icon once TXT_Lfree passes validation.
    ''' </summary>
    Private Sub TXT_Lfree_Validated(sender As Object, e As EventArgs) Handles TXT_Lfree.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

End Class
#End If
