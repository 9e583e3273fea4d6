''' <summary>
''' A modal dialog that edits a SoilParametersGeneration object in place. The constructor loads its
''' settings into the controls, blocks on ShowDialog, then writes the controls back only if OK set
''' GetVals. Both buttons just hide the form, so the constructor resumes after either one.
''' </summary>
Public Class FRM_ForeCastingSettings


    Public GetVals As Boolean

    Friend Sub New(ByRef o As SoilParametersGeneration)

        ' This call is required by the designer.
        InitializeComponent()
        ' similarityMode is one-based and the combo index is zero-based; the save path adds the 1
        ' back.
        CBX_SIM.SelectedIndex = o.similarityMode - 1
        CHK_LimitStrenths.Checked = o.ControlSuWithinToleranceValues
        TXT_TOL.Text = o.ToleranceForSuGoodData
		CHK_AllowOtherPileTypes.Checked = o.AllowOnlyExactPileType
        CHK_LimitDistance.Checked = o.LimitDistance
		Dim shownDist As String = Nothing
		If MOD_3D_Project.Project3D.GeneralInfo.UnitSystem = UnitSystemType.Standard Then
			' Uses the same 1.65 factor as the save path. The shown value is rounded, so an
			' unedited value is kept as stored rather than converted back.
			Dim limdist As Double = Math.Round(o.MaxDistanceKM / 1.65, 0)
			TXT_LimDistance.Text = limdist
			shownDist = TXT_LimDistance.Text
		Else
			TXT_LimDistance.Text = o.MaxDistanceKM
		End If

		CBX_SoilCertainty.SelectedIndex = o.UserCert
        ' Blocks until a button hides the form.
        ShowDialog()


        If Me.GetVals Then


            o.similarityMode = CBX_SIM.SelectedIndex + 1
            o.ControlSuWithinToleranceValues = CHK_LimitStrenths.Checked
            o.ToleranceForSuGoodData = TXT_TOL.Text
            o.AllowOnlyExactPileType = CHK_AllowOtherPileTypes.Checked

			If MOD_3D_Project.Project3D.GeneralInfo.UnitSystem = UnitSystemType.Standard Then
				Dim limdist As Double
				' Saves only edited, parseable text. For example, a stored 40 km shows as 24, and
				' leaving it unchanged keeps 40 rather than 24 × 1.65 = 39.6.
				If TXT_LimDistance.Text <> shownDist AndAlso Double.TryParse(TXT_LimDistance.Text, limdist) Then
					o.MaxDistanceKM = limdist * 1.65
				End If
			ElseIf IsNumeric(TXT_LimDistance.Text) Then
				' Non-numeric text leaves the old value.
				o.MaxDistanceKM = TXT_LimDistance.Text
			End If
            o.LimitDistance = CHK_LimitDistance.Checked
            o.UserCert = CBX_SoilCertainty.SelectedIndex
        End If

    End Sub

	Private Sub CHK_LimitStrenths_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_LimitStrenths.CheckedChanged
		PAN_SU.Visible = CHK_LimitStrenths.Checked
	End Sub

	Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
		getvals = True
		Me.Hide()
	End Sub

	Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
		Me.Hide()
	End Sub

    Private Sub CHK_LimitDistance_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_LimitDistance.CheckedChanged
        PAN_DIST.Visible = CHK_LimitDistance.Checked
    End Sub
End Class
