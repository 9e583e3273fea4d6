Partial Module MOD_SoilCodes
    Partial Public Class GeneralCodeMode
        ''' <summary>
        ''' Hands a code mode's structural code indices to every design section (all stages).
        ''' GC is the mode whose settings are passed; Me is used when it is Nothing.
        ''' </summary>
        Public Sub PassCodeSettings(ByRef DS() As MOD_DesignSection.DesignSection, ByVal SupportType As Boolean, ByVal GC As GeneralCodeMode)
            If DS Is Nothing Then Exit Sub
            For Each D As MOD_DesignSection.DesignSection In DS
                PassCodeSettings(D, SupportType, -1, GC)
            Next
        End Sub

        ''' <summary>
        ''' Wall codes go to SteelCodeIndex/ConcCodeIndex/TimberCodeIndex; with SupportType the support
        ''' codes are passed too. The tieback structural factor goes to stage I_Stage of every wall, or
        ''' to all stages when I_Stage is negative.
        ''' </summary>
        Public Sub PassCodeSettings(ByVal D As MOD_DesignSection.DesignSection, ByVal SupportType As Boolean, ByVal I_Stage As Integer, ByVal GC As GeneralCodeMode)
            If GC Is Nothing Then GC = Me
            If D Is Nothing Then Exit Sub
            D.SteelCodeIndex = GC.CodeIndex_Wall_STEEL
            D.MySteelCode = GC.CodeIndex_Wall_STEEL
            D.ConcCodeIndex = GC.CodeIndex_Wall_CONC
            D.TimberCodeIndex = GC.CodeIndex_Timber
            If SupportType Then
                D.MySupportSteelCodeALL = GC.CodeIndex_SupportALL_STEEL
                D.MySupportSteelCodeULT = GC.CodeIndex_SupportULT_STEEL
                D.MySupportConcCodeALL = GC.CodeIndex_SupportALL_CONC
                D.MySupportConcCodeULT = GC.CodeIndex_SupportULT_CONC
            End If
            For Each SH As MOD_StageHolders.StageHolder In D.Staging
                For st As Integer = 0 To SH.S.Count - 1
                    If I_Stage < 0 OrElse st = I_Stage Then
                        SH.S(st).Use_UserTiebackSTRFS = GC.Use_CustomFSallSTRtiebacks
                        SH.S(st).FS_TiebackSTR = GC.FS_TiebackSTR
                    End If
                Next
            Next
        End Sub
    End Class
End Module
