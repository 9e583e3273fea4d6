Partial Module MOD_ImportDingo
    ' The Excel importer reads the same Dingo tables as the text importer and shares its extractors.
    Partial Public Class DingoExcelImporter
        Inherits DingoImporter
    End Class
End Module
