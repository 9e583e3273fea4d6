'class pou kratate tin epilogi enos xrhsti gia tin emfanisi 
'on kapoiou antikimenou se mia lista 
'k meta mporei na ginei save
Public Class ListElement
    Public text As String
    ''' <summary>
    ''' Payload carried with the text; lstStageGraphs rows expect an Integer index into
    ''' template.stageGraphs here.
    ''' </summary>
    Public item As Object

    Sub New(ByRef text As String, ByRef item As Object)
        Me.text = text
        Me.item = item
    End Sub

    ''' <summary>
    ''' List controls call ToString for display, so rows show text and never the payload.
    ''' </summary>
    Overrides Function ToString() As String
        Return text
    End Function
End Class

''' <summary>
''' Designates what a tree node controls: designSection indexes DESIGNSECTIONS, and stage indexes
''' that section's Stages, or is -1 when the node stands for the whole section.
''' </summary>
Public Class ModelElement
    Public designSection As Integer
    Public stage As Integer
    Sub New(ds As Integer, st As Integer)
        designSection = ds
        stage = st
    End Sub
End Class


''' <summary>
''' A growable list of integers; sections being Nothing is the empty state.
''' </summary>
Public Class SectionList
    Private sections() As Integer
    Public Sub New()
        sections = Nothing
    End Sub

    ''' <summary>
    ''' Returns -1 for an empty list or out-of-range index, so a stored -1 cannot be told apart from
    ''' a miss.
    ''' </summary>
    Public Function getSection(ByVal index As Integer) As Integer
        If sections IsNot Nothing Then
            If index >= sections.GetLowerBound(0) And index <= sections.GetUpperBound(0) Then
                getSection = sections(index)
                Exit Function
            End If
        End If
        getSection = -1
    End Function

    ''' <summary>
    ''' Every add reallocates and copies the array. Adding 7 then 3 gives {7, 3}, count 2,
    ''' getSection(1) = 3 and getSection(2) = -1.
    ''' </summary>
    Public Sub addSection(ByVal value As Integer)
        Dim ub As Integer
        If sections Is Nothing Then
            ub = 0
        Else
            ub = sections.GetUpperBound(0) + 1
        End If
        ReDim Preserve sections(ub)
        sections(ub) = value
    End Sub
    Public Sub clear()
        sections = Nothing
    End Sub
    Public Function count() As Integer
        If sections Is Nothing Then
            count = 0
        Else
            count = sections.Length
        End If
    End Function
End Class

Public Class DetailResult

    Public useStep As Boolean 'orisma enos aporoustos to opoio apofasizo an tha epilexo 'h dino stin kathe simeio tin texnomeria (height) , (miliseis I ) h ana xiliostomorio 
    Public steps As Integer   'simfona me to useStep davo h arithmo/pinaka                                     ,    xiliostomoria I    h aporoustou deigmata
    Private details() As Boolean                     'as boole   gia to pioies dimiourgiaz i 'oxi seires

    ''' <summary>
    ''' Every flag starts False. A detailCount of 0 gives ReDim details(-1), an empty array with
    ''' count 0.
    ''' </summary>
    Public Sub New(useStep As Boolean, steps As Integer, detailCount As Integer)
        Me.useStep = useStep
        Me.steps = steps
        ReDim details(detailCount - 1)
        For I = 0 To detailCount - 1
            details(I) = False
        Next I
    End Sub
    ''' <summary>
    ''' An out-of-range index reads as False, the same as an unset flag.
    ''' </summary>
    Public Function getDetail(ByVal index As Integer) As Boolean
        If Not (details Is Nothing) Then

            If index >= details.GetLowerBound(0) And index <= details.GetUpperBound(0) Then
                getDetail = details(index)
                Exit Function
            End If

        End If
        getDetail = False
    End Function

    ''' <summary>
    ''' An out-of-range write is ignored without error.
    ''' </summary>
    Public Sub setDetail(ByVal index As Integer, ByVal value As Boolean)
        If Not (details Is Nothing) Then

            If index >= details.GetLowerBound(0) And index <= details.GetUpperBound(0) Then
                details(index) = value
            End If

        End If

    End Sub
    ''' <summary>
    ''' details is always allocated by the constructor, so Length is read directly.
    ''' </summary>
    Public Function count() As Integer
        count = details.Length
    End Function
End Class

Public Class StageGraph
    ''' <summary>
    ''' Read and written by FRM_Reports through stageGraphs(index).print; both constructors leave it
    ''' True unless told otherwise.
    ''' </summary>
    Public print As Boolean
    Public title, descr As String


    Private graphs() As Boolean

    Public Sub New(ByRef title As String, graphCount As Integer)
        print = True
        Me.title = title 'oso to dinw en onomati dinei ki enan titlo
        descr = ""
        ReDim graphs(graphCount - 1)
        For I = 0 To graphCount - 1
            graphs(I) = False
        Next I
    End Sub
    Public Sub New(ByVal print As Boolean, ByRef title As String, ByRef description As String, graphCount As Integer)
        Me.print = print
        Me.title = title ' onoma tou grafimatos
        descr = description ' LOGW TOU PSEUDONIMIOU
        ReDim graphs(graphCount - 1)
        For I = 0 To graphCount - 1
            graphs(I) = False
        Next I
    End Sub
    Public Function getGraph(ByVal index As Integer) As Boolean
        If Not (graphs Is Nothing) Then

            If index >= graphs.GetLowerBound(0) And index <= graphs.GetUpperBound(0) Then
                getGraph = graphs(index)
                Exit Function
            End If

        End If
        getGraph = False
    End Function
    ''' <summary>
    ''' Rules apply only when switching a graph on; switching off is always stored. 0–3 and 7 are
    ''' refused while 4, 5 or 6 is on. 4 may join only 8, and 5 only 9. 6 must be alone, 8 may join
    ''' only 4, and 9 only 5. With 4 on, asking for 8 stores True, but asking for 0 returns False.
    ''' An out-of-range index stores nothing yet still returns the filtered value.
    ''' </summary>
    Public Function setGraph(ByVal index As Integer, ByVal value As Boolean) As Boolean


        If value Then


            ' AndAlso skips the three lookups for other indexes; the inner Or evaluates all three.
            If (index = 0 Or index = 1 Or index = 2 Or index = 3 Or index = 7) AndAlso _
                (getGraph(4) Or getGraph(5) Or getGraph(6)) Then
                value = False
            End If


            If index = 4 Then
                ' Only indexes 0–9 are scanned, so flags above 9 never block these rules.
                For I = 0 To 9
                    If getGraph(I) And I <> index And I <> 8 Then
                        value = False
                        Exit For
                    End If
                Next I
            End If

            If index = 5 Then
                For I = 0 To 9
                    If getGraph(I) And I <> index And I <> 9 Then
                        value = False
                        Exit For
                    End If
                Next I

            End If


            If index = 6 Then
                For I = 0 To 9
                    If getGraph(I) And I <> index Then
                        value = False
                        Exit For
                    End If
                Next I
            End If

            If index = 8 Then
                For I = 0 To 9
                    If getGraph(I) And I <> index And I <> 4 Then
                        value = False
                        Exit For
                    End If
                Next I
            End If

            If index = 9 Then
                For I = 0 To 9
                    If getGraph(I) And I <> index And I <> 5 Then
                        value = False
                        Exit For
                    End If
                Next I
            End If

        End If

        If Not (graphs Is Nothing) Then

            If index >= graphs.GetLowerBound(0) And index <= graphs.GetUpperBound(0) Then
                graphs(index) = value
            End If

        End If
        ' Callers should set their checkbox from this return value, since a True request may come
        ' back False.
        Return value 'GIA NA KANW CHECH TOU Q ENA I ALLO OI KOMBOI DE EXOUN TRIES KATASTASEIS

    End Function
    Public Function graphCount() As Integer
        graphCount = graphs.Length
    End Function


End Class
