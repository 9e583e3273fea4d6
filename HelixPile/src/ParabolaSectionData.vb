''' <summary>
''' Samples a deck section's spline parameters at several positions and fits one spline per
''' parameter, so sections between the sampled positions can be interpolated. Calls must follow this
''' order: AddSection once for each position, then tuneSplines, then getIntermediateSection. The
''' section type comes from the shared DeckSections.sections list, and interpolation is delegated
''' back to the section added last.
''' </summary>
Public Class ParabolaSectionData
    Public Lin As Double
    Public Lf As Double
    Public splines As New List(Of SplinesLORNETIA)

    Private x As New List(Of Double)
    Private y As New List(Of List(Of Double))
    Private secId As Integer

    Public Sub clear()
        x.Clear()
        y.Clear()
        splines.Clear()
    End Sub

    Public Sub AddSection(xi, sectionid)
        secId = sectionid
        ' A change in parameter count discards all earlier samples. For example, after samples
        ' from a 3-parameter section, adding an 8-parameter section clears x and y and rebuilds 8
        ' empty lists.
        If DeckSections.sections(sectionid).splineParNum <> y.Count Then
            x.Clear()
            y.Clear()
            For i = 1 To (DeckSections.sections(sectionid).splineParNum)
                y.Add(New List(Of Double))
            Next
        End If
        x.Add(xi)
        For i = 0 To DeckSections.sections(sectionid).splineParNum - 1
            y(i).Add(DeckSections.sections(sectionid).GetSplineValue(i))
        Next
    End Sub

    ''' <summary>
    ''' Lin and Lf are the first and last positions added. splines is appended to, not cleared, so
    ''' call clear before tuning again.
    ''' </summary>
    Public Sub tuneSplines()
        Lin = x(0)
        Lf = x(x.Count - 1)
        Dim xSp(x.Count - 1) As Double
        Dim ySp(x.Count - 1) As Double
        For i = 0 To y.Count - 1
            For j = 0 To x.Count - 1
                xSp(j) = x(j)
                ySp(j) = y(i)(j)
            Next
            splines.Add(New SplinesLORNETIA(xSp, ySp))
        Next
    End Sub

    Public Function getIntermediateSection(ByVal Li)
        ' An out-of-range Li only produces a message; interpolation still goes ahead.
        If Li > Lf Or Li < Lin Then
            MsgBox("Error in parabola.")
        End If
        getIntermediateSection = DeckSections.sections(secId).getIntermediateSection(Li, Me)

    End Function

End Class
