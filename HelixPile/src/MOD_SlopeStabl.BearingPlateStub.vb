Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_Materials

Imports HelixPile.MOD_SlopeStabl.NewSoilLayer

Partial Module MOD_SlopeStabl

    Partial Public Class BearingPlate

    End Class


End Module
