''' <summary>
''' Wraps a Windows Forms timer whose millisecond interval is set at construction. StartTimer and
''' StopTimer control it, and each tick calls SampleProcedure, which is empty.
''' </summary>
Public Class renderingTimer
    'this calss allows creating whatever timer is desired
    Friend WithEvents xtimer As System.Windows.Forms.Timer

    Public Sub New(ByVal TickValue As Integer)

        xtimer = New Timer
        xtimer.Interval = TickValue

    End Sub

    Public Sub StartTimer()

        xtimer.Start()

    End Sub

    Public Sub StopTimer()

        xtimer.Stop()

    End Sub

    Private Sub Timer_Tick() Handles xtimer.Tick

        SampleProcedure()

    End Sub

    Private Sub SampleProcedure()


    End Sub

End Class
