' Defines a ParentSection subtype that holds two section references and overrides the base class's
' stiffness, geometry, cloning, definition, drawing and input members. Every override here has an
' empty body. The functions, declared without As, therefore return Nothing as Object, and the subs
' change neither their ByRef arguments nor the graphics they receive.
Imports MathNet.Numerics.Distributions

''' <summary>
''' 3D non-prismatic section class
''' </summary>
Public Class NonPrismaticSec : Inherits ParentSection
    ''' <summary>
    ''' Dim at class level gives Private access. The parameterless constructor assigns neither
    ''' field, so both start as Nothing.
    ''' </summary>
    Dim section1 As ParentSection
    Dim section2 As ParentSection
    Public Sub New()
    End Sub

    Public Overrides Function getE()

    End Function
    ''' <summary>
    ''' The optional parameters repeat the base signature so the override matches it. percentage
    ''' defaults to 1, and the % type character makes previousSectionId an Integer.
    ''' </summary>
    Public Overrides Function getI(Optional percentage As Single = 1, Optional previousSectionId% = 0, Optional isNonPrismatic As Boolean = False)

    End Function
    Public Overrides Function getA(Optional Isplugged As Boolean = False, Optional percentage As Single = 1, Optional previousSectionId% = 0, Optional isNonPrismatic As Boolean = False)

    End Function
    Public Overrides Sub calculateLinearParameters()

    End Sub
    ''' <summary>
    ''' Parameters declared without As are Object. istapered, previoussectionid and percentage are
    ''' ByRef, but nothing is written back to them.
    ''' </summary>
    Public Overrides Function getElasticSection(id, scaleA, scaleX, scaleE, scaleI, Optional istapered = False, Optional ByRef previoussectionid = 0, Optional ByRef percentage = 1)

    End Function

    Public Overrides Function getD(Optional percentage As Single = 1, Optional previousSectionId% = 0, Optional isNonPrismatic As Boolean = False)

    End Function
    Public Overrides Function getDside(Optional percentage As Single = 1, Optional previousSectionId% = 0, Optional isNonPrismatic As Boolean = False)

    End Function

    Public Overrides Function getPerimeter(Optional percentage As Single = 1, Optional previousSectionId% = 0, Optional isNonPrismatic As Boolean = False)

    End Function

    Public Overrides Function SectionDefinition()

    End Function

    Public Overrides Function getExternalMaterial()

    End Function

    ''' <summary>
    ''' Returns Nothing, so a caller that clones this section receives no object.
    ''' </summary>
    Public Overrides Function cloneMe()

    End Function


    ''' <summary>
    ''' Both drawing overrides draw nothing on the PictureBox, the Graphics or the buffer.
    ''' </summary>
    Public Overrides Sub DrawSection(ByRef illustration As PictureBox, ByRef graphics As Graphics, Optional percentage As Single = 1, Optional previousSectionId% = 0, Optional isNonPrismatic As Boolean = False)
    End Sub

    Public Overrides Sub DrawSide(ByRef illustration As PictureBox, ByRef graphics As Graphics, ByRef mybuffer As BufferedGraphics, Lall As Single, DL As Single, Li As Single, scaleX As Single, scaleY As Single, pointofAxis As Single, Optional isNonPrismatic As Boolean = False, Optional previousSectionId As Integer = 0)

    End Sub

    ''' <summary>
    ''' The three input routines take the same arguments as the base class but assign none of them,
    ''' so callers see their ByRef values unchanged.
    ''' </summary>
    Public Overrides Sub ConcreteCircInput(ByRef diameter, ByRef hc, ConcreteId, SteelRebarId, ByRef NLong, ByRef Along, ByRef Nbundle, ByRef Atrans, ByRef Strans, Optional ByRef externalcasing = False, Optional ByRef tf = 0, Optional ByRef steelcasingid = 0)

    End Sub

    Public Overrides Sub ConcreteOctaInput(ByRef S, ByRef hc, ConcreteId, SteelRebarId, ByRef NLong, ByRef Along, ByRef Nbundle, ByRef Atrans, ByRef Strans, Optional ByRef externalcasing = False, Optional ByRef tf = 0, Optional ByRef steelcasingid = 0)

    End Sub

    Public Overrides Sub ConcreteRectangularInput(W, H, hcW, hcH, ConcreteId, SteelRebarId, NlongTop, NlongBottom, NlongLeft, NlongRight, DlongTop, DlongBottom, DlongRight, DlongLeft, ByRef Atrans, ByRef Strans, Nstirrups, Optional ByRef externalcasing = False, Optional ByRef tf = 0, Optional ByRef steelcasingid = 0)

    End Sub
End Class
