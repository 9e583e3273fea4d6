''' <summary>
''' Pairs a section id with an angle for one pier component.
''' </summary>
Public Class piercomponent

    Public sectionId As Integer
    Public angle As Double

End Class
