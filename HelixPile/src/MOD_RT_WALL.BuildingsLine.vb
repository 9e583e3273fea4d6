' Vertical loads of 3D buildings spread onto a retaining-wall line (the building counterpart of Calc_RT_LineFootingsSur).
Partial Module MOD_RT_WALL
    ''' <summary>
    ''' For every building active at stage MyN, spreads the vertical load of each of its active footings onto RT line R
    ''' with Calc_RT_Line_FootingSur, in the same band as Calc_RT_LineFootingsSur (half the excavation depth Hexc, at least 1).
    ''' </summary>
    Public Sub Calc_RT_Line_BuildingsSur(ByRef MyN As Integer, ByRef BL As List(Of MOD_Buildings.Building), ByRef R As RT_Line, ByRef MyW As WallResults,
                                         ByRef Xwall As Double, ByRef Ywall As Double, ByRef ST As Stage, ByRef MyU As Integer, ByRef MySoils As List(Of Soil),
                                         ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep,
                                         ByRef Hexc As Double, ByVal UseFavorableFactor As Boolean)
        If BL Is Nothing OrElse BL.Count = 0 Then Exit Sub
        Dim YPLUS As Double = Math.Max(Hexc * 0.5, 1)
        For Each B In BL
            Try
                If B.Foot Is Nothing OrElse Not B.IsActive(MyN) Then Continue For
                For Each FT As Footing In B.Foot
                    If FT IsNot Nothing AndAlso FT.IsActive(MyN) Then Calc_RT_Line_FootingSur(MyN, R, FT, MyW, Xwall, MyW.RES.y, ST, MyU, DS, tempUserCode, YPLUS, YPLUS, MyWi, P3, UseFavorableFactor)
                Next
            Catch ex As Exception
            End Try
        Next
    End Sub
End Module
