Namespace CalnotoCad
Public Class classDisplayState

    Friend maxZoomFactor As Double
    Friend minZoomFactor As Double
    Sub New()
        ' Default zoom range is 0.1 to 40.
        setZoomBounds(0.1, 40)
    End Sub

    ''' <summary>
    ''' Stored as given with no ordering check, so callers must pass the minimum first.
    ''' </summary>
    Friend Sub setZoomBounds(ByVal _zmin As Double, ByVal _zmax As Double)
        minZoomFactor = _zmin
        maxZoomFactor = _zmax
    End Sub


    Friend textscale As Double = 1
    Friend flagDrawTopoPoints As Boolean = True
    Friend flagDrawTopoPointsHT As Boolean = True

    Friend currentDate As Date = Nothing 'as defined by user.

    Friend inclinometerDeltaAngle As Double = 0 'applies to toolstrip user coord for inclinometer base.


    Friend fixedInclinometerScale As Boolean = True
    Friend fixedInclinometerSizeFactor As Double = 5
    Friend baseInclinometerSize = 2
    Friend inclinometerGraphPenWidth = 2

    Friend flag_onPan As Boolean = False 'allows system to save savetime on refreshing.
End Class

End Namespace
