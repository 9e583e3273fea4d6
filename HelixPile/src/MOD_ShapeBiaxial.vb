''' <summary>Plan shape of a design section (DesignSection.ShapeType): plane strain, rectangular box, circular shaft.</summary>
Public Module MOD_ShapeBiaxial
    Public Enum STR_SectionShape
        Plane = 0
        Rectangle = 1
        Circle = 2
    End Enum
End Module
