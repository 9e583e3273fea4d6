Partial Module MOD_Walls
    Partial Public Class Wall
        ''' <summary>Soil-library materials of the wall body and of its grout (MODsoils.GetLibrarySoil).</summary>
        Public WallMaterial_Class As MODsoils.Soil
        Public WallMaterial_GroutClass As MODsoils.Soil
    End Class
End Module
