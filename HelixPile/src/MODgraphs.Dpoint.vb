Partial Module MODgraphs

    ''' <summary>
    ''' A point of a line or surface in model units. A Structure: arrays of it are usable right
    ''' after ReDim, and assigning one point to another variable copies X and Y.
    ''' </summary>
    Public Structure Dpoint
        Public X As Double
        Public Y As Double
        ''' <summary>Hit-test path of the point in the current view; Nothing until first built.</summary>
        Public DetectPath As MOD_NewDrawingFunctions.DetectionPath
    End Structure

End Module
