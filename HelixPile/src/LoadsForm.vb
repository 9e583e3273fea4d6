''' <summary>
''' Codes of the voice-command words that the load and water handlers (HandleSetSlope,
''' HandleSetWaterLevel) look for in MyVoiceCommandActionResult.MyReasonActs: the ActionItem values
''' of MOD_DeepEX_ReasonChoices for the sides, the elevation and the initial water level.
''' </summary>
Public Class LoadsForm
    Public Class AcScrH
        Public Class Word
            Public ReadOnly ID As Integer
            Public Sub New(ByVal Code As Integer)
                ID = Code
            End Sub
        End Class
        Public Shared ReadOnly Left As New Word(ReasonChoices.Item_Left)
        Public Shared ReadOnly Right As New Word(ReasonChoices.Item_Right)
        Public Shared ReadOnly Both As New Word(ReasonChoices.Item_Center)
        Public Shared ReadOnly Elevation As New Word(ReasonChoices.Item_Elevation)
        ''' <summary>The initial (stage 0) water level, which the water handler sets as side 2.</summary>
        Public Shared ReadOnly UnitW As New Word(ReasonChoices.Item_InitialWaterElevation)
        ''' <summary>A value in degrees: the next free dimension code after Item_StickUp, which no
        ''' voice choice lists, so slopes are taken as gradients.</summary>
        Public Shared ReadOnly AngleD As New Word(ReasonChoices.Item_StickUp - 1)
    End Class
End Class
