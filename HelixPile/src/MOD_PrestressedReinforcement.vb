''' <summary>Prestressing bars of the project (Project3D_Deep.PrestressedReinforcements).</summary>
Module MOD_PrestressedReinforcement

    Public Class PrestressedReinforcement
        ''' <summary>Bar name, diameter and area (section units).</summary>
        Public R As MOD_Concrete.Rebar
        ''' <summary>User (initial) strain of the bar, passed to RebarPositioned.Euser.</summary>
        Public E As Double
        ''' <summary>Ultimate tensile force of one bar (force units).</summary>
        Public Pu As Double

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            ModifyUnits_Rebar(R, U, DoRound)
            Pu *= U.F
            If DoRound Then Pu = Math.Round(Pu, U.rF)
        End Sub

        ''' <summary>
        ''' Fills P3.PrestressedReinforcements with the threaded bars of ASTM A722 Type II
        ''' (fpu = 150 ksi): 1, 1¼, 1⅜, 1¾ and 2½ in, in the units of unit system MyU.
        ''' </summary>
        Public Shared Sub SetDefault(ByRef MyU As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim Din() As Double = {1.0, 1.25, 1.375, 1.75, 2.5}
            Dim Ain() As Double = {0.85, 1.25, 1.58, 2.62, 5.16}
            Dim Nm() As String = {"1 in", "1 1/4 in", "1 3/8 in", "1 3/4 in", "2 1/2 in"}
            Dim kD As Double = 1.0, kF As Double = 1.0
            If MyU <> 1 AndAlso ModMain.UnitConvert IsNot Nothing AndAlso MyU - 1 <= ModMain.UnitConvert.GetUpperBound(0) Then
                kD = ModMain.UnitConvert(0).Dx / ModMain.UnitConvert(MyU - 1).Dx
                kF = ModMain.UnitConvert(0).F / ModMain.UnitConvert(MyU - 1).F
            End If
            P3.PrestressedReinforcements.Clear()
            For i As Integer = 0 To Din.Length - 1
                Dim B As New PrestressedReinforcement
                B.R.Name = Nm(i) : B.R.D = Din(i) * kD : B.R.Ast = Ain(i) * kD ^ 2 : B.R.Standard = 1
                B.Pu = 150.0 * Ain(i) * kF
                P3.PrestressedReinforcements.Add(B)
            Next
        End Sub
    End Class

End Module
