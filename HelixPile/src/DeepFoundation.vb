' Declares base classes for pile cross-sections and a container that places sections along a pile.
' Section and ParentSection are mostly overridable members with empty bodies. Their input,
' recorder and drawing routines do nothing here, and their empty functions return Nothing, until a
' derived class overrides them. The concrete behaviour shown is small: Section returns its d field
' or zeros, and builds a fibre section with zero GJ. ParentSection returns OpenseesSectionid.
' Piles keeps three parallel lists that addSection fills together and clearSections empties
' together. nodeResults is a plain record of node coordinates, displacements and spring forces.
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Linq

''' <summary>
''' Nothing inside Section writes its Friend fields, so d, d_x, d_y, EI, GENERAL_TYPE and
''' hassteelbeams keep their defaults (0 or False) unless other code in the same assembly sets them.
''' SteelSections is a fresh empty list for each instance.
''' </summary>
Public Class Section
    ' So a section is composed of 
    ' -  Steel Sections
    ' -  Concrete Sections

    Friend d As Single                               ' total diameter of the section
    Friend d_x As Single                             ' diameter in x direction
    Friend d_y As Single                             ' diamter in y direction
    Friend EI As Double                              ' Flexural Stiffness of the Section

    Friend SteelSections As New List(Of SteelBeam)   ' List of Steel Sections that are embedded in the pile section
    Friend hassteelbeams As Boolean                  ' Boolean to specify that the section has been provided with embedded steel sections

    Friend GENERAL_TYPE As Integer

    ''' <summary>
    ''' The empty constructor leaves every field at its default; only the SteelSections initializer
    ''' runs.
    ''' </summary>
    Public Sub New()

    End Sub
    ' variables
    '   d = Total external diameter

    Public Overridable Sub inputElastic(ID, Area, youngmodulus, Iy, Iz, mass, D, Optional Dy = 0)

    End Sub

    ''' <summary>
    ''' Like the other input routines in Section, this has no effect unless a derived class
    ''' overrides it.
    ''' </summary>
    Public Overridable Sub inputSteelPipe(ByVal steelid, ByVal ConfconcId, ByVal ConcId, ByVal Din, ByVal Dout, ByVal Es,
                             Optional Dgrout = 0, Optional ByVal Ec = 0,
                             Optional ByVal Dexternal = 0, Optional hexternal = 0)

    End Sub


    Public Overridable Sub inputSteelIbeam(ByVal steelid, ByVal ConfconcId, ByVal concId, ByVal bf, ByVal tf, ByVal H, ByVal tw, ByVal Es, ByVal J, ByVal I,
                              Optional ByVal Dgrout = 0, Optional ByVal Ec = 0)
    End Sub

    Public Overridable Sub inputSteelHollowSquare(ByVal steelid, ByVal ConfconcId, ByVal concId, ByVal b, ByVal t, ByVal Es,
                                    Optional Dgrout = 0, Optional ByVal Ec = 0,
                                 Optional ByVal Dexternal = 0, Optional hexternal = 0)

    End Sub

    Public Overridable Sub inputSteelSolidSquare(ByVal steelid, ByVal concId, ByVal b, ByVal Es,
                                    Optional Dgrout = 0, Optional ByVal Ec = 0,
                                 Optional ByVal Dexternal = 0, Optional hexternal = 0)

    End Sub
    Public Overridable Sub inputConcreteCircular(ByVal ConfinedConcreteID, ByVal UnconfinedConcreteID, steelId, ByVal D, ByVal hc,
                                        ByVal numbars, ByVal bararea, Ec)

    End Sub

    Public Overridable Sub inputStoneCircular(ByVal stoneMatID As Integer, D As Double, Ec As Double)

    End Sub

    Public Overridable Sub inputConcreteRectangular(ByVal ConfinedConcreteID, ByVal UnconfinedConcreteID, steelId, ByVal h, ByVal b, ByVal hc, ByVal numbarsx, ByVal numbarsy,
       ByVal barArea, ByVal Ec)

    End Sub


    Public Overridable Sub inputConcreteCircularHollow(ByVal ConfinedConcreteID, ByVal UnconfinedConcreteID, steelId,
                               ByVal Di, ByVal Dout, ByVal hc, ByVal numbars, ByVal bararea, Ec)


    End Sub

    Public Overridable Sub InputIbeam(ByVal mattag, ByVal Bf, ByVal H, ByVal tw, ByVal tf, ByVal Es, ByVal J)

    End Sub

    Public Overridable Sub InputHS(ByVal mattag, ByVal B, ByVal H, ByVal t, ByVal Es)

    End Sub

    Public Overridable Sub InputPipe(ByVal mattag, ByVal Dpipe, ByVal tpipe, ByVal Es)

    End Sub

    ' end INPUT of material Definitions

    Public Overridable Sub elementRecorder(ByVal id, ByVal nodei, ByVal nodej)

    End Sub


    Public Overridable Sub elementRecorder3D(ByVal id, ByVal nodei, ByVal nodej, ByVal geotrid)


    End Sub


    Public Overridable Sub SectionRecorder(ByVal id)

    End Sub


    ''' <summary>
    ''' This is not overridable, so every subclass reports the shared d field, boxed as Object.
    ''' </summary>
    Public Function diameter() As Object
        diameter = d
    End Function

    ''' <summary>
    ''' The base getters return a boxed Integer 0, so arithmetic on the result relies on late
    ''' binding at run time.
    ''' </summary>
    Public Overridable Function getIy() As Object
        getIy = 0
    End Function

    Public Overridable Function GetIz() As Object
        GetIz = 0
    End Function

    Public Overridable Function getA() As Object
        getA = 0
    End Function

    Public Overridable Function getE() As Object
        getE = 0
    End Function


    ''' <summary>
    ''' Dict is passed ByRef but neither read nor changed here. Each call builds a new
    ''' FEfibersection from a GJ of 0.
    ''' </summary>
    Public Overridable Function GetFiberSectionDeepFEM(ByRef Dict As Dictionary(Of Integer, Integer)) As FEfibersection
        Dim GJ As Double = 0
        Return New FEfibersection(GJ)
    End Function


End Class


''' <summary>
''' Declares no members, so an instance carries no data.
''' </summary>
Class elementResults

End Class

''' <summary>
''' Fields declared without a type are Object, so they accept values of any type. Each instance
''' holds one node's position (x, z), its id, displacements ux, uz and rotation ry, and two spring
''' forces.
''' </summary>
Class nodeResults

    Public x
    Public z
    Public id
    Public ux, uz, ry
    Public PYspringForce, QZspringforce
End Class


''' <summary>
''' Index i in sections, Lin and Lfinal describes one pile segment, so the three lists must always
''' have equal length. addSection and clearSections are the only routines that change Lin and
''' Lfinal.
''' </summary>
Public Class Piles

    ' This Defines a collection of Pile Sections and corresponding metrology

    Public sections As New List(Of ParentSection)

    ''' <summary>
    ''' ArrayList stores values as Object, so distances keep whatever numeric type the caller
    ''' passed. Both lists are Private and have no accessor here.
    ''' </summary>
    Private Lin As New ArrayList      ' Initial Distance from Pile Start
    Private Lfinal As New ArrayList      ' Final Distance from Pile Start

    ''' <summary>
    ''' The section argument is Object. Converting it into List(Of ParentSection) throws
    ''' InvalidCastException if it is not a ParentSection, and because that happens before Lin and
    ''' Lfinal are touched, the lists stay aligned. Example: adding A with 0, 10 and then B with 10,
    ''' 25 gives sections(1) = B, Lin(1) = 10 and Lfinal(1) = 25. The distances are stored
    ''' unchanged, with no ordering check.
    ''' </summary>
    Sub addSection(ByRef section, ByVal Li, ByVal Lf)
        sections.Add(section)
        Lin.Add(Li)
        Lfinal.Add(Lf)

    End Sub

    ''' <summary>
    ''' The section argument is unused. All three lists are emptied, so they stay the same length.
    ''' </summary>
    Sub clearSections(ByRef section)
        sections.Clear()
        Lin.Clear()
        Lfinal.Clear()
    End Sub


End Class
''' <summary>
''' Name, SectionType and OpenseesSectionid are public fields that default to Nothing or 0. The
''' constants supply ids for material kinds, section families and shapes.
''' </summary>
Public Class ParentSection

    Public Name As String
    Public SectionType As Integer

    ''' <summary>
    ''' The id groups reuse the same numbers: Const_SteelSectionId, Const_ConcCircId and
    ''' Const_SteelId are all 0. A bare number therefore only has meaning together with the group it
    ''' was compared against. The shape ids shown are 0 to 4 and 8.
    ''' </summary>
    Public Const Const_SteelSectionId = 0
    Public Const Const_ConcreteSectionId = 1

    Public Const Const_ConcCircId = 0
    Public Const Const_CocRecId = 1
    Public Const Const_ConOctId = 2
    Public Const Const_ConCircHoId = 8
    Public Const Const_SteelVarSec = 3

    Public Const Const_timberCirId = 4

    Public Const Const_SteelId = 0
    Public Const Const_ConcreteId = 1
    Public Const const_TimberId = 2


    ''' <summary>
    ''' sectionid returns this value; it defaults to 0 until assigned.
    ''' </summary>
    Public OpenseesSectionid As Integer


    ''' <summary>
    ''' The empty functions here have no return type and no body, so in the base class they return
    ''' Nothing.
    ''' </summary>
    Public Overridable Function CheckMaterialIndexes()

    End Function

    Public Overridable Function getE()
    End Function

    ''' <summary>
    ''' getI, getA, getAbearing, getD, getDside, getPerimeter and DrawSection share the optional
    ''' trio percentage = 1, previousSectionId = 0 and isNonPrismatic = False. Callers can therefore
    ''' pass the same arguments to any of them.
    ''' </summary>
    Public Overridable Function getI(Optional percentage As Single = 1,
                            Optional ByVal previousSectionId As Integer = 0,
                            Optional isNonPrismatic As Boolean = False)
    End Function
    Public Overridable Function getA(Optional ByVal Isplugged As Boolean = False,
                            Optional percentage As Single = 1,
                            Optional ByVal previousSectionId As Integer = 0,
                            Optional isNonPrismatic As Boolean = False)

    End Function

    Public Overridable Function getAbearing(Optional ByVal Isplugged As Boolean = False,
                          Optional percentage As Single = 1,
                          Optional ByVal previousSectionId As Integer = 0,
                          Optional isNonPrismatic As Boolean = False)

    End Function


    Public Overridable Function getAbearingSoil(Optional ByVal Isplugged As Boolean = False)

    End Function


    Public Overridable Sub calculateLinearParameters()

    End Sub

    Public Function sectionid()
        sectionid = OpenseesSectionid
    End Function

    ''' <summary>
    ''' previoussectionid and percentage are ByRef, so an override may write new values back into
    ''' the caller's variables.
    ''' </summary>
    Public Overridable Function getElasticSection(ByVal id, ByVal scaleA, ByVal scaleX, ByVal scaleE, ByVal scaleI,
                                              Optional istapered = False,
    Optional ByRef previoussectionid = 0,
        Optional ByRef percentage = 1
                                              )

    End Function

    Public Overridable Function getD(Optional percentage As Single = 1,
                           Optional ByVal previousSectionId As Integer = 0,
                           Optional isNonPrismatic As Boolean = False)
    End Function

    Public Overridable Function getDside(Optional percentage As Single = 1,
                                         Optional ByVal previousSectionId As Integer = 0,
                                         Optional isNonPrismatic As Boolean = False)
    End Function
    Public Overridable Function getPerimeter(Optional percentage As Single = 1,
                                             Optional ByVal previousSectionId As Integer = 0,
                                             Optional isNonPrismatic As Boolean = False)
    End Function

    Public Overridable Function SectionDefinition()

    End Function

    Public Overridable Function getExternalMaterial()

    End Function
    Public Overridable Function cloneMe()

    End Function
    ''' <summary>
    ''' D2 and Tp2 are ByRef Single, so an override can hand extra values back to the caller through
    ''' them.
    ''' </summary>
    Public Overridable Function getSectionDescription(Optional ByVal istampered As Boolean = False, Optional ByRef D2 As Single = 0, Optional ByRef Tp2 As Single = 0)
    End Function

    Public Overridable Function getOmega(Optional ByRef tampered = False, Optional ByRef previousSectionid = 0, Optional ByRef Li = 0)

    End Function

    ''' <summary>
    ''' The PictureBox and Graphics are passed ByRef, and the base body draws nothing.
    ''' </summary>
    Public Overridable Sub DrawSection(ByRef illustration As Windows.Forms.PictureBox, ByRef graphics As System.Drawing.Graphics,
                                  Optional percentage As Single = 1,
                          Optional ByVal previousSectionId As Integer = 0,
                          Optional isNonPrismatic As Boolean = False)

    End Sub

    ''' <summary>
    ''' DrawSide also receives a BufferedGraphics, scale factors and position values (Lall, DL, Li,
    ''' pointofAxis), all unused in the base.
    ''' </summary>
    Public Overridable Sub DrawSide(ByRef illustration As Windows.Forms.PictureBox, ByRef graphics As System.Drawing.Graphics, ByRef mybuffer As System.Drawing.BufferedGraphics,
        ByVal Lall As Single, ByVal DL As Single, ByVal Li As Single, ByVal scaleX As Single,
        ByVal scaleY As Single, ByVal pointofAxis As Single, Optional ByVal isNonPrismatic As Boolean = False, Optional ByVal previousSectionId As Integer = 0)

    End Sub


    ''' <summary>
    ''' Most arguments are ByRef, so an override can change the caller's diameter, bar counts, areas
    ''' or casing values.
    ''' </summary>
    Public Overridable Sub ConcreteCircInput(ByRef diameter, ByRef hc, ConcreteId, SteelRebarId, ByRef NLong,
                                                    ByRef Along, ByRef Nbundle, ByRef Atrans, ByRef Strans,
                    Optional ByRef externalcasing = False, Optional ByRef tf = 0, Optional ByRef steelcasingid = 0)

    End Sub
    Public Overridable Sub ConcreteOctaInput(ByRef S, ByRef hc, ConcreteId, SteelRebarId, ByRef NLong,
                                                ByRef Along, ByRef Nbundle, ByRef Atrans, ByRef Strans,
                    Optional ByRef externalcasing = False, Optional ByRef tf = 0, Optional ByRef steelcasingid = 0)

    End Sub
    ''' <summary>
    ''' Unlike the circular and octagonal inputs, dimensions and bar counts are ByVal here, so an
    ''' override cannot change the caller's copies. Atrans, Strans and the casing arguments are
    ''' still ByRef.
    ''' </summary>
    Public Overridable Sub ConcreteRectangularInput(ByVal W, ByVal H, ByVal hcW, ByVal hcH, ConcreteId, SteelRebarId,
                       ByVal NlongTop, ByVal NlongBottom, ByVal NlongLeft, ByVal NlongRight, ByVal DlongTop, ByVal DlongBottom,
                       ByVal DlongRight, ByVal DlongLeft, ByRef Atrans, ByRef Strans, ByVal Nstirrups,
                       Optional ByRef externalcasing = False, Optional ByRef tf = 0, Optional ByRef steelcasingid = 0)

    End Sub

    ''' <summary>
    ''' The steel input routines share a trailing list of parameters covering grout, reinforcement
    ''' and external casing. Only H and th are ByRef here.
    ''' </summary>
    Public Overridable Sub SteelSquareTubularInput(ByVal name, ByRef H, ByRef th, ByVal tb, ByVal b, ByVal hasgrouting, ByVal concretegroutid,
                                                      ByVal d, ByVal hc, ByVal hasReinforcement, ByVal SteelRebarId, ByVal Nlong, ByVal Along,
                                                       ByVal Nbundle, ByVal externalcasing, ByVal tfex, ByVal Dex, ByVal SteelCasingId)
    End Sub

    Public Overridable Sub SteelSquareSolidInput(ByVal name, ByRef H, ByVal B, ByVal hasgrouting, ByVal concretegroutid,
                                                      ByVal d, ByVal hc, ByVal hasReinforcement, ByVal SteelRebarId, ByVal Nlong, ByVal Along,
                                                       ByVal Nbundle, ByVal externalcasing, ByVal tfex, ByVal Dex, ByVal SteelCasingId)
    End Sub

    Public Overridable Sub SteelPipeInput(ByVal name, ByVal dpipe, ByVal tf, ByVal hasgrouting, ByVal concretegroutid,
                                                      ByVal d, ByVal hc, ByVal hasReinforcement, ByVal SteelRebarId, ByVal Nlong, ByVal Along,
                                                       ByVal Nbundle, ByVal externalcasing, ByVal tfex, ByVal Dex, ByVal SteelCasingId)
    End Sub


    ''' <summary>
    ''' Hw and tw are ByRef, so an override can adjust the caller's web dimensions.
    ''' </summary>
    Public Overridable Sub SteelIsecInput(ByVal name, ByRef Hw, ByRef tw, ByVal tf, ByVal bf, ByVal hasgrouting, ByVal concretegroutid,
                                                      ByVal d, ByVal hc, ByVal hasReinforcement, ByVal SteelRebarId, ByVal Nlong, ByVal Along,
                                                       ByVal Nbundle, ByVal externalcasing, ByVal tfex, ByVal Dex, ByVal SteelCasingId)
    End Sub


    Public Overridable Sub SteelCircularInput(ByVal name, ByVal dpipe, ByVal hasgrouting, ByVal concretegroutid,
                                                      ByVal d, ByVal hc, ByVal hasReinforcement, ByVal SteelRebarId, ByVal Nlong, ByVal Along,
                                                       ByVal Nbundle, ByVal externalcasing, ByVal tfex, ByVal Dex, ByVal SteelCasingId)
    End Sub


End Class
