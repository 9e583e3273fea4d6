''' <summary>A labelled tick on a secondary graph axis: position x and its text val.</summary>
Public Structure XtextVal
    Public x As Double
    Public val As String
End Structure
