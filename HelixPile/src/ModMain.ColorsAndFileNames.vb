Partial Module ModMain
    Private ReadOnly SeriesColorList As Color() = {Color.Blue, Color.Red, Color.Green, Color.DarkOrange, Color.Purple, Color.Brown,
        Color.Teal, Color.Magenta, Color.Olive, Color.Navy, Color.Maroon, Color.DarkCyan}

    ''' <summary>The program's series colour for item index (borings, soil lines), repeating after 12.</summary>
    Public Function GetSystemColor(ByVal index As Integer) As Color
        Return SeriesColorList(Math.Abs(index) Mod SeriesColorList.Length)
    End Function

    ''' <summary>The name with every character not allowed in a file name replaced by "_".</summary>
    Public Function CleanFileName(ByVal name As String) As String
        If name Is Nothing Then Return ""
        For Each c As Char In IO.Path.GetInvalidFileNameChars()
            name = name.Replace(c, "_"c)
        Next
        Return name.Trim()
    End Function
End Module
