''' <summary>
''' A modal start dialog that picks a country case from toggle buttons and applies it through
''' GetFirstCountrySettings. Pressing OK reads the toggles, sets GetVals and hides the form. Cancel
''' only hides it.
''' </summary>
Public Class FRM_StartSettings

    Public CountryCase As Integer
    Public GetVals As Boolean
    Private OptModifyUnits As Boolean

    Public Sub New(ByRef OptModifyUnitsB As Boolean)
        ' Dies ist erforderlich für den Designer.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        OptModifyUnits = OptModifyUnitsB

        ' ShowDialog blocks until a button handler hides the form, so callers can read GetVals and
        ' CountryCase as soon as New returns.
        ShowDialog()

    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        Call GetSettings(OptModifyUnits)
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        ' GetVals stays False, so the caller keeps its settings.
        Me.Hide()
    End Sub

    Private Sub GetSettings(ByRef OptModifyUnits As Boolean)
        ' The checks have no Else, so the last pressed toggle wins. If none is pressed,
        ' CountryCase keeps its earlier value, which starts at 0.
        If TOG_Default.Pressed Then CountryCase = -1
        If TOG_USA.Pressed Then CountryCase = 0
        If TOG_CAN.Pressed Then CountryCase = 1
        If TOG_EC7.Pressed Then CountryCase = 2
        If TOG_DE.Pressed Then CountryCase = 3
        If TOG_GBR.Pressed Then CountryCase = 4
        If TOG_ITA.Pressed Then CountryCase = 5
        If TOG_FR.Pressed Then CountryCase = 6
        If TOG_TR.Pressed Then CountryCase = 7
        If TOG_GR.Pressed Then CountryCase = 8
        If TOG_SG.Pressed Then CountryCase = 9
        If TOG_KR.Pressed Then CountryCase = 10
        If TOG_BS5950.Pressed Then CountryCase = 12
        If TOG_AU.Pressed Then CountryCase = 13
        Call GetFirstCountrySettings(CountryCase, OptModifyUnits, Project3D)

    End Sub

End Class
