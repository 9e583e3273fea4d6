' Stores tension and compression curves set by inputStoneColumn and prints them as one
' ElasticMultiLinear line to file number 1, which must already be open.
Option Strict Off
Imports System.Math
Imports DeepEx

Public Class StoneColumnMultiLinear : Inherits material
    Dim TensionV As MOD_HelicalPileResults.PYresponse
    Dim CompressionV As MOD_HelicalPileResults.PYresponse

    Public Overrides Sub inputStoneColumn(TensionValues As Object,
CompressionValues As Object)
        TensionV = TensionValues
        CompressionV = CompressionValues
    End Sub

    Public Overrides Sub printmaterial(id As Object)
        Dim strain As String = " -strain  "
        Dim stress As String = " -stress  "
        ' Compression points are negated in reverse order: compression y 1, 2 then tension y 1, 2
        ' print as -2 -1 1 2.
        For i = 1 To CompressionV.P.Length
            strain += "  " & -CompressionV.y(CompressionV.P.Length - i)
            stress += "  " & -CompressionV.P(CompressionV.P.Length - i)
        Next
        For i = 1 To TensionV.P.Length
            strain += "  " & TensionV.y(i - 1)
            stress += "  " & TensionV.P(i - 1)
        Next
        PrintLine(1, "uniaxialMaterial ElasticMultiLinear " & id & strain & stress)
    End Sub

End Class
