Partial Module MOD_SoilCodes

    Partial Public Class PileResistanceFactors
        ''' <summary>
        ''' Set indices in a code's PileR list as the helical checks read them: the base (bearing)
        ''' factor from set 0, the shaft factor in compression from set 2 (as Return_FS_ShaftHelical).
        ''' </summary>
        Public Const BASE As Integer = 0
        Public Const COMPRESSION As Integer = 2

        ''' <summary>Deep copy: name, options and every combination.</summary>
        Public Function Clone() As PileResistanceFactors
            Dim P As New PileResistanceFactors(-1) With {.Name = Name, .OptionUseSoilTypeSet = OptionUseSoilTypeSet, .PileType = PileType}
            If PileRcombs IsNot Nothing Then
                For Each c In PileRcombs
                    P.PileRcombs.Add(c.Clone)
                Next
            End If
            Return P
        End Function
    End Class

End Module
