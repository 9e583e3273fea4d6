''' <summary>
''' Asks for the unit system of the project and converts the whole model when it changes
''' (ModifyUnitsNew, then the default rebars). Shows itself from the constructor; GetVals is False
''' when the user cancels.
''' </summary>
Public Class FRM_UnitsChange
    Public GetVals As Boolean
    Public UnitSystem As Integer

    Public Sub New(ByVal CurrentUnitSystem As Integer)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        UnitSystem = CurrentUnitSystem
        ' 1 = US, 2 = Metric: list index = UnitSystem - 1.
        CBX_Units.SelectedIndex = Math.Max(0, Math.Min(CBX_Units.Items.Count - 1, CurrentUnitSystem - 1))
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Dim NewU As Integer = CBX_Units.SelectedIndex + 1
        If NewU <> UnitSystem Then
            Try
                ModifyUnitsNew(UnitSystem - 1, NewU - 1, UnitConvert, True, Project3D.DesignSections, True)
                SetUpAllDefaultRebars(Project3D.Rebars, Project3D.GeneralInfo, Project3D)
            Catch ex As Exception
                MsgBox("Unit conversion failed: " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                Exit Sub
            End Try
            UnitSystem = NewU
        End If
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Hide()
    End Sub
End Class
