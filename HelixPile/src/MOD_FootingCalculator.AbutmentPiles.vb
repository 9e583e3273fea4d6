Imports System.Math
Partial Module MOD_FootingCalculator

    Partial Public Class FootingCalculator

        ''' <summary>
        ''' Lateral pressures on wall Windex (MyW/MyWi) from the piles of the abutment (RT wall)
        ''' ImpactFromWallIndex in stage MyN. The axial compression of each active pile (its computed
        ''' load, or its ultimate capacity when DS.PileAbutmentPileMODE is ULT) is applied as a
        ''' vertical point load at two thirds of the pile length below its head (Terzaghi and Peck
        ''' equivalent-depth idealisation of a friction pile) and spread to the wall with the
        ''' project's footing routines (Boussinesq/Mindlin point load, Calculate_Footing_Sx_Wall).
        ''' The plan offset of battered piles is neglected. Tension piles add nothing.
        ''' </summary>
        Public Shared Sub CalculateAbutmentPileEffectsOnWall(ByRef RT As MOD_RT_WALL.RT_Wall, ByRef ST As MOD_StageClass.Stage, ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                                                             ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer,
                                                             ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef ImpactFromWallIndex As Integer, ByRef Windex As Integer,
                                                             ByRef MySoils As List(Of MODsoils.Soil), ByRef MyW As MOD_WallResults.WallResults, ByRef MyWi As WallInstance,
                                                             ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If RT Is Nothing OrElse RT.Piles Is Nothing OrElse RT.Piles.Count = 0 Then Exit Sub
            'load factor as for a permanent footing load of the stage's code
            Dim LF As Double = 1.0#
            Try
                If ST.SoilCode_Use OrElse ST.UseMultipleCodes Then LF = tempUserCode.S(SoilCase1).F_LP
            Catch ex As Exception
            End Try
            If UseStandardFactorB Then LF = StandardFactor
            Dim UseULT As Boolean = (DS.PileAbutmentPileMODE = MOD_DesignSection.DesignSection.PileAbutmentPileMODE_ULT)
            For i As Integer = 0 To RT.Piles.Count - 1
                Dim HP As MOD_Helical.Helical_Pile = RT.Piles(i).MyPile.MyPile
                If HP.IsActive Is Nothing OrElse HP.IsActive.Length = 0 OrElse Not HP.IsActive(Min(MyN, HP.IsActive.GetUpperBound(0))) Then Continue For
                Dim R As HelicalPileResults = Nothing
                Try
                    R = RT.MyResults.PileRES(i)
                Catch ex As Exception
                End Try
                If R Is Nothing Then R = RT.Piles(i).MyPile.MyRes
                Dim Pz As Double = 0
                Try
                    Dim n As Integer = Min(MyN, R.Fx.GetUpperBound(0))
                    Pz = If(UseULT, R.Pult(n), R.Fx(n))
                Catch ex As Exception
                End Try
                If Pz <= 0 Then Continue For
                Dim L As Double = HP.GetLength
                Dim D As Double = 0
                Try
                    D = HP.GetDiameterBasic(0, P3)
                Catch ex As Exception
                End Try
                If D <= 0 Then D = 0.01 * Max(L, 1)
                Dim F As New MOD_Footings.Footing(False)
                F.Name = "Abutment pile " & HP.Name
                F.RedimStages(MyN, False)
                F.Shape = MOD_Footings.Footing.Shape_Rect
                F.Bx = D : F.By = D : F.Dx = D / 10 : F.Dy = D / 10 : F.nMin = 2 : F.Dyw = 1
                F.x = HP.X : F.y = HP.Y
                F.z = HP.Z - 2.0# / 3.0# * L * Abs(Sin(HP.Angle * PI / 180))
                F.IsSurface = False
                F.IsActive(MyN) = True
                F.TreatAsPointLoad(MyN) = True
                F.P(MyN) = Pz
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbTab & "Abutment " & ImpactFromWallIndex & " pile " & HP.Name & ": P= " & Round(Pz, 3) & " at z= " & Round(F.z, 3) & ", LF= " & LF & " on wall " & Windex)
                Try
                    MOD_DeepCalculator.DeepCalculatorSimple.Calculate_Footing_Sx_Wall(F, MyN, ST, MyW, False, DS, LF, MyWi, MyScratch, P3)
                Catch ex As Exception
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbTab & "Abutment pile " & HP.Name & " not applied: " & ex.Message)
                End Try
            Next
        End Sub

    End Class
End Module
