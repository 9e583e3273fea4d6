' Edits an EmbankmentTemplate through a two-column grid built by reflection. Each Params row names
' a public field, shows its current value and keeps its FieldInfo in the row's Tag. OK converts
' every cell back to its field's type and writes only when all of them convert, then refreshes
' SOIL_TAG from the chosen soil index. The constructor blocks in ShowDialog, so getVals is
' meaningful only after it returns.
Imports System.Reflection
''' <summary>
''' Geometry of an embankment / breakwater template used by the 2D wizard: one row per parameter
''' of the EmbankmentTemplate. Shows itself from the constructor; OK writes the rows into the
''' template and getVals returns True, Cancel leaves it untouched.
''' </summary>
Public Class FRM_EmbankmentTemplate
    Private T As EmbankmentTemplate
    Private GetValsB As Boolean
    ' Field name and caption; lengths in project length units, slopes as V and H parts.
    Private Shared ReadOnly Params(,) As String = {
        {"NAME", "Name"},
        {"TYPE", "Type (0 two slopes, 1 breakwater single, 2 breakwater two slopes with berm, 3 with flat segment)"},
        {"IsRevetment", "Revetment"},
        {"TOP_WIDTH", "Top width"},
        {"SPECIFY_TOP_EL", "Specify top elevation"},
        {"TOP_EL", "Top elevation"},
        {"SLOPE_LEFT_V", "Left slope, vertical part"},
        {"SLOPE_LEFT_H", "Left slope, horizontal part"},
        {"SLOPE_RIGHT_V", "Right slope, vertical part"},
        {"SLOPE_RIGHT_H", "Right slope, horizontal part"},
        {"SOIL_INDEX", "Fill soil (index in soil list)"},
        {"SubGradeElevationMode", "Subgrade: 0 = initial stage surface, 1 = user elevation"},
        {"SubgradeElevation", "Subgrade elevation"},
        {"UseWall", "Use crown wall"},
        {"Wall_Height", "Wall height"},
        {"WALL_Thick", "Wall thickness"},
        {"WallEmbedBelowBase", "Wall embedment below base"},
        {"SPECIFY_TOE_ON_LEFT", "Toe berm on left"},
        {"TOE_BERM_WIDTH", "Toe berm width"},
        {"TOE_BERM_HEIGHT", "Toe berm height"},
        {"TOE_BERM_SLOPE", "Toe berm slope (H:1V)"},
        {"qSur", "Distributed surcharge"}}

    Friend Sub New(ByRef Template As EmbankmentTemplate)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        T = Template
        Try
            LAB_Units.Text = "Lengths in " & Project3D.GeneralInfo.UnitL & ", surcharge in " & Project3D.GeneralInfo.UnitS
        Catch ex As Exception
        End Try
        For i As Integer = 0 To Params.GetUpperBound(0)
            ' Each Params name must match a public field exactly; otherwise GetField gives Nothing
            ' and F.FieldType throws.
            Dim F As FieldInfo = GetType(EmbankmentTemplate).GetField(Params(i, 0))
            Dim n As Integer = DGV_Params.Rows.Add(Params(i, 1), Nothing)
            ' Boolean fields get a check box cell, so the value read back on OK is a Boolean.
            If F.FieldType Is GetType(Boolean) Then DGV_Params.Rows(n).Cells(1) = New DataGridViewCheckBoxCell
            DGV_Params.Rows(n).Cells(1).Value = F.GetValue(T)
            DGV_Params.Rows(n).Tag = F
        Next
        Me.ShowDialog()
    End Sub

    Public Function getVals() As Boolean
        Return GetValsB
    End Function

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        DGV_Params.EndEdit()
        Dim V As New List(Of Object)
        For Each R As DataGridViewRow In DGV_Params.Rows
            Dim F As FieldInfo = R.Tag
            Try
                ' An empty cell becomes "", which fails for numeric fields and is reported. Text
                ' fields accept it. Numbers parse in the current culture, so "2,5" reads as 2.5
                ' where the comma is the decimal sign.
                V.Add(Convert.ChangeType(If(R.Cells(1).Value, ""), F.FieldType, Globalization.CultureInfo.CurrentCulture))
            Catch ex As Exception
                MsgBox("Invalid value for: " & CStr(R.Cells(0).Value), MsgBoxStyle.Exclamation, Me.Text)
                DGV_Params.CurrentCell = R.Cells(1)
                Exit Sub
            End Try
        Next
        ' Writing starts only after every row has converted, so one bad value leaves the template
        ' untouched. V(i) belongs to row i because both follow the Params order.
        For i As Integer = 0 To V.Count - 1
            CType(DGV_Params.Rows(i).Tag, FieldInfo).SetValue(T, V(i))
        Next
        ' An index outside the soil list leaves SOIL_TAG as it was.
        If T.SOIL_INDEX >= 0 AndAlso T.SOIL_INDEX < Project3D.Soils.Count Then T.SOIL_TAG = Project3D.Soils(T.SOIL_INDEX).TAG
        GetValsB = True
        Me.Hide()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Hide()
    End Sub
End Class
