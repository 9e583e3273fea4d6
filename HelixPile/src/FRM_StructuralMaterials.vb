' Declares the form's state: eight unsized StructuralMaterial arrays, a String array, five Integer
' arrays and a temporary file path, all Nothing until assigned, plus a public Boolean flag
' (initially False) and a public directory string.
Partial Public Class FRM_StructuralMaterials
    Dim STM_Steel() As StructuralMaterial
    Dim STM_Conc() As StructuralMaterial
    Dim STM_Rebar() As StructuralMaterial
    Dim Msteel() As StructuralMaterial
    Dim MSnames() As String

    Dim Mconc() As StructuralMaterial
    Dim Mrebar() As StructuralMaterial
    Dim Muser() As StructuralMaterial
    Dim Mwood() As StructuralMaterial

    Dim MCindex() As Integer
    Dim MSindex() As Integer
    Dim MRindex() As Integer
    Dim MUindex() As Integer
    Dim MWindex() As Integer
    Dim tempDataFile As String


    Public GetVals As Boolean
    Public SteelWorldDir As String
End Class
