Imports System.CodeDom
Imports Clipper2Lib
Imports RenveVo.MOD_RenveVo
Imports GMap.NET
Imports HelixPile.MOD_DeepCalculator

Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Stores a list of supports applied to a wall in an array
    ''' </summary>
    ''' <param name="Windex">The index of the current wall</param>
    ''' <param name="MyN">the calculation stage index</param>
    Public Function GetActiveSupportsOnWall(ByRef Windex As Integer, ByRef MyN As Integer, ByRef MySP As List(Of MOD_Supports.Support), ByRef N_SP() As Integer) As Integer

        Dim n, i As Integer

        ' The result is the last filled index, not a count: -1 means no support matched, and the
        ' number found is the result plus one.
        n = -1
        If MySP.Count <> 0 Then
            ' An exception ends the scan, but the entries written so far and their last index are
            ' still returned.
            Try
                For i = 0 To MySP.Count - 1
                    ' A support counts for this wall if either its start wall or its end wall is
                    ' this wall, so a strut between two walls is listed for both.
                    If MySP(i).IsActive(MyN) = True AndAlso (MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex) Then
                        n += 1
                        ReDim Preserve N_SP(n)
                        N_SP(n) = i
                    End If
                Next
            Catch ex As Exception

            End Try
        End If
        GetActiveSupportsOnWall = n
    End Function


    ''' <summary>
    ''' Stores a list of supports applied to a given wall in an array, excluding, when OptAboveExc is set, the supports whose elevation is below the excavation level
    ''' </summary>
    ''' <param name="Windex">The index of the current wall</param>
    ''' <param name="MyN">the calculation stage index</param>
    Public Function GetActiveSupportsOnWall(ByRef Windex As Integer, ByRef MyN As Integer, ByRef MySP As List(Of MOD_Supports.Support), ByRef N_SP() As Integer, ByRef OptAboveExc As Boolean, ByRef ELexc As Double) As Integer

        Dim n, i As Integer

        n = -1
        If MySP IsNot Nothing Then
            Try
                For i = 0 To MySP.Count - 1
                    If MySP(i).IsActive(MyN) = True AndAlso (MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex) Then
                        ' Supports exactly at the excavation level are kept; only those strictly
                        ' below are dropped when OptAboveExc is set.
                        If OptAboveExc = False OrElse Not (MySP(i).Z < ELexc) Then
                            n += 1
                            ReDim Preserve N_SP(n)
                            N_SP(n) = i
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try
        End If
        GetActiveSupportsOnWall = n
    End Function


    ''' <summary>
    ''' Stores a list of supports applied to a given wall in an array, excluding, when OptAboveExc is set, the supports whose elevation is below the excavation level
    ''' </summary>
    ''' <param name="Windex">The index of the current wall</param>
    ''' <param name="MyN">the calculation stage index</param>
    Public Function GetActiveSupportsOnWall(ByRef Windex As Integer, ByRef MyN As Integer, ByRef MySP As List(Of MOD_Supports.Support), ByRef N_SP() As Integer, ByRef OptAboveExc As Boolean, ByRef ELexc As Double, ByRef EL_SP() As Double) As Integer

        Dim n, i As Integer

        n = -1
        EL_SP = Nothing
        ' Both arrays are cleared first, so when nothing matches they stay Nothing rather than
        ' holding the caller's old entries.
        N_SP = Nothing

        If MySP.Count <> 0 Then
            Try
                For i = 0 To MySP.Count - 1
                    If MySP(i).IsActive(MyN) = True AndAlso (MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex) Then
                        If OptAboveExc = False OrElse Not (MySP(i).Z < ELexc) Then
                            n += 1
                            ReDim Preserve N_SP(n)
                            ReDim Preserve EL_SP(n)
                            N_SP(n) = i
                            ' EL_SP runs parallel to N_SP: EL_SP(k) is the elevation of support
                            ' N_SP(k).
                            EL_SP(n) = MySP(i).Z
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try
        End If
        GetActiveSupportsOnWall = n
    End Function


End Module
