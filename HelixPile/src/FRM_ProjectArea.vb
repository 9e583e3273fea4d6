''' <summary>
''' Name and coordinate type of a project area outline drawn on the map. Shows itself from the
''' constructor; getVals is True when the area is accepted. UseTurkish shows Turkish captions.
''' </summary>
Public Class FRM_ProjectArea
    Private Area As MOD_ProjectAreas.ProjectArea
    Private GetValsB As Boolean

    Friend Sub New(ByRef MyArea As MOD_ProjectAreas.ProjectArea, ByVal UseTurkish As Boolean)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        Area = MyArea
        If UseTurkish Then
            Me.Text = "Proje alanı" : LAB_Name.Text = "Ad" : LAB_Type.Text = "Koordinat tipi"
            BTN_OK.Text = "Tamam" : BTN_Cancel.Text = "İptal"
            CBX_Type.Items.Add("Enlem / boylam") : CBX_Type.Items.Add("Proje koordinatları")
        Else
            CBX_Type.Items.Add("Longitude / latitude") : CBX_Type.Items.Add("Project coordinates")
        End If
        TXT_Name.Text = Area.Name
        ' Any type other than TYPE_PROJ selects the first entry, so pressing OK then stores
        ' TYPE_LONG_LAT for it.
        CBX_Type.SelectedIndex = If(Area.Type = MOD_ProjectAreas.ProjectArea.TYPE_PROJ, 1, 0)
        Dim nG As Integer = 0, nP As Integer = 0
        Try
            ' If reading a list throws, the count assigned before the failure is kept and the
            ' others stay 0; the label shows the larger count.
            nG = Area.Perimeter.PT_GLOBAL.Count : nP = Area.Perimeter.PT.Count
        Catch ex As Exception
        End Try
        LAB_Points.Text = If(UseTurkish, "Nokta sayısı: ", "Outline points: ") & Math.Max(nG, nP)
        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' False after Cancel or closing the window, since only BTN_OK_Click sets GetValsB.
    ''' </summary>
    Public Function getVals() As Boolean
        Return GetValsB
    End Function

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        ' A blank or all-space name keeps the existing name instead of clearing it.
        If TXT_Name.Text.Trim <> "" Then Area.Name = TXT_Name.Text.Trim
        Area.Type = If(CBX_Type.SelectedIndex = 1, MOD_ProjectAreas.ProjectArea.TYPE_PROJ, MOD_ProjectAreas.ProjectArea.TYPE_LONG_LAT)
        GetValsB = True
        Me.Hide()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Hide()
    End Sub
End Class
