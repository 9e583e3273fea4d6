' Stores a drawing layer's attributes: name, DXF color index and the Color derived from it,
' linetype and its default flag, scale, weight, handle, tag and the on, frozen and locked states.
' Two setters have side effects. acadColor recomputes color through getDXFcolor, and linetype
' recomputes flagDefaultLinetype. Constructors and clone therefore assign through the properties
' rather than the fields, so the derived values stay in step. toString turns the layer into one
' padded text row.
Namespace CalnotoCad
    Public Class sLayerClass
        Private _linetype As String
        ''' <summary>
        ''' The constructors still assign acadColor through the property, which is what fills
        ''' _color; this initializer alone leaves _color empty.
        ''' </summary>
        Private _acadColor As Integer = 7
        Private _name As String
        Private _lineTypeScale As Double
        Private _lineWeight As Short
        Private _handle As Long
        Private _color As Color
        Private _tag As String
        Private _isLayerON As Boolean
        Private _isLayerFrozen As Boolean
        Private _isLayerLocked As Boolean
        ''' <summary>
        ''' Declared without a type, so it and its property are Object and accept any value.
        ''' </summary>
        Private _flagDefaultLinetype

        Public Property name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Property linetype() As String
            Get
                Return _linetype
            End Get
            Set(ByVal value As String)
                _linetype = value
                ' The comparison ignores case, so "continuous" and "Default" also set the flag,
                ' and any other name clears it. ToUpper on a Nothing value throws a
                ' NullReferenceException.
                If value.ToUpper = "CONTINUOUS" Or value.ToUpper = "DEFAULT" Then
                    flagDefaultLinetype = True
                Else
                    flagDefaultLinetype = False
                End If
            End Set
        End Property

        Public Property acadColor() As Integer
            Get
                Return _acadColor
            End Get
            Set(ByVal value As Integer)
                _acadColor = value
                ' Keeps color matched to the index. Setting color directly does not change
                ' acadColor.
                color = getDXFcolor(value)
            End Set
        End Property

        Public Property lineTypeScale() As Double
            Get
                Return _lineTypeScale
            End Get
            Set(ByVal value As Double)
                _lineTypeScale = value
            End Set
        End Property

        Public Property lineWeight() As Short
            Get
                Return _lineWeight
            End Get
            Set(ByVal value As Short)
                _lineWeight = value
            End Set
        End Property

        Public Property handle() As Long
            Get
                Return _handle
            End Get
            Set(ByVal value As Long)
                _handle = value
            End Set
        End Property

        Friend Property color() As Color
            Get
                Return _color
            End Get
            Set(ByVal value As Color)
                _color = value
            End Set
        End Property

        Public Property tag() As String
            Get
                Return _tag
            End Get
            Set(ByVal value As String)
                _tag = value
            End Set
        End Property

        Public Property isLayerON() As Boolean
            Get
                Return _isLayerON
            End Get
            Set(ByVal value As Boolean)
                _isLayerON = value
            End Set
        End Property

        Public Property isLayerFrozen() As Boolean
            Get
                Return _isLayerFrozen
            End Get
            Set(ByVal value As Boolean)
                _isLayerFrozen = value
            End Set
        End Property

        Public Property isLayerLocked() As Boolean
            Get
                Return _isLayerLocked
            End Get
            Set(ByVal value As Boolean)
                _isLayerLocked = value
            End Set
        End Property

        Public Property flagDefaultLinetype()
            Get
                Return _flagDefaultLinetype
            End Get
            Set(ByVal value)
                _flagDefaultLinetype = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to layer "0", index 7, scale 1, weight 1, visible and unlocked. linetype is
        ''' assigned last, so its setter decides flagDefaultLinetype.
        ''' </summary>
        Public Sub New()

            name = "0"
            acadColor = 7
            lineTypeScale = 1
            lineWeight = 1
            isLayerON = True
            isLayerFrozen = False
            isLayerLocked = False
            flagDefaultLinetype = True
            name = "0" 'standard name for layer
            acadColor = 7
            linetype = "Continuous"
        End Sub

        ''' <summary>
        ''' Defaults are set first, then the parameters replace them. Passing a Nothing linetype
        ''' throws in the linetype setter.
        ''' </summary>
        Public Sub New(ByVal paramName As String, Optional ByVal paramColor As Integer = 7, Optional ByVal paramLinetype As String = "Continuous")

            name = "0"
            acadColor = 7
            lineTypeScale = 1
            lineWeight = 1
            isLayerON = True
            isLayerFrozen = False
            isLayerLocked = False
            flagDefaultLinetype = True
            name = paramName
            acadColor = paramColor
            linetype = paramLinetype

        End Sub

        ''' <summary>
        ''' Returns the color cached by the acadColor setter.
        ''' </summary>
        Public Function getColor() As Color
            Try
                Return color
            Catch ex As Exception
                color = getDXFcolor(acadColor)
            End Try
        End Function

        ''' <summary>
        ''' handle is not copied, so the copy keeps 0. The flag copied at .flagDefaultLinetype is
        ''' recomputed when .linetype is assigned after it.
        ''' </summary>
        Friend Function clone() As sLayerClass

            Dim L2 As New sLayerClass
            With L2
                .acadColor = acadColor
                .flagDefaultLinetype = flagDefaultLinetype
                .isLayerFrozen = isLayerFrozen
                .isLayerLocked = isLayerLocked
                .isLayerON = isLayerON
                .linetype = linetype
                .lineTypeScale = lineTypeScale
                .lineWeight = lineWeight
                .name = name
                .tag = tag
            End With
            Return L2

        End Function

        ''' <summary>
        ''' Builds one row with tag, name, color index and linetype, each followed by ", " and
        ''' padded to 22, 25, 5 and 12 characters, then the state and weight. Layer "0" with index
        ''' 7, Continuous, on and weight 1 ends with "Continuous, ON, 1".
        ''' </summary>
        Friend Function toString() As String

            Dim str1 As New Text.StringBuilder
            str1.Append((tag & ", ").PadRight(22))
            str1.Append((name & ", ").PadRight(25))
            str1.Append((acadColor.ToString & ", ").PadRight(5))
            str1.Append((linetype & ", ").PadRight(12))

            ' The row shows ON only when the layer is on and not frozen; locking has no effect
            ' here.
            If Not isLayerFrozen And isLayerON Then
                str1.Append(" ON, ")
            Else
                str1.Append("OFF, ")
            End If
            If lineWeight = 1 Then
                str1.Append("1")
            Else
                str1.Append(lineWeight.ToString)
            End If

            Return str1.ToString
        End Function

    End Class
End Namespace
