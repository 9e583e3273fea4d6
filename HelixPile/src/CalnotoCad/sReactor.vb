' Models an interactive region: a closed, filled polygon on the REACTOR layer whose colour shows
' whether it is active, hovered or pressed. A caller feeds pointer positions and button state into
' ManageHighlight, which tests containment, recolours the polygon through SetHighlight and
' remembers the state for the next check. draw then paints the polygon, optionally only while the
' last check found the pointer inside. SetActive switches the region on or off, and an inactive
' region never reports the pointer as inside.
Imports System.Drawing
Namespace CalnotoCad
Public Class sReactor
    Private internalPoly As sHatchType
    ''' <summary>
    ''' These colour values go straight to the hatch, and each state sets both its outline and fill
    ''' colour.
    ''' </summary>
    Public ColorActive As Integer = 252
    Public ColorInactive As Integer = 254
    Public ColorPointerOver As Integer = 5
    Public ColorPointerClicked As Integer = 3

    Public flagDraw As Boolean = True
    Public flagOnlyDrawOnMouseOver As Boolean = False
    Public isActive As Boolean = True
    Public Tag As String = " "
    Public ReactorType As String = "DEFAULT"

    ''' <summary>
    ''' State from the previous ManageHighlight call, used to detect changes and to decide drawing
    ''' when flagOnlyDrawOnMouseOver is set.
    ''' </summary>
    Public MouseOverOnLastCheck As Boolean = False
    Public MouseDownOnLastCheck As Boolean = False

    Private Const HIGHLIGHT_OFF As Integer = 0
    Private Const HIGHLIGHT_OVER As Integer = 1
    Private Const HIGHLIGHT_CLICKED As Integer = 2

    Public Sub New()
        internalPoly = New sHatchType("0", "ByLayer") With {.isSolid = True, .color = ColorActive, .fillColor = ColorActive, .fillAlpha = 132, .layer = "REACTOR", .drawBoundary = True, .closed = True}
    End Sub

    Public Sub New(ByVal tag As String)
        ' Each overload first runs the parameterless constructor, so the hatch exists before the
        ' tag is set or vertices are loaded.
        Me.New()
        Me.Tag = tag
    End Sub

    Public Sub New(ByVal tag As String, ByRef verList As List(Of sVertexType))
        Me.New()
        Me.Tag = tag
        Me.redefine(verList)
    End Sub

    Public Sub SetActive(ByVal newState As Boolean)
        If newState Then
            isActive = True
            internalPoly.color = ColorActive
            internalPoly.fillColor = ColorActive
        Else
            isActive = False
            internalPoly.color = ColorInactive
            internalPoly.fillColor = ColorInactive
        End If
    End Sub

    Public Sub SetHighlight(ByVal newState As Integer)
        If newState = HIGHLIGHT_OVER Then
            internalPoly.color = ColorPointerOver
            internalPoly.fillColor = ColorPointerOver

            ElseIf newState = HIGHLIGHT_CLICKED Then
                internalPoly.color = ColorPointerClicked
                internalPoly.fillColor = ColorPointerClicked
        Else
            ' Any value other than the two named states restores the active colour.
            internalPoly.color = ColorActive
            internalPoly.fillColor = ColorActive
        End If
    End Sub

    Public Function GetInternalHatch() As sHatchType
        Return internalPoly
    End Function

    Public Overloads Sub redefine(ByRef vertexlist As List(Of sVertexType))
        ' Replaces, rather than extends, the outline and marks it closed.
        internalPoly.vertex.Clear()
        internalPoly.addVertexArray(vertexlist)
        internalPoly.closed = True
    End Sub
    Public Overloads Sub redefine(ByRef vertexlist As List(Of sPolylineVertexType))
        internalPoly.vertex.Clear()
        internalPoly.addVertexArray(vertexlist)
        internalPoly.closed = True
    End Sub

    Public Sub draw(ByRef surf As Graphics, ByRef caller As classEntitiesCollection, ByRef baseScale As Double)
        ' Skips drawing when flagDraw is off, or when flagOnlyDrawOnMouseOver is set and the last
        ' check did not find the pointer inside.
        If flagDraw AndAlso Not (flagOnlyDrawOnMouseOver And Not MouseOverOnLastCheck) Then
            internalPoly.draw(surf, caller, baseScale)
        End If
    End Sub

    Public Function isPointerInside(ByRef ver As sVertexType) As Boolean
        If isActive Then
            Return internalPoly.containsVertex(ver)
        Else
            Return False
        End If
    End Function
    Public Function ManageHighlight(ByRef ver As sVertexType, ByVal mouseDown As Boolean) As Tuple(Of Boolean, Boolean)
        If isActive Then
            Dim IsOver As Boolean = isPointerInside(ver)

            ' Returns (IsOver, stateChanged). For example, after a check with the pointer outside
            ' and the button up, a call with the pointer inside and the button up gives (True,
            ' True) and the hover colour, and repeating it gives (True, False).
            Dim stateChanged As Boolean = (IsOver Xor MouseOverOnLastCheck)
            stateChanged = stateChanged Or (mouseDown Xor MouseDownOnLastCheck)

            If IsOver Then
                If mouseDown Then
                    SetHighlight(HIGHLIGHT_CLICKED)
                Else
                    SetHighlight(HIGHLIGHT_OVER)
                End If
            Else
                SetHighlight(HIGHLIGHT_OFF)
            End If
            MouseOverOnLastCheck = IsOver
            MouseDownOnLastCheck = mouseDown

            Return New Tuple(Of Boolean, Boolean)(IsOver, stateChanged)

        Else
            ' An inactive reactor clears its memory, so after reactivation it starts from an
            ' outside, button-up state.
            MouseOverOnLastCheck = False
            MouseDownOnLastCheck = False
            Return New Tuple(Of Boolean, Boolean)(False, False)
        End If
    End Function
End Class
End Namespace
