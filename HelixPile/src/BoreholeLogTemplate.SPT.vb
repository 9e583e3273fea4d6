' SPT axis of the borehole log graph columns (AddMultipleColumnGraph, AddColumnGraphSPT_RQD).
Partial Module MOD_BoreholeLogTemplate
    Partial Public Class BoreholeLogTemplate
        ''' <summary>
        ''' Adds an N(SPT) axis to c.Axes: the samples' NSPT readings at their mid depths (sample data,
        ''' subtype NSPT, as MOD_BoreholeLog draws them), fixed from 0 to 100 with the values shown.
        ''' </summary>
        Public Sub AddSPTgraphToColumn(ByRef c As BoreholeColumn)
            Dim _Ai As New BoreholeColumnAxisSetting
            _Ai.Type = constructs.BoreholeLogGraphicGlobalSettings.Enums.BLTgraphType.SampleData
            _Ai.SubType = constructs.BoreholeLogGraphicGlobalSettings.Enums.BLTgraphSubTypeSampleData.NSPT
            _Ai.AutoScale = False
            _Ai.ValMax = 100
            _Ai.ValMin = 0
            _Ai.MajorStep = 10
            _Ai.MinorStep = 5
            _Ai.MarkerStyle = constructs.BoreholeLogGraphicGlobalSettings.Enums.BLTgraphMarkerStleTriaxialEps.Circle
            _Ai.MarkerSize = 8
            _Ai.ShowValue = True
            _Ai.HeaderTitle = "SPT N (blows)"

            c.Axes.Add(_Ai)
        End Sub
    End Class
End Module
