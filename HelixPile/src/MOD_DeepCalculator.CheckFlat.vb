' Tests whether the ground surface on one side is level from X onward by taking the height at X
' from Y_Surface and comparing it exactly with the relevant points of SurfaceL or SurfaceR.
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_SVE
Imports HelixPile.MOD_3D_Project

Partial Module MOD_DeepCalculator

    Public Function CheckFlat(MyN As Integer, ByRef ST As Stage, MySide As Integer, X As Double, ByRef MyW As WallInstance, ByRef P3 As Project3D_Deep) As Boolean
        Dim I As Integer
        ' Reference height; each checked point must equal it exactly, so any tiny difference means
        ' not flat.
        Dim MyY As Double = Y_Surface(MyN, X, ST, MyW, P3, False)

        Dim Result As Boolean = True

        Select Case MySide
            Case Is = -1 'grunt med minste X
                ' Only points at or right of X count; with X=5 and points at 3, 6, 8, just 6 and 8
                ' are compared.
                For I = ST.SurfaceL.GetUpperBound(0) To 0 Step -1
                    If ST.SurfaceL(I).X >= X Then
                        If ST.SurfaceL(I).Y <> MyY Then
                            Result = False
                            ' Leaving the Select stops at the first mismatch.
                            Exit Select
                        End If
                    End If
                Next

            Case 1   'grunt med største X
                Dim MySizeR = ST.SurfaceR.GetUpperBound(0)
                For I = 0 To MySizeR
                    If ST.SurfaceR(I).X <= X Then
                        If ST.SurfaceR(I).Y <> MyY Then
                            Result = False
                            Exit For
                        End If
                    End If
                Next
        End Select

        ' Any MySide besides -1 or 1 skips both checks and returns True.
        Return Result

    End Function

End Module
