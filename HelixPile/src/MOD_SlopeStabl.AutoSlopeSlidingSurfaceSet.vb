Partial Module MOD_SlopeStabl

    Partial Public Class AutoSlopeSlidingSurfaceSet

        ''' <summary>
        ''' Runs this set's automatic search on its own section, soils and boring (the threaded form of
        ''' SlidingSurface.AnalyzeCurrentSlidingSet): the surface-following search when FollowSurface
        ''' (steep ground), else the standard one; the critical surface goes to SF. Calculated is set
        ''' when it ends, also on an error, so CheckForThreadCalcsToFinish does not wait forever.
        ''' </summary>
        Public Sub Follow(ByVal FollowSurface As Boolean)
            Dim Alert As System.Windows.Forms.TextBox = Nothing
            Dim Scratch As MOD_ScratchWriter.ScratchWriter = Nothing
            Dim Worked As Boolean = False
            Dim IndxView As Integer = If(MyGlobalSlideSets Is Nothing, -1, MyGlobalSlideSets.IndexOf(Me))
            Try
                If FollowSurface Then
                    MySur.AnalyzeSlopeStabilityAutoSpecificFollowSurface(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, Alert, UserSoilCase1,
                                                                         DS.UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, Scratch, Worked,
                                                                         MOD_3D_Project.Project3D, CustomSL1, CustomSL2, IndxView)
                Else
                    MySur.AnalyzeSlopeStabilityAutoSpecific(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, Alert, UserSoilCase1,
                                                            DS.UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, Scratch, Worked,
                                                            MOD_3D_Project.Project3D, CustomSL1, CustomSL2, IndxView)
                End If
            Finally
                Calculated = True
            End Try
        End Sub

    End Class
End Module
