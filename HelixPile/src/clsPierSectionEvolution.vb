''' <summary>
''' PierComponentList holds Pier objects; it starts empty until initialize adds a default pier, and
''' copyMe builds a new list from each pier's copyMe. PierSectionEvolution keeps three parallel
''' lists in which sectionIds(i) applies over the length range Li(i) to Lf(i). getSectionAt resolves
''' a position L to a section through NonHelicalSections.
''' </summary>
Friend Class PierComponentList
    Public Piers As List(Of Pier)

    Sub New()
        Piers = New List(Of Pier)
    End Sub

    Sub initialize()
        Piers.Add(New Pier("Default Pier 0"))
    End Sub
    Function copyMe()
        Dim out As PierComponentList
        out = New PierComponentList
        out.Piers.Clear()

        For p = 0 To Me.Piers.Count - 1
            out.Piers.Add(Piers(p).copyMe)
        Next p

        Return (out)
    End Function

End Class


Public Class PierSectionEvolution
    Public sectionIds As List(Of Integer)
    Public Li As List(Of Double)
    Public Lf As List(Of Double)
    Sub New()
        sectionIds = New List(Of Integer)
        Li = New List(Of Double)
        Lf = New List(Of Double)
    End Sub

    Sub New(ByVal newSectionIds, ByVal newLi, ByVal newLf)
        sectionIds = New List(Of Integer)
        Li = New List(Of Double)
        Lf = New List(Of Double)

        clear()
        ' The three arguments are read by the same index, so newLi and newLf need at least as many
        ' entries as newSectionIds.
        For i = 0 To newSectionIds.count - 1
            Me.sectionIds.Add(newSectionIds(i))
            Me.Li.Add(newLi(i))
            Me.Lf.Add(newLf(i))
        Next i

    End Sub

    Sub clear()
        sectionIds.Clear()
        Li.Clear()
        Lf.Clear()
    End Sub
    Function CopyMe()
        Dim out As New PierSectionEvolution

        For i = 0 To sectionIds.Count - 1
            out.sectionIds.Add(Me.sectionIds(i))
        Next i

        For i = 0 To Li.Count - 1
            out.Li.Add(Me.Li(i))
        Next i

        For i = 0 To Lf.Count - 1
            out.Lf.Add(Me.Lf(i))
        Next i

        Return out
    End Function
    Function getSectionAt(ByRef L As Double)

        ' A single id means the section is the same everywhere, so L is ignored; with no ids the
        ' result is Nothing.
        If sectionIds.Count = 1 Then
            Return NonHelicalSections(sectionIds(0))
        ElseIf sectionIds.Count > 1 Then
            Return Me.getSectionNonPrismatic(L)
        End If
        Return Nothing
    End Function

    Function getSectionNonPrismatic(ByRef L As Double)

        ' Ranges include both ends and the first match wins, so with Lf(0)=5=Li(1), L=5 gives the
        ' section at index 0. An L outside every range returns Nothing.
        For i = 0 To Li.Count - 1
            If L >= Me.Li(i) And L <= Me.Lf(i) Then
                Return NonHelicalSections(sectionIds(i))
            End If
        Next i
        Return Nothing
    End Function

End Class
