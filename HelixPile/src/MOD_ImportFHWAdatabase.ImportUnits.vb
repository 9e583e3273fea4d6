' The FHWA deep foundation database is in English units (1), so sections and projects built from
' it use that unit system; dimensions are compared and stored to 3 decimals.
Partial Module MOD_ImportFHWAdatabase
    Public Const ProjectImportBasedUnitSystem As Integer = 1
    Public Const ProjectImportDecimalPlaces As Integer = 3
End Module
