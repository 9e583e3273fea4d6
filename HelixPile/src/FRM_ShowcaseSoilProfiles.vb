' Lists the soils of a given profile by name and shows the selected soil's fitted parameters,
' converted to the project's display units. The constructor fills the list and selects the first
' entry, which fires the selection handler so the labels are filled before the dialog opens. With
' no soils the form is hidden and no dialog is shown. OK hides the form rather than closing it.
Imports SoilParametersGeneration

Public Class FRM_ShowcaseSoilProfiles
    Dim SoilProf As New ProjectInputForGpt
    Dim Uconv As UnitConversion

    Friend Sub New(ByRef SoilProfile As ProjectInputForGpt)
        SoilProf = SoilProfile
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        generatesoilprofile()
        ' When there are soils the constructor opens the dialog modally, so creating the form blocks
        ' until it is hidden or closed.
        If SoilsList.Items.Count > 0 Then Me.ShowDialog()
    End Sub
    Private Sub generatesoilprofile()
        SoilsList.Items.Clear()
        For Each SoilNow In SoilProf.Soils
            SoilsList.Items.Add(SoilNow.Name)
        Next
        If SoilsList.Items.Count > 0 Then
            SoilsList.SelectedIndex = 0
        Else : Me.Hide()
        End If
    End Sub

    Private Sub SoilsList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SoilsList.SelectedIndexChanged
        For Each SoilNow In SoilProf.Soils
            ' Soils are matched by name, and Exit For stops at the first match, so with duplicate
            ' names only the first soil's values are ever shown.
            If SoilNow.Name = SoilsList.Items(SoilsList.SelectedIndex) Then
                Dim uni = 2
                Dim g#
                ' Converter input 1 is picked only when GammaTot parses and exceeds 50: 120 gives
                ' 1, while 18 or unparsable text gives 2.
                If Double.TryParse(SoilNow.SoilTrain_out.GammaTot, g) AndAlso g > 50 Then uni = 1
                Uconv = DetermineUnitConvertor(uni, Project3D.GeneralInfo.UnitSystem)
                TP_LBL_Name.Text = SoilNow.Name
                TP_LBL_Type.Text = SoilNow.Type
                TP_LBL_Description.Text = SoilNow.Description
                TP_LBL_E_SOIL.Text = ReturnModifiedUnitString(SoilNow.SoilTrain_out.E_soil, Uconv.S, Uconv.rS, Project3D.GeneralInfo.UnitS)
                ' The check ignores case and looks only at the start of the type, so "Clay, silty"
                ' shows SU and every other type shows N/A.
                If SoilNow.Type.ToLower.StartsWith("clay") Then
                    TP_LBL_SU.Text = ReturnModifiedUnitString(SoilNow.SoilTrain_out.SU, Uconv.c, Uconv.rc, Project3D.GeneralInfo.UnitC)
                Else : TP_LBL_SU.Text = "N/A"
                End If
                ' A factor of 1 leaves Phi unconverted, so it is only rounded to two decimals.
                TP_LBL_PHI.Text = ReturnModifiedUnitString(SoilNow.SoilTrain_out.Phi, 1, 2, " deg")
                TP_LBL_Cohesion.Text = ReturnModifiedUnitString(SoilNow.SoilTrain_out.Cohesion, Uconv.c, Uconv.rc, Project3D.GeneralInfo.UnitC)
                TP_LBL_GammaTot.Text = ReturnModifiedUnitString(SoilNow.SoilTrain_out.GammaTot, Uconv.g, Uconv.rg, Project3D.GeneralInfo.UnitDS)
                TP_LBL_MFactor.Text = ReturnModifiedUnitString(SoilNow.SoilTrain_out.MFactor, 1, 3, " ")
                TP_LBL_FittedSoilRatio.Text = ReturnModifiedUnitString(SoilNow.FittedSoilRatio, 1, 3, " ")
                Exit For
            End If
        Next
    End Sub
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        Me.Hide()
    End Sub

    Private Function ReturnModifiedUnitString(ByRef val As String, ByRef conv As Double, ByRef iROUND As Integer, ByRef UnitVal As String) As String
        ' Text that does not parse is returned unchanged. Otherwise it is scaled, rounded and
        ' suffixed: "2.5" with conv 2, rounding 2 and " deg" becomes "5" plus a space plus " deg".
        ReturnModifiedUnitString = val
        Dim x#
        If Double.TryParse(val, x) Then
            x = x * conv
            ReturnModifiedUnitString = Math.Round(x, iROUND) & " " & UnitVal
        End If
    End Function

End Class
