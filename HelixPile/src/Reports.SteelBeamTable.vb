Partial Module Reports
    ''' <summary>
    ''' Report table of steel sections, S(column, row) with W the column widths: row 0 names, row 1
    ''' units, then one row per beam of BM with its position (Internal) and properties.
    ''' </summary>
    Public Sub GenerateSteelBeamTable(ByRef S(,) As String, ByRef W() As Integer, ByRef BM As List(Of SteelBeam), ByRef Internal As List(Of String), ByRef MyI As ProjectInformation)
        W = New Integer() {100, 55, 40, 40, 40, 40, 40, 45, 45, 45, 45, 40, 40, 40, 45}
        Dim nR As Integer = If(BM Is Nothing, 0, BM.Count)
        ReDim S(14, nR + 1)
        Dim head() As String = {"Section", "Position", "D", "bf", "tw", "tf", "A", "Ixx", "Sxx", "Zxx", "Iyy", "rx", "ry", "Fy", "W"}
        Dim unit() As String = {"Name", "", MyI.UnitD, MyI.UnitD, MyI.UnitD, MyI.UnitD, MyI.UnitA, MyI.UnitI, MyI.UnitSxx, MyI.UnitSxx, MyI.UnitI, MyI.UnitD, MyI.UnitD, MyI.UnitFy, MyI.UnitWL}
        For c As Integer = 0 To 14
            S(c, 0) = head(c)
            S(c, 1) = If(unit(c) = "" OrElse c = 0, unit(c), "(" & unit(c) & ")")
        Next
        For i As Integer = 0 To nR - 1
            Dim B As SteelBeam = BM(i), r As Integer = i + 2
            S(0, r) = If(B.DES <> "", B.DES, B.Section)
            S(1, r) = If(Internal IsNot Nothing AndAlso i < Internal.Count, Internal(i), "")
            Dim v() As Double = {B.D, B.bf, B.tw, B.tf, B.A, B.Ixx, B.Sxx, B.Zxx, B.Iyy, B.rX, B.rY, B.Fy, B.W}
            For c As Integer = 0 To 12
                S(c + 2, r) = Math.Round(v(c), If(c >= 4 AndAlso c <= 8, 1, 2)).ToString
            Next
        Next
    End Sub
End Module
