' Plain data classes describe a wall template as lists of concrete section, steel beam and sheet
' pile parts, each with its own placement offset, plus a named reference to a template with start
' and end lengths.
Option Strict Off
Option Explicit On
Option Compare Binary

Module MOD_WallElement3DLegacy


    Public Class WallTemplateWithLengths
        Public Name As String
        Public Lstart As Double
        Public Lend As Double
        Public WallTemplateTag As String
        ''' <summary>
        ''' The index is held as a String, not a number.
        ''' </summary>
        Public WallTemplateIndex As String
        ''' <summary>
        ''' Offset is created with each instance, so it starts non-null.
        ''' </summary>
        Public Offset As New TemplateOffset
    End Class

    Public Class WallTemplate
        Public ConcSecs As New List(Of ConcreteSectionTemplate)
        Public Beams As New List(Of SteelBeamTemplate)
        Public Sheets As New List(Of SheetPileTemplate)
        Public WallSectionRef As Integer  '1, 2, 3
        Public Description As String

    End Class

    Public Class TemplateOffset
        Public IsWorld As Boolean
        Public Rotation As Double '[rad]
        Public x As Double
        Public y As Double
        Public z As Double

    End Class

    Public Class ConcreteSectionTemplate
        Public ConcSec As New ConcreteSection(0)
        Public ConcDet As New ConcreteDetailedSection
        Public Offset As New TemplateOffset

    End Class
    Public Class SheetPileTemplate
        ''' <summary>
        ''' MySheet and MyPoly have no New, so they start as Nothing until assigned, unlike Offset.
        ''' </summary>
        Public MySheet As SheetPile
        Public MyPoly As sPolygonCl
        Public SectionArrange As Integer 'nth0
        Public Offset As New TemplateOffset

    End Class

    Public Class SteelBeamTemplate
        ''' <summary>
        ''' MyBeam likewise starts as Nothing.
        ''' </summary>
        Public MyBeam As SteelBeam
        Public Offset As New TemplateOffset
    End Class

End Module
