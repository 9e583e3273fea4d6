' Clears the calculated state of design sections and keeps linked sections in step with their
' parent. A design section can link to a parent through LinkToDesignSection and LinkIndex, and the
' link helpers collect those relatives by index. The reset routines then clear calculation flags
' and per-stage result arrays on each relative, and ExamineAllLinks also copies the parent's data
' into every child. The add routines grow the caller's array by one and copy a chosen section into
' the new last slot, which GenerateAllSoilCodeCases uses to make one linked copy per soil-code
' case.
Imports System.Reflection
Imports TriangleNet.Topology

Partial Module MOD_DesignSection
    Public Sub ResetCalculatedDesignSection(ByRef DS As DesignSection, ByRef ResetOnlySlopeB As Boolean)
        Dim ii As Integer
        ' This is the upper stage index, not the count: with 5 stages, Nstages becomes 4 and
        ' ResultsExist gets 5 entries.
        Dim nStagesUp As Integer = DS.Stages.Count - 1

        DS.Nstages = nStagesUp

        Try

            DS.IsCalculated = False

            ResetCalculated(DS.Stages, 0, True)


        Catch ex As Exception

        End Try

        ' This block runs in its own Try, so pile-support results are still cleared when the stage
        ' reset above fails.
        Try
            If DS.PileSupports IsNot Nothing Then
                For ii = 0 To DS.PileSupports.Count - 1
                    ' A new array holds all False values and is sized to the current stage count,
                    ' so it drops any results from an earlier stage layout.
                    DS.PileSupports(ii).MyRes.ResultsExist = New Boolean(0 To nStagesUp) {}
                Next
            End If

        Catch ex As Exception

        End Try

    End Sub
    Public Sub ResetCalculatedDesignSection(ByVal DS As MOD_DesignSection.DesignSection())
        Dim cc As Integer
        Try
            ' The flag is always passed as False, and the first exception stops the remaining
            ' sections silently.
            For cc = 0 To DS.GetUpperBound(0)
                Call ResetCalculatedDesignSection(DS(cc), False)
            Next
        Catch ex As Exception

        End Try
    End Sub

    Public Sub ResetCalculatedDesignSectionSlope(ByRef DS As DesignSection)
        Dim ii As Integer
        Dim i As Integer
        Try

            ' Both loops run to their limits inclusive, and any exception ends the whole sweep
            ' without notice.
            For ii = 0 To DS.GetNumberOfWalls()
                For i = 0 To DS.GetNumberOfStages
                    DS.Staging(ii).S(i).SlopeStabIsCalculated = False
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub
    Public Sub ResetCalculatedDesignSectionSlope(ByRef DS As DesignSection(), ByRef DSindex As Integer)
        Dim LinkedDS() As Integer
        ' LinkedDSlist fills LinkedDS starting with DSindex itself, so the section asked for is
        ' always reset even when it has no links.
        MOD_DesignSection.LinkedDSlist(DS, DSindex, LinkedDS)
        Dim cc As Integer
        If LinkedDS IsNot Nothing Then
            For cc = 0 To LinkedDS.GetUpperBound(0)
                MOD_DesignSection.ResetCalculatedDesignSectionSlope(DS(LinkedDS(cc)))
            Next
        End If
    End Sub


    Public Sub LinkedDSlist(ByRef DS As DesignSection(), ByRef DSindex As Integer, ByRef LST() As Integer)
        Dim nc As Integer
        ' The list always starts with the requested section. For an unlinked section it stays a
        ' one-entry list.
        ReDim LST(0 To 0)
        LST(0) = DSindex
        If DS(DSindex).LinkToDesignSection = True Then
            Dim DSparentIndex As Integer = MOD_DesignSection.GetMyDSparent(DS, DSindex)

            For ii As Integer = 0 To DS.GetUpperBound(0)
                ' DSindex is already in slot 0, so it is skipped here to avoid adding it twice.
                If ii = DSindex Then Continue For
                Dim Tstringboolean As Boolean = False
                If DS(ii).LinkToDesignSection = True And
                   DS(ii).LinkIndex = DSparentIndex Then
                    Tstringboolean = True
                End If
                ' The parent is added as well, but it is not linked to itself. If the parent
                ' resolves to 0 and sections 1 and 2 link to it, DSindex 1 gives {1, 0, 2}.
                If ii = DSparentIndex Then
                    Tstringboolean = True
                End If
                If Tstringboolean = True Then
                    nc = nc + 1
                    ReDim Preserve LST(0 To nc)
                    LST(nc) = ii
                End If
            Next
        End If
    End Sub
    Public Sub ExamineAllLinks(ByRef nSection As Integer, ByRef DS As DesignSection())
        Dim nParent As Integer, CC As Integer
        Dim nChild As Integer
        Dim Children() As Integer
        Dim Tstringboolean As Boolean
        If Not DS Is Nothing Then
            ' Child indexes come from MOD_3D_Project.DesignSections, not from DS, and are then
            ' used to index DS.
            FindAllChildrenIndexes(Children, nSection)
            nParent = GetMyDSparent(DS, nSection)
            With DS(nSection)
                Tstringboolean = False
                Call ResetCalculatedDesignSection(DS(nSection), Tstringboolean)
            End With
            If Children Is Nothing = False Then
                ' Each child gets its own Try, so one failed copy does not stop the other children
                ' from being refreshed.
                For CC = 0 To Children.GetUpperBound(0)
                    Try
                        nChild = Children(CC)
                        With DS(nChild)
                            Tstringboolean = False
                            Call ResetCalculatedDesignSection(DS(nChild), Tstringboolean)
                            ' The child is reset first, then refilled from the parent. Plate
                            ' positions are rebuilt afterwards because the copied data can move
                            ' them.
                            Copy_DesignSection(DS(nParent), DS(nChild), True, True, True, True, True, True,
                                               False, False, False, False)
                            DS(nChild).UpdateAllPlatePositions(True)
                        End With
                    Catch ex As Exception

                    End Try

                Next
            End If
        End If
    End Sub

    Public Sub ResetALLDesignSections(ByRef DS As DesignSection())
        Dim nSection As Integer
        ' The loop bound comes from MOD_3D_Project.DesignSections while the loop indexes DS, so
        ' both arrays are expected to have the same length.
        For nSection = 0 To MOD_3D_Project.DesignSections.GetUpperBound(0)
            With DS(nSection)
                Dim Tstringboolean As Boolean = False
                Call ResetCalculatedDesignSection(DS(nSection), Tstringboolean)
            End With
        Next
    End Sub


    Public Sub GenerateAllSoilCodeCases(ByRef DS As DesignSection(), ByRef nDES As Integer, ByRef CodeIndex As Integer)
        Dim S As Integer, nDESorig As Integer
        Dim C As Integer
        nDESorig = nDES

        Try

            ' Only an unlinked section can be expanded. Throwing jumps to the empty Catch, so
            ' nothing is added after the warning.
            If DS(nDES).LinkToDesignSection = True Then
                MsgBox("Section is linked to design section " & DS(nDES).LinkIndex _
                        & ":" & DS(DS(nDES).LinkIndex).Name & vbCrLf & "Please select a non-linked section" &
                       " to perform this operation.", 0, "Warning: Cannot Perform Operation")
                Throw New Exception

            End If
            For S = 0 To SoilCodes(CodeIndex).S.Count - 1
                ' The copy is appended at the end of the array, which the caller passes (Project3D.DesignSections).
                ADD_DesignSection(DS, nDES, True)
                ' After ADD_DesignSection the new copy is always the last element, so C addresses
                ' it directly.
                C = DS.GetUpperBound(0)
                ' nDES is reset to its entry value around the call, so the name and LinkIndex
                ' below refer to the original section.
                nDES = nDESorig
                AnalisysCodeSelection(CodeIndex, S, 6, True, False, C)
                nDES = nDESorig
                ' For section 3, code "X" and case "Y", the name becomes "3: X: Y".
                DS(C).Name = CStr(nDES) & ": " & SoilCodes(CodeIndex).Name & ": " & SoilCodes(CodeIndex).S(S).Name
                DS(C).BoringIndex = DS(C).BoringIndex
                ' Each copy is linked to the original, so the original becomes the parent of all
                ' generated cases.
                DS(C).LinkToDesignSection = True
                DS(C).LinkIndex = nDES
            Next
        Catch ex As Exception

        End Try
    End Sub


    Public Sub ADD_DesignSection(ByRef DS As DesignSection(), ByVal nDES As Integer,
                                 ByRef CopyLoadCombsB As Boolean, OptCopyAnalysisTypeNotLinked As Boolean, ByRef P3 As Project3D_Deep)
        Try
            Dim nDES1 As Integer
            nDES1 = DS.GetUpperBound(0)
            ' The array is grown before the copy so the target slot exists. Because DS is ByRef,
            ' the caller's array is the one that grows.
            ReDim Preserve DS(0 To nDES1 + 1)
            Dim nn1 As Integer, nn2 As Integer
            nn1 = nDES
            nn2 = nDES1 + 1
            Dim nDSname As String = "New Section " & nDES1 + 1
            DS(nn1).Copy_DesignSection(DS(nn2), True, True, True, True, True, True, True, True, CopyLoadCombsB, True, False, OptCopyAnalysisTypeNotLinked, True, P3)
            ' With 4 sections (upper bound 3) and nDES 1, the new slot is 4 and is named "New
            ' Section 4 copied from 1".
            DS(nn2).Name = "New Section " & nDES1 + 1 &
                                     " copied from " & nDES

            DS(nn2).IncludeInReport = True
        Catch ex As Exception
            ' Any failure, including a Nothing array, is reported in a message box instead of
            ' being raised to the caller.
            MsgBox(ex.ToString, , MyProgName & ": ERROR ADDING DESIGN SECTION")
        End Try
    End Sub
    Public Sub ADD_DesignSection(ByRef DS As DesignSection(), ByRef CopyLoadCombsB As Boolean)
        Try
            Dim nDES1 As Integer
            nDES1 = DS.GetUpperBound(0)
            ReDim Preserve DS(0 To nDES1 + 1)
            Dim nn1 As Integer, nn2 As Integer
            ' This overload always copies the current last section into the new slot.
            nn1 = nDES1
            nn2 = nDES1 + 1
            Dim nDSname As String = "New Section " & nDES1 + 1
            Copy_DesignSection(DS(nn1), DS(nn2), True, True, True, True, True, True, True, True, CopyLoadCombsB, True)
            DS(nn2).Name = nDSname
            DS(nn2).IncludeInReport = True
        Catch ex As Exception
            MsgBox(ex.ToString, , "DEEP: ERROR ADDING DESIGN SECTION")
        End Try

    End Sub
    Public Sub ADD_DesignSection(ByRef DS As DesignSection(), ByVal nDES As Integer, ByRef CopyLoadCombsB As Boolean)
        Try
            Dim nDES1 As Integer
            nDES1 = DS.GetUpperBound(0)
            ReDim Preserve DS(0 To nDES1 + 1)
            Dim nn1 As Integer, nn2 As Integer
            ' The source is the given index rather than the last section. The naming follows the
            ' same pattern as the overload above.
            nn1 = nDES
            nn2 = nDES1 + 1
            Dim nDSname As String = "New Section " & nDES1 + 1
            Copy_DesignSection(DS(nn1), DS(nn2), True, True, True, True, True, True, True, True, CopyLoadCombsB, True)
            DS(nn2).Name = "New Section " & nDES1 + 1 &
                                     " copied from " & nDES
            DS(nn2).IncludeInReport = True
        Catch ex As Exception
            MsgBox(ex.ToString, , "DEEP: ERROR ADDING DESIGN SECTION")
        End Try

    End Sub

    Public Sub FindAllChildrenIndexes(ByRef ChildrenIndexTable() As Integer, nDES As Integer, ByRef P3 As Project3D_Deep)
        ' The table stays Nothing when no section links to the parent, and callers check for that.
        ChildrenIndexTable = Nothing
        Dim Nup As Integer, i As Integer, Parent As Integer, nChildren As Integer = -1
        Nup = P3.DesignSections.GetUpperBound(0)
        Parent = GetMyDSparent(P3.DesignSections, nDES)
        ' Every section linked to the parent of nDES is collected in ascending order. The parent
        ' itself is not included, because it is not linked to itself.
        For i = 0 To Nup
            If P3.DesignSections(i).LinkToDesignSection = True And
             P3.DesignSections(i).LinkIndex = Parent Then
                nChildren = nChildren + 1
                ReDim Preserve ChildrenIndexTable(0 To nChildren)
                ChildrenIndexTable(nChildren) = i
            End If
        Next
    End Sub
    Public Sub FindAllChildrenIndexes(ByRef ChildrenIndexTable() As Integer, nDES As Integer)
        ' On any error, control jumps to the end, leaving whatever part of the table was built so
        ' far.
        On Error GoTo L0
        ChildrenIndexTable = Nothing
        Dim Nup As Integer, i As Integer, Parent As Integer, nChildren As Integer = -1
        Nup = MOD_3D_Project.DesignSections.GetUpperBound(0)
        Parent = GetMyDSparent(MOD_3D_Project.DesignSections, nDES)
        For i = 0 To Nup
            If MOD_3D_Project.DesignSections(i).LinkToDesignSection = True And
             MOD_3D_Project.DesignSections(i).LinkIndex = Parent Then
                nChildren = nChildren + 1
                ReDim Preserve ChildrenIndexTable(0 To nChildren)
                ChildrenIndexTable(nChildren) = i
            End If
        Next
L0:
    End Sub

End Module
