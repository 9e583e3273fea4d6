' Checks measured values against warning thresholds and appends new warnings built from template
' warnings. The two CompareToValue overloads decide whether a value triggers a warning, using the
' comparison code "-1", "0" or "1" for less than, equal or greater than. The second overload and
' the second AddFromStandardWarning use the FS_option threshold in place of the template's
' ValueRec whenever FS.IsAvailable is set. A caller can therefore test a value against the same
' threshold that the added warning then records.
Partial Module MOD_Warnings
    Partial Public Class Warning

        'pomocna verzija

        Public Function CompareToValue(ByRef W As Warning, ByRef MyVal As Double) As Boolean
            ' The result starts as False, so an unrecognised Comparison code or a caught exception
            ' both return False.
            CompareToValue = False
            Try
                Select Case W.Comparison
                    Case "-1" ' S_Ed < Treshold
                        ' CDbl throws on a non-numeric ValueRec, and the empty Catch turns that
                        ' into a False result.
                        If MyVal < CDbl(W.ValueRec) Then
                            CompareToValue = True
                        End If

                    Case "0"  'S_Ed = Treshold
                        ' Equality is exact on Double, so a value such as 0.1+0.2 does not match a
                        ' ValueRec of "0.3".
                        If MyVal = CDbl(W.ValueRec) Then
                            CompareToValue = True
                        End If
                    Case "1" '  'EdTrashold<S_Ed
                        If MyVal > CDbl(W.ValueRec) Then
                            CompareToValue = True
                        End If
                End Select
            Catch ex As Exception

            End Try

        End Function
        Public Function CompareToValue(ByRef W As Warning, ByRef MyVal As Double, ByRef FS As FS_option) As Boolean
            CompareToValue = False
            Try
                Dim Treshold As Double
                ' An available FS value replaces the stored threshold. If FS.FSval is 2.0 and
                ' ValueRec is "1.5" with Comparison "1", then MyVal 1.8 gives False.
                If FS.IsAvailable Then
                    Treshold = FS.FSval
                Else
                    ' A non-numeric ValueRec is rejected before conversion, so the function
                    ' returns False without reaching the comparison.
                    If IsNumeric(W.ValueRec) Then
                        Treshold = CDbl(W.ValueRec)
                    Else
                        Exit Function
                    End If
                End If


                Select Case W.Comparison
                    Case "-1" ' S_Ed < Treshold
                        If MyVal < Treshold Then
                            CompareToValue = True
                        End If

                    Case "0"  'S_Ed = Treshold
                        If MyVal = Treshold Then
                            CompareToValue = True
                        End If
                    ' With Comparison "1", ValueRec "1.5", FS unavailable and MyVal 2, the test 2
                    ' > 1.5 gives True.
                    Case "1" '  'EdTrashold<S_Ed
                        If MyVal > Treshold Then
                            CompareToValue = True
                        End If
                End Select
            Catch ex As Exception

            End Try

        End Function

        Public Sub AddFromStandardWarning(ByRef W As List(Of Warning), ByRef STW As Warning, ByRef DS_Index As Integer, ByRef nWall As Integer, ByRef nST As Integer, ByRef Index As Integer, ByRef AdditionalDescription As String, ByRef CurrentVal As String, ByRef AdditionalTitle As String)
            Dim MyI As Integer = -1
            ' MyI is computed from the count before the Add, so after the increment it equals the
            ' index of the item that the Add appends.
            If W IsNot Nothing Then MyI = W.Count - 1
            MyI = MyI + 1
            W.Add(New Warning)
            W(MyI).Description = STW.Description.ToString
            W(MyI).AnalysisType = STW.AnalysisType
            W(MyI).ActionLauches = STW.ActionLauches
            W(MyI).ActionDirection = STW.ActionDirection
            W(MyI).BaseID = STW.BaseID
            W(MyI).Comparison = STW.Comparison
            W(MyI).Critical = STW.Critical
            ' This assignment overwrites the earlier one, so the final Description is the template
            ' text followed by AdditionalDescription.
            W(MyI).Description = STW.Description + AdditionalDescription
            W(MyI).MyU = STW.MyU
            W(MyI).Name = STW.Name
            W(MyI).Recommend = STW.Recommend
            W(MyI).UnitType = STW.UnitType
            W(MyI).Subject = STW.Subject + AdditionalTitle

            W(MyI).SubjectType = STW.SubjectType
            W(MyI).Type = STW.Type
            ' These four fields record where the warning applies and come from the caller, not the
            ' template.
            W(MyI).DSindex = DS_Index
            W(MyI).WLindex = nWall
            W(MyI).StageNo = nST
            W(MyI).Index = Index
            W(MyI).ValueRec = STW.ValueRec
            ' Value holds the current value as a string, while ValueRec holds the threshold.
            W(MyI).Value = CurrentVal
            W(MyI).Vital = STW.Vital
        End Sub
        Public Sub AddFromStandardWarning(ByRef W As List(Of Warning), ByRef STW As Warning,
                                          ByRef DS_Index As Integer, ByRef nWall As Integer, ByRef nST As Integer, ByRef Index As Integer, ByRef AdditionalDescription As String, ByRef CurrentVal As String, ByRef AdditionalTitle As String, ByRef FS As FS_option)

            Dim MyI As Integer = -1
            W.Add(New Warning)
            ' The index is read after the Add, so it always points at the newly appended warning.
            MyI = W.Count - 1
            W(MyI).Description = STW.Description.ToString
            W(MyI).AnalysisType = STW.AnalysisType
            W(MyI).ActionLauches = STW.ActionLauches
            W(MyI).ActionDirection = STW.ActionDirection
            W(MyI).BaseID = STW.BaseID
            W(MyI).Comparison = STW.Comparison
            W(MyI).Critical = STW.Critical
            W(MyI).Description = STW.Description + AdditionalDescription
            W(MyI).MyU = STW.MyU
            W(MyI).Name = STW.Name
            W(MyI).Recommend = STW.Recommend
            W(MyI).UnitType = STW.UnitType
            W(MyI).Subject = STW.Subject + AdditionalTitle

            W(MyI).SubjectType = STW.SubjectType
            W(MyI).Type = STW.Type
            W(MyI).DSindex = DS_Index
            W(MyI).WLindex = nWall
            W(MyI).StageNo = nST
            W(MyI).Index = Index
            W(MyI).ValueRec = STW.ValueRec
            ' The FS threshold overrides the copied ValueRec. CStr formats it with the current
            ' culture, and the first CompareToValue later reads it back with CDbl.
            If FS.IsAvailable Then W(MyI).ValueRec = CStr(FS.FSval)
            W(MyI).Value = CurrentVal
            W(MyI).Vital = STW.Vital
        End Sub


    End Class

End Module
