''' <summary>
''' Explains when a pile segment can be tapered (shown when the user ticks the taper box of a
''' segment that cannot taper). The caller shows it.
''' </summary>
Public Class FRM_TaperedInstructions
    Public Sub New()
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        TXT_Instructions.Text = "A tapered segment changes linearly from the section of the segment above it to its own section." & vbCrLf & vbCrLf &
            "To taper a segment:" & vbCrLf &
            "1. The segment must not be the first (top) segment of the pile." & vbCrLf &
            "2. The segment and the segment above it must both have a section assigned." & vbCrLf &
            "3. Both sections must be of the same kind: both steel pipe sections, or both of the same tapered-capable section type." & vbCrLf & vbCrLf &
            "Assign the sections first, then tick the tapered box of the lower segment."
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Me.Close()
    End Sub
End Class
