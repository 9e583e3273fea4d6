' Integer codes grouped in structures that act as enumerations: kinds of drawn accessory and snap,
' and command codes. Their values overlap between groups. For example, sAccesoryType.INFO and
' sCommand.SET_VIEWPORT_FIXED are both 1001, and snap_POINT and INSERT_POINT are both 101, so a
' code has meaning only alongside the group it came from. The lower namespace declares two small
' interfaces for indexed, positioned points.
Namespace CalnotoCad
    Structure sAccesoryType
        Public Const NONE As Integer = 0
        Public Const LINE As Integer = 1
        Public Const POLYLINE As Integer = 2
        Public Const RECTANGLE As Integer = 3
        Public Const POINT As Integer = 4
        Public Const CIRCLE As Integer = 5
        Public Const RECTANGLE_FIXED As Integer = 6
        Public Const TEXT As Integer = 7
        Public Const SELECTION_BOX As Integer = 10
        Public Const POLAR As Integer = 11

        Public Const INFO As Integer = 1001
        Public Const INCLINOMETER_MOVE As Integer = 1002

        ''' <summary>
        ''' These three Consts have no As clause, so each takes the type of its Integer literal.
        ''' </summary>
        Public Const snap_POINT = 101
        Public Const snap_END = 102
        Public Const snap_MID = 103
    End Structure

    Structure sCommand
        Public Const NO_COMMAND As Integer = 0
        Public Const INSERT_POINT As Integer = 101
        Public Const INSERT_LINE As Integer = 102
        Public Const INSERT_POLYLINE As Integer = 103
        Public Const INSERT_CIRCLE As Integer = 104
        Public Const INSERT_ELLIPSE As Integer = 105
        Public Const INSERT_ARC As Integer = 106
        Public Const INSERT_RECTANGLE As Integer = 107
        Public Const SET_DXF_EXPORT_ORIGIN As Integer = 99001

        Public Const SET_VIEWPORT As Integer = 1000
        Public Const SET_VIEWPORT_FIXED As Integer = 1001
        Public Const ADD_VIEWPORT_FIXED As Integer = 1002
        Public Const SET_TEXT_POS As Integer = 1003

        Public Const MOVE_INCLINOMETER As Integer = 2001
        Public Const DISPLAY_INCLINOMETER_INFO As Integer = 2002

    End Structure

End Namespace

Namespace calnotoCad

    ''' <summary>
    ''' VB namespace names ignore case, so this is the same namespace as HelixPile.CalnotoCad
    ''' above.
    ''' </summary>
    Public Interface vertexProvider
        ''' <summary>
        ''' Takes an Integer index and returns the item as searchableByPosition. getPointIndicesList
        ''' supplies a List of Integer indices, and each implementation defines how those indices
        ''' map to items.
        ''' </summary>
        Function getPointByIndex(index As Integer) As searchableByPosition
        Function getPointIndicesList() As List(Of Integer)
    End Interface
    Public Interface searchableByPosition
        Function getPosition() As sVertexType

    End Interface

End Namespace
