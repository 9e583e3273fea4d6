' Stores a bin's plan position and dimensions and derives its bottom elevation by subtracting the
' stacked heights from z2.
Imports System.Data.OleDb
Imports Microsoft.Office.Interop.Word
Imports HelixPile.Geometry
Public Class bin
    Public id As Integer

    Public x, y As Double
    Public diameter As Double
    Public height As Double
    Public rw, rmin, roof, lmcone As Double
    Public z2 As Double ' top elevation of the bin


    Public Function bottomZ()
        bottomZ = z2 - rmin - lmcone - height - roof
    End Function
End Class
