' Applies building surcharge to the soil reinforcement at stage MyN: each building active in that
' stage has its non-null footings collected and passed to the line-footing surcharge routine, one
' call per building.
Partial Module MOD_Supports
    Partial Public Class Support
        ''' <summary>
        ''' Building surcharge on the soil reinforcement: the footings of every building active in
        ''' stage MyN are placed like the project's line footings (SoilReinf_LineFootingsSur).
        ''' </summary>
        Public Shared Sub SoilReinf_BuildingsSur(ByRef MyN As Integer, ByRef BL As List(Of MOD_Buildings.Building), ByRef R As SoilReinforcementStageResult, ByRef MyW As WallResults,
                                                 ByRef Xwall As Double, ByRef Ywall As Double, ByRef ST As Stage,
                                                 ByRef MyU As Integer, ByRef MySoils As List(Of Soil),
                                                 ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep, ByRef Hexc As Double, UseFavorableFactor As Boolean)
            If BL Is Nothing Then Exit Sub
            For Each B As MOD_Buildings.Building In BL
                ' Buildings with no footings or no activity flags are skipped.
                If B.Foot Is Nothing OrElse B.IsActive Is Nothing OrElse B.IsActive.Length = 0 Then Continue For
                ' Math.Min clamps the stage index, so later stages reuse the last flag; with 3
                ' flags and MyN = 5, index 2 is read.
                If Not B.IsActive(Math.Min(MyN, B.IsActive.GetUpperBound(0))) Then Continue For
                Dim FL As New List(Of Footing)
                For Each F As Footing In B.Foot
                    ' Null footings are dropped so the line-footing routine never receives them.
                    If F IsNot Nothing Then FL.Add(F)
                Next
                ' All other arguments pass through unchanged.
                SoilReinf_LineFootingsSur(MyN, R, FL, MyW, Xwall, Ywall, ST, MyU, MySoils, DS, tempUserCode, MyWi, P3, Hexc, UseFavorableFactor)
            Next
        End Sub
    End Class
End Module
