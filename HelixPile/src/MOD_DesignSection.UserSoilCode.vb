' Holds DesignSection members that reconcile code selections and build a working soil code for a
' stage. Return_CurrentUserSoilCode picks a user code index from stage 0's multiple-code list.
' Return_TempUserCode fills a General_SoilCode from either the stage's single soil code or that
' user code, then scales it by the selected consequence factor. ReturnWallFS_STR runs both to get
' a wall structural factor. The remaining methods align steel codes, copy deadman factors to the
' right wall, and decide whether a concrete code may be swapped for its related code.
Option Explicit On

Imports System.Collections.Generic
Imports System.Linq

Partial Module MOD_DesignSection

    Partial Public Class DesignSection


        ''' <summary>
        ''' When the allowable and ultimate steel codes differ and the allowable one is EC3, the
        ''' ultimate code is set to match; otherwise both stay as they are. Example: ALL = 3 (EC3),
        ''' ULT = 1 gives ULT = 3.
        ''' </summary>
        Public Sub ExamineCodeCompatibility()
            If Me.MySupportSteelCodeALL <> Me.MySupportSteelCodeULT Then
                If SteelCodes(MySupportSteelCodeALL).IsEC3code Then
                    Me.MySupportSteelCodeULT = MySupportSteelCodeALL
                End If
            End If
        End Sub
        ''' <summary>
        ''' Only runs with a right wall; Staging(1) receives Staging(0)'s values. The loop is
        ''' inclusive of GetNumberOfStages, so each wall needs GetNumberOfStages + 1 stage entries.
        ''' </summary>
        Public Sub PassDeadmanImpactFactorsToBothWalls()
            'for each stage
            If Me.UseRightWall Then
                For i = 0 To Me.GetNumberOfStages
                    Me.Staging(1).S(i).DeadManInteractionFactor = Me.Staging(0).S(i).DeadManInteractionFactor
                    Me.Staging(1).S(i).UsePassiveInteractionFactor = Me.Staging(0).S(i).UsePassiveInteractionFactor
                Next
            End If
        End Sub
        ''' <summary>
        ''' Returns ConcCodeIndex1 unchanged unless every check passes, in which case it returns the
        ''' concrete code's RelevantCodeIndex. Neither ByRef argument is reassigned.
        ''' </summary>
        Public Function ExamineIfServiceConcreteCodeCanBeApplied(ByRef ConcCodeIndex1 As Integer, ByRef UserCodeIndex1 As Integer) As Integer

            Dim output As Integer = ConcCodeIndex1
            Dim SoilCodeIndex1 As Integer = -1

            Dim i As Integer
            Try


                ' A swap is only considered for a code that has a related opposite code and is not
                ' allowable.
                If ConcreteCodes(ConcCodeIndex1).HasRelevantOppositeCode And Not ConcreteCodes(ConcCodeIndex1).IsAllowable Then
                    SoilCodeIndex1 = ConcreteCodes(ConcCodeIndex1).RelevantCodeIndex

                Else
                    Return output

                End If


                ' In multiple-code mode, a non-service user code keeps the original code; a
                ' service one goes on to the stage checks.
                If Me.Staging(0).S(0).UseMultipleCodes Then
                    'if the user code is service state
                    If UserSoilCodes(UserCodeIndex1).S(0).IsService Then
                        If SoilCodeIndex1 >= 0 Then
                            'note that the check actualy does not use actually  the soil code
                            'from the user code
                        End If
                    Else
                        Return output
                    End If

                End If

                'loop through the stages
                For i = 0 To Me.GetNumberOfStages
                    ' Index 0 fails the > 0 test, so stages that use soil code 0 never block the
                    ' swap.
                    If Me.Staging(0).S(i).SoilCode_Use And Me.Staging(0).S(i).SoilCode_Index > 0 Then
                        If Not SoilCodes(Me.Staging(0).S(i).SoilCode_Index).S(Me.Staging(0).S(i).SoilCode_Case).IsService Then
                            'not service
                            Return output

                        End If
                    End If
                Next

                ' Reached only when no stage has an active non-service soil code case.
                Return SoilCodeIndex1
            Catch ex As Exception
            End Try

            ' Any exception also ends here and keeps the original code.
            Return output

        End Function
        ''' <summary>
        ''' The stage number is clamped to the last stage but not checked against negative values.
        ''' If neither branch applies, tempUserCode holds only the case cloned from SoilCodes(0),
        ''' and its pile factor lists are not rebuilt.
        ''' </summary>
        Public Sub Return_TempUserCode(ByRef i2 As Integer, ByRef SoilCodeIndex1 As Integer, ByRef tempUserCode As General_SoilCode)
            ',"tempUserCode" as general Soilcode
            '"i2" is the stage number
            'this stores the current soilcode in tempUserCode
            'also can be used with multiple codes

            Dim i As Integer
            Dim J As Integer


            ' A new object is created when the caller passes Nothing; because the parameter is
            ' ByRef, the caller receives it.
            If tempUserCode Is Nothing Then
                tempUserCode = New General_SoilCode
            End If

            'reset the temp user code
            tempUserCode.ResetCases(0)
            ' Gives the code a defined case 0 even when neither branch below runs.
            tempUserCode.S(0) = SoilCodes(0).S(0).Clone
            ' Example: i2 = 10 with 6 stages reads stage 6.
            Dim st As Integer = Math.Min(i2, Me.GetNumberOfStages)

            If Me.Staging(0).S(st).SoilCode_Use And Not Me.Staging(0).S(st).UseMultipleCodes Then
                'use only one soil code

                tempUserCode.Name = SoilCodes(Me.Staging(0).S(st).SoilCode_Index).Name

                ' The case within the soil code comes from the stage's SoilCode_Case.
                tempUserCode.S(0) = SoilCodes(Me.Staging(0).S(st).SoilCode_Index).S(Me.Staging(0).S(st).SoilCode_Case).Clone
                ' If copying fails, PileR keeps whatever entries were added before the exception.
                Try
                    tempUserCode.PileR.Clear()
                    For Each pile As PileResistanceFactors In SoilCodes(Me.Staging(0).S(st).SoilCode_Index).PileR
                        tempUserCode.PileR.Add(pile.Clone)
                    Next


                Catch ex As Exception

                End Try

                Try
                    tempUserCode.PileR_AASHTO.Clear()
                    'tempuserCodePileR_AASHTO need to be cleared because there is a function to transfer from old to new in moddeadman...I should remove that for stability
                    For j = 0 To SoilCodes(Me.Staging(0).S(st).SoilCode_Index).PileR_AASHTO.Count - 1
                        ' Each AASHTO entry is a new object filled by CopyTo, so tempUserCode's
                        ' list holds its own instances.
                        tempUserCode.PileR_AASHTO.Add(New Pile_ResistaceFactorsAASHTO)
                        SoilCodes(Me.Staging(0).S(st).SoilCode_Index).PileR_AASHTO(j).CopyTo(tempUserCode.PileR_AASHTO(j))
                    Next


                Catch ex As Exception

                End Try


                tempUserCode.ConsequenceFactors = ConsequenceFactor.CloneList(SoilCodes(Me.Staging(0).S(st).SoilCode_Index).ConsequenceFactors)
                tempUserCode.ConsequenceFactorType = SoilCodes(Me.Staging(0).S(st).SoilCode_Index).ConsequenceFactorType

            ElseIf Me.Staging(0).S(st).UseMultipleCodes And Me.Staging(0).S(st).Mult_Codes(SoilCodeIndex1) Then
                'MULTIPLE CODE staging and specific soil code
                tempUserCode.S(0) = UserSoilCodes(SoilCodeIndex1).S(0).Clone
                Try
                    ' User codes in multiple-code mode always get F_LPfavor = 1.0, overriding the
                    ' cloned value.
                    tempUserCode.S(0).F_LPfavor = 1.0
                    '  can be only one of the many user codes (case 0)
                    J = UserSoilCodes(SoilCodeIndex1).PileR.Count - 1
                    tempUserCode.Name = UserSoilCodes(SoilCodeIndex1).Name
                    tempUserCode.PileR.Clear()
                    For i = 0 To J
                        tempUserCode.PileR.Add(UserSoilCodes(SoilCodeIndex1).PileR(i).Clone)
                    Next
                Catch ex As Exception

                End Try
                Try
                    J = UserSoilCodes(SoilCodeIndex1).PileR_AASHTO.Count - 1
                    tempUserCode.PileR_AASHTO.Clear()
                    For i = 0 To J
                        tempUserCode.PileR_AASHTO.Add(New Pile_ResistaceFactorsAASHTO)
                        UserSoilCodes(SoilCodeIndex1).PileR_AASHTO(i).CopyTo(tempUserCode.PileR_AASHTO(i))
                    Next
                Catch ex As Exception

                End Try

                tempUserCode.ConsequenceFactors = ConsequenceFactor.CloneList(UserSoilCodes(SoilCodeIndex1).ConsequenceFactors)
                tempUserCode.ConsequenceFactorType = UserSoilCodes(SoilCodeIndex1).ConsequenceFactorType
            End If
            'apply consequence factors
            'be sure that they have been read properly
            If Me.ConsequenceIndex >= 0 AndAlso Not tempUserCode.ConsequenceFactors Is Nothing Then
                ' The consequence index must fall within the factor list; otherwise no scaling
                ' happens.
                If Me.ConsequenceIndex <= tempUserCode.ConsequenceFactors.Count - 1 Then
                    Select Case tempUserCode.ConsequenceFactorType
                        ' The resistance path passes the factor to the case and to AASHTO factors,
                        ' and divides PileR by it. Example: PhiFactor 0.9 multiplies PileR by 1 /
                        ' 0.9 ≈ 1.111.
                        Case eConsequenceFactorType.ResistanceFactor
                            'sia resistances
                            Dim ResFact As Double = tempUserCode.ConsequenceFactors(Me.ConsequenceIndex).PhiFactor
                            SoilCodeCaseAdjustPHIresistances(tempUserCode.S(0), ResFact)
                            PileResistanceFactors.MultiplyListByFactors(tempUserCode.PileR, 1 / ResFact)
                            Pile_ResistaceFactorsAASHTO.AdjustListFactors(tempUserCode.PileR_AASHTO, ResFact)
                        Case eConsequenceFactorType.LoadFactor
                            'Eurocode
                            Dim LoadFact = tempUserCode.ConsequenceFactors(Me.ConsequenceIndex).PhiFactor
                            ' The load factor scales only the maximum loads.
                            tempUserCode.S(0).multiplyMaxLoads(LoadFact)

                        ' The action factor also scales F_DriveEarth; LoadFactor does not.
                        Case eConsequenceFactorType.ActionFactor
                            'Caltrans
                            Dim LoadFact As Double = tempUserCode.ConsequenceFactors(Me.ConsequenceIndex).PhiFactor
                            tempUserCode.S(0).multiplyMaxLoads(LoadFact)
                            tempUserCode.S(0).F_DriveEarth *= LoadFact
                    End Select


                End If
            End If

        End Sub
        ''' <summary>
        ''' j is always 0, so only stage 0's MultCode list is read. Returns the UserCodeIndex of the
        ''' first entry with UseCode set. Returns 0 when multiple codes are off, no entry is set, or
        ''' an exception occurs.
        ''' </summary>
        Public Function Return_CurrentUserSoilCode() As Integer
            Dim i As Integer
            Dim j As Integer

            Dim SoilCodeIndex1 As Integer = 0
            Try


                i = 0
                If Me.Stages(i).UseMultipleCodes Then
                    j = 0
                    For i = 0 To Me.Stages(j).MultCode.Count - 1
                        j = 0
                        If Me.Stages(j).MultCode(i).UseCode Then
                            ' dont consider the default value
                            j = 0
                            SoilCodeIndex1 = Me.Stages(j).MultCode(i).UserCodeIndex

                            Exit For

                        End If
                    Next
                End If
            Catch ex As Exception

            End Try
            Return SoilCodeIndex1
        End Function
        ''' <summary>
        ''' Same result as Return_CurrentUserSoilCode.
        ''' </summary>
        Public Function Return_UserCodeIndex() As Integer
            'alias
            Return Me.Return_CurrentUserSoilCode
        End Function
        ''' <summary>
        ''' Starts at 1.0, takes the stage's FS_STR_Wall when UseWallFS is set, then the code's
        ''' F_Wall when the code's UseWallFS is set. Example: stage 1.5 and code 1.2 gives 1.2.
        ''' </summary>
        Public Function ReturnWallFS_STR(ByRef i As Integer) As Double
            Dim output As Double = 1.0
            If Me.Staging(0).S(i).UseWallFS Then
                output = Me.Staging(0).S(i).FS_STR_Wall
            End If

            Dim tempUserCode As General_SoilCode = New General_SoilCode
            Dim s1 As Integer = Return_CurrentUserSoilCode()
            ' s1 indexes Mult_Codes and UserSoilCodes in the multiple-code branch of
            ' Return_TempUserCode.
            Me.Return_TempUserCode(i, s1, tempUserCode)
            If tempUserCode.S(0).UseWallFS Then
                output = tempUserCode.S(0).F_Wall
            End If

            Return output
        End Function
    End Class

End Module
