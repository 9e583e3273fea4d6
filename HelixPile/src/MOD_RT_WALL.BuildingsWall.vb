' Vertical loads of 3D buildings spread onto a retaining wall (the building counterpart of Calc_RT_WallFootingsSur).
Partial Module MOD_RT_WALL
    ''' <summary>
    ''' For every building active at stage MyN, passes its footings to Calc_RT_WallFootingsSur, which
    ''' spreads each active footing's load onto wall R (as Calc_RT_Line_BuildingsSur does for RT lines).
    ''' </summary>
    Public Sub Calc_RT_Wall_BuildingsSur(ByRef MyN As Integer, ByRef BL As List(Of MOD_Buildings.Building), ByRef R As RT_Wall, ByRef MyW As WallResults,
                                         ByRef Xwall As Double, ByRef Ywall As Double, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring,
                                         ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode,
                                         ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)
        If BL Is Nothing OrElse BL.Count = 0 Then Exit Sub
        For Each B In BL
            Try
                If B.Foot Is Nothing OrElse Not B.IsActive(MyN) Then Continue For
                Dim FL As New List(Of Footing)
                For Each FT As Footing In B.Foot
                    If FT IsNot Nothing Then FL.Add(FT)
                Next
                Calc_RT_WallFootingsSur(MyN, R, FL, MyW, Xwall, Ywall, ST, GWT, MyB, MyU, MySoils, DS, tempUserCode, MyWi, P3)
            Catch ex As Exception
            End Try
        Next
    End Sub
End Module
