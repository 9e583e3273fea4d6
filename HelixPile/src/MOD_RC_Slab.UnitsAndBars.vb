Partial Module MOD_RC_Slab
    Partial Public Class Slab_RC
        ''' <summary>
        ''' Converts spans, the slab's own sections, its bar table and the design actions (moments in
        ''' M units, shears in F units, as reported), then rebuilds the corner points from Lx, Ly.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            Lx *= U.L
            Ly *= U.L
            If DoRound Then
                Lx = Math.Round(Lx, U.rL)
                Ly = Math.Round(Ly, U.rL)
            End If
            If Sections IsNot Nothing Then
                For Each S As Slab_Section In Sections
                    If S IsNot Nothing Then S.ModifyUnits(U, DoRound)
                Next
            End If
            If Slab_Reinf IsNot Nothing Then
                For Each R As Slab_Reinforcement In Slab_Reinf
                    If R IsNot Nothing Then R.ModifyUnits(U, DoRound)
                Next
            End If
            ModMain.UnitsConvertArray(Mx, U.M, U.rM, DoRound)
            ModMain.UnitsConvertArray(Myy, U.M, U.rM, DoRound)
            ModMain.UnitsConvertArray(Vx, U.F, U.rF, DoRound)
            ModMain.UnitsConvertArray(Vy, U.F, U.rF, DoRound)
            Pass_Points()
        End Sub

        ''' <summary>
        ''' Rebuilds the bar table Slab_Reinf from the provided spacings of section 0. Two-way slabs
        ''' (Type = Two_way) get main bars both ways; one-way slabs get main bars along MainDirection
        ''' and secondary bars across. Main bars include the bent-up (broken) sets when
        ''' UseBrokenBars is True; ACI designs pass False and get straight bars.
        ''' </summary>
        Public Sub Pass_To_SlabReinforcements(ByVal UseBrokenBars As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim n1, n2, n3, n4, n5, n6 As Integer
            Dim nFull As Integer = -1, nFull_prev As Integer = -1
            Dim dFull, dFull_prev As Double
            Dim S_edgeX, S_edgeY As Double
            Slab_Reinf = Nothing
            Dim mainX As Boolean = (Type = Two_way) OrElse MainDirection = X_dir
            Dim mainY As Boolean = (Type = Two_way) OrElse MainDirection = Y_dir
            If mainX Then
                If UseBrokenBars Then
                    Pass_to_slabReinf_X_dir(n1, n2, n3, nFull, nFull_prev, S_edgeY, MyI)
                Else
                    Pass_to_slabReinf_X_dir_NoBrokenReinforcement(n1, n2, n3, nFull, nFull_prev, S_edgeY, MyI)
                End If
            Else
                dFull = nFull : dFull_prev = nFull_prev
                Pass_secondary_SlabReinf_Xdir(dFull, dFull_prev, S_edgeY, MyI)
                nFull = CInt(dFull) : nFull_prev = CInt(dFull_prev)
            End If
            If mainY Then
                If UseBrokenBars Then
                    Pass_to_slabReinf_Y_dir(n4, n5, n6, nFull, nFull_prev, S_edgeX, MyI)
                Else
                    Pass_to_slabReinf_Y_dir_NoBrokenReinforcement(n4, n5, n6, nFull, nFull_prev, S_edgeX, MyI)
                End If
            Else
                dFull = nFull : dFull_prev = nFull_prev
                Pass_secondary_SlabReinf_Ydir(dFull, dFull_prev, S_edgeX, MyI)
                nFull = CInt(dFull) : nFull_prev = CInt(dFull_prev)
            End If
            If Slab_Reinf Is Nothing Then ReDim Slab_Reinf(0) : Slab_Reinf(0) = New Slab_Reinforcement
        End Sub
    End Class
End Module
