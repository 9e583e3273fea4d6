''' <summary>
''' Base deck cross-section that holds lists of girders and slabs and defines the members every
''' concrete section type is expected to supply. Most overridable members only show a "not
''' overloaded" message and return 0 or an empty section, so a subclass must override each one it
''' relies on. The single-value accessors (A, Iy, Iz, J, E, G, mass) all read from the first girder,
''' so the girders list must be non-empty before they are called. Draw2DSection runs a fixed
''' sequence: prepare and clear the drawing surface, compute one scale with getScale, draw each
''' girder with it, plot dimensions with the same scale, then render everything into the picture.
''' The spline members (SplineParNum, GetSplineValue, getIntermediateSection) are the interface
''' ParabolaSectionData calls through the shared DeckSections.sections list.
''' </summary>
Public Class DeckSection
    Public sectionGraphics As New graphics2dLORNETIA
    Public type As String
    Public name As String
    Public girders As New List(Of deckGirder)
    Public slabs As New List(Of deckSlab)
    Public Sub New()

    End Sub

    Public Overridable Sub reloadproperties()
        MsgBox(" deck section not overloaded.")
    End Sub
    Public Overridable Function CopyMe()
        MsgBox(" deck section not overloaded.")
        Dim newSection As New DeckSection
        Return newSection
    End Function
    ''' <summary>
    ''' Empties both lists but keeps type, name and sectionGraphics; afterwards the first-girder
    ''' accessors fail until a girder is added again.
    ''' </summary>
    Public Sub clear()
        girders.Clear()
        slabs.Clear()
    End Sub

    Public Overridable Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByVal id As Integer)

    End Sub
    Public Overridable Sub ReadFromXML(ByRef x As Xml.XmlNode)


    End Sub
    Public Overridable Function getH()
        MsgBox(" deck section not overloaded.")
        Return 0
    End Function
    ''' <summary>
    ''' Uses only girders(0), so on an empty list the List indexer throws
    ''' ArgumentOutOfRangeException; other girders never contribute.
    ''' </summary>
    Public Function A()
        Return girders(0).getA()
    End Function
    Public Function Iy()
        Return girders(0).getIx()
    End Function
    Public Function Iz()
        Return girders(0).getIz()
    End Function
    Public Function J()
        Return girders(0).getJ()
    End Function
    Public Function E()
        Return girders(0).getE()
    End Function
    Public Function G()
        Return girders(0).getG()
    End Function
    Public Function mass()
        Return girders(0).getmass()
    End Function
    ''' <summary>
    ''' The background is cleared before any girder is drawn, so shapes from a previous call do not
    ''' remain, and RenderInPicture comes last so all girders and dimensions appear together.
    ''' </summary>
    Public Overridable Sub Draw2DSection(ByRef illustration As PictureBox, ByRef graphics As Graphics)
        sectionGraphics.define(illustration, illustration.BackColor)
        sectionGraphics.clearBackGround()
        Dim scale As Double = getScale(illustration)
        For i = 0 To girders.Count - 1
            girders(i).Draw2DSection(sectionGraphics, illustration, graphics, scale)
        Next
        PlotDimensions(illustration, scale)
        sectionGraphics.RenderInPicture(graphics)
    End Sub
    ''' <summary>
    ''' Empty hook; subclasses draw dimension lines here using the same scale as the girders.
    ''' </summary>
    Overridable Sub PlotDimensions(ByRef illustration As PictureBox, ByVal scale As Double)

    End Sub
    Public Overridable Function getScale(ByRef illustrationobject As PictureBox)
        MsgBox(" deck section not overloaded.")
        Return 0
    End Function

    Public Overridable Function DrawSlabs(xc As Double, yc As Double, z As Double, vertexId As Integer, connectWithPrevious As Boolean, thetax As Double, ThetaY As Double, thetaz As Double)
        MsgBox(" deck section not overloaded.")
        Return 0
    End Function
    Public Overridable Function DrawGirders(xc As Double, yc As Double, z As Double, vertexId As Integer, connectWithPrevious As Boolean, thetax As Double, ThetaY As Double, thetaz As Double)
        MsgBox(" deck section not overloaded.")
        Return 0
    End Function
    Public Overridable Function getIntermediateSectionLinear(sec2 As Object, per As Double)
        MsgBox(" deck section not overloaded.")
        Return 0
    End Function
    Public Overridable Function getIntermediateSection(ByRef Li As Double, ByRef splineList As ParabolaSectionData)
        MsgBox(" deck section not overloaded.")
        Return 0
    End Function

    Public Overridable Function GetSplineValue(i)
        MsgBox(" deck section not overloaded.")
        Return 0
    End Function
    Public Overridable Function SplineParNum()
        MsgBox(" deck section not overloaded.")
        Return 0
    End Function
End Class
