' Defines an embankment or breakwater cross-section template and the armor layers placed on it,
' holding slope, crest, wall, toe berm, surcharge and elevation settings as public fields. Clone
' builds an independent copy. WriteToXML emits the fields as child elements of an
' EmbankmentTemplate element, and ReadXML walks child nodes by local name, so a value only comes
' back when the written node name matches a Case in the reader. The Shared helpers wrap these
' per-template calls for lists and look templates up by TAG. The elevation and crest-X accessors
' branch first on UseRTwall, using plain TOP_EL and TOP_WIDTH geometry when it is off and
' combining wall, offset and mode fields when it is on.
Imports System.Xml

Module MOD_EmbankmentTemplate
    ''' <summary>
    ''' A field added here needs matching lines in Clone, WriteToXML and ReadXML to survive copying
    ''' and saving, because each of those methods lists fields one by one.
    ''' </summary>
    Public Class EmbankmentTemplate
        Public NAME As String
        Public TAG As String
        Public TOP_WIDTH As Double = 10.0#
        Public TYPE As Integer ' 0 = 2 slopes , 1 = Breawater singel size, 2 = Breakwater Two slopes with berm

        ''' <summary>
        ''' Valid values for TYPE. An unset TYPE is Integer 0, which is the two-slope case, and
        ''' SetDefaultSingleBreakWater picks 1.
        ''' </summary>
        Public Const TYPE_TWO_SLOPES As Integer = 0
        Public Const TYPE_BREAKWATER_SINGLE As Integer = 1
        Public Const TYPE_BREAKWATER_TWO_SLOPES As Integer = 2
        Public Const TYPE_BREAKWATER_TWO_SLOPES_FLAT_SEGMENT As Integer = 3

        Public IsRevetment As Boolean = False

        Public SLOPE_LEFT_V As Double = 1.0#
        Public SLOPE_LEFT_H As Double = 2.5
        Public SLOPE_RIGHT_V As Double = 1.0# 'only used for TYPE one double Slope
        Public SLOPE_RIGHT_H As Double = 2.5
        Public SOIL_INDEX As Integer = 1
        Public SOIL_TAG As String

        Public SPECIFY_TOP_EL As Boolean
        Public TOP_EL As Double = 20.0#
        Public UseWall As Boolean = False
        Public WallEmbedBelowBase As Double = 10
        Public WallSectionTag As String
        Public WallSectionIndex As Integer
        Public UseStickUpElevation As Boolean
        ''' <summary>
        ''' Besides that case, GetHarborSideTopElevation and GetSeasideTopElevation read this value
        ''' whenever UseRTwall is True. SetDefaultSingleBreakWater derives it as TOP_EL +
        ''' Wall_Height - Wall_BaseThick.
        ''' </summary>
        Public WallTopEL As Double 'ONLY USED IF UseStickUpElevation is true
        Public UseStoneColumns As Boolean

        Public STONEC_SPACING As Double
        ''' <summary>
        ''' Created with the template, so a new instance always has one. Clone replaces it with
        ''' STC.clone, while ReadXML fills this existing object in place.
        ''' </summary>
        Public STC As New StoneColumn

        Public UseGeotextiles As Boolean

        ''' <summary>
        ''' Clone carries over Type, S and IsContinuous of this object; its remaining state comes
        ''' from the constructor's RedimInputParameters call.
        ''' </summary>
        Public SoilReinf As New SoilReinforcement
        Public SoilReinfSpacingV As Double

        Public IncludeAllSoilRstages As Boolean ' JUST AN INDICATOR WHICH STAGES SHOULD BE INCLUDED IN EARTHWORKS ANALYSIS; IF FALSE, ONLY INITIAL STAGE WILL BE INCLUDED

        'Surchage Input
        Public SurchargeType As Integer

        Public qSur As Double 'Distributed surcharge 
        Public NoTracks As Integer = 1

        'Berms
        'RR
        Public UseRTwall As Boolean = False
        Public RT_WallIndex As Integer = -1 '-1 = Design Wall, >=0 = Tabulated Walls
        Public WALL_Thick As Double = 5 'Sigle triangle 
        Public WALL_BaseLength As Double = 10 'Left Flat Segment
        Public Wall_BaseThick As Double = 3.0# 'vertical thickness of base segment
        Public Wall_Height As Double = 12.0# 'total wall height


        Public SPECIFY_TOE_ON_LEFT As Boolean = True
        Public TOE_BERM_WIDTH As Double = 9
        Public TOE_BERM_HEIGHT As Double = 6
        Public TOE_BERM_SLOPE As Double = 1.5 ' horizontal : 1vertical
        Public TOE_BERM_START_OFFSET_HEIGHT As Double = 0
        Public TOE_CORE_EXTENSION As Double = 6.0#
        Public TOE_CORE_HEIGHT As Double = 6.0#

        Public SPECIFY_TOE_ON_RIGHT As Boolean = False
        Public SPECIFY_CORE_EXTENSION_RIGHT As Boolean = False
        Public TOE_CORE_EXTENSION_RIGHT As Double = 6.0#
        Public TOE_CORE_HEIGHT_RIGHT As Double = 6.0#

        'LAYER PARAMETER (not used by abutment template)
        Public ArmorLayers As New List(Of ArmorLayer)
        Public UseFilterLayer As Boolean = False
        Public FilterLayer As New ArmorLayer
        Public SOIL_TAG_TOE_BERM As String = "" ' material to be used for toe Berm
        Public SOIL_TAG_CORE As String = ""

        Public BermLengthFlat As Double = 15.0#
        Public BermFlat_Elevation As Double = -15.0#
        Public FrontSlope_H_V As Double = 1.5

        Public TOP_ROCK_ARMOR_ELEVATION_TYPE As Integer = 0 ' [0] = Relative to wall Height, [1] = Relative to axis bottom elevation

        ''' <summary>
        ''' Values for TOP_ROCK_ARMOR_ELEVATION_TYPE. GetSeasideTopElevation treats 0 as wall top
        ''' minus TOP_ROCK_ELEVATION_OFFSET and returns TOP_ROCK_UserElevation for any other value.
        ''' </summary>
        Public Const TOPROCK_WALL_MINUS_DEPTH As Integer = 0
        Public Const TOPROCK_ELEVATION As Integer = 1
        Public TOP_ROCK_ELEVATION_OFFSET As Double = -3.0 '-> Top Rock Armor El = TopWallhEight - (-3)
        Public TOP_ROCK_UserElevation As Double = 15.0#
        Public TOP_ROCK_ARMOR_Boffset As Double = 10.0# ' horizontal offset of top EL FILL , to seaside of Rubble wall or crownwall[core length]

        Public HarborSide_SurfaceMode As Integer = 0  ' sames as TopWall, Specific El (ground Surface,.....)
        ''' <summary>
        ''' Values for HarborSide_SurfaceMode as read by GetHarborSideTopElevation; a value outside
        ''' 0 to 2 falls back to TOP_EL there.
        ''' </summary>
        Public Const HarborSide_Mode_SameAsTopEL As Integer = 0
        Public Const HarborSide_Mode_DepthBelowWall As Integer = 1
        Public Const HarborSide_Mode_SpecificElevation As Integer = 2
        Public HarborSide_DepthBelowRoadway As Double = 0
        Public HarborSide_SurfaceEL As Double = 0

        Public SubGradeElevationMode As Integer = 0 ' either use elevation of initial stage, or user defined
        ''' <summary>
        ''' Values for SubGradeElevationMode. The mode and SubgradeElevation are stored and
        ''' serialized here, and SetDefaultSingleBreakWater selects the user elevation with a
        ''' unit-dependent SubgradeElevation.
        ''' </summary>
        Public Const Subgrade_UseInitialStage As Integer = 0
        Public Const Subgrade_UserElevation As Integer = 1
        Public SubgradeElevation As Double = 0.0#

        ''' <summary>
        ''' Runs for every instance, including those made by Clone and by ReadXMLlist, so SoilReinf
        ''' has gone through RedimInputParameters(0) before any copy or read touches it.
        ''' </summary>
        Public Sub New()

            SoilReinf.RedimInputParameters(0)

        End Sub

        ''' <summary>
        ''' Builds a new template field by field rather than by memberwise copy, so nested objects
        ''' are not shared: STC, every armor layer and the filter layer are cloned. The constructor
        ''' runs first, so a field listed here takes the source value and a field not listed keeps
        ''' its initializer default.
        ''' </summary>
        Public Function Clone() As EmbankmentTemplate
            Dim TT As New EmbankmentTemplate

            TT.NAME = Me.NAME
            TT.TAG = Me.TAG
            TT.TYPE = Me.TYPE

            TT.TOP_WIDTH = TOP_WIDTH
            TT.TOP_EL = TOP_EL
            TT.SLOPE_LEFT_H = SLOPE_LEFT_H
            TT.SLOPE_LEFT_V = SLOPE_LEFT_V
            TT.SLOPE_RIGHT_H = SLOPE_RIGHT_H
            TT.SLOPE_RIGHT_V = SLOPE_RIGHT_V
            TT.SOIL_INDEX = SOIL_INDEX
            TT.SOIL_TAG = SOIL_TAG
            TT.SPECIFY_TOP_EL = SPECIFY_TOP_EL
            TT.UseWall = UseWall
            TT.WallEmbedBelowBase = WallEmbedBelowBase
            TT.WallSectionIndex = WallSectionIndex
            TT.WallSectionTag = WallSectionTag
            TT.UseStickUpElevation = UseStickUpElevation
            TT.WallTopEL = WallTopEL
            TT.STC = STC.clone
            TT.UseStoneColumns = UseStoneColumns
            TT.STONEC_SPACING = STONEC_SPACING

            TT.UseGeotextiles = UseGeotextiles

            ' Only these three SoilReinf members are copied onto the clone's freshly constructed
            ' SoilReinf.
            TT.SoilReinfSpacingV = SoilReinfSpacingV
            TT.SoilReinf.Type = SoilReinf.Type
            TT.SoilReinf.S = SoilReinf.S
            TT.SoilReinf.IsContinuous = SoilReinf.IsContinuous
            TT.IncludeAllSoilRstages = IncludeAllSoilRstages

            ' Surcharge Input
            TT.SurchargeType = SurchargeType
            TT.qSur = qSur
            TT.NoTracks = NoTracks

            ' new Parameters for 
            TT.UseRTwall = UseRTwall
            TT.RT_WallIndex = RT_WallIndex
            TT.WALL_Thick = WALL_Thick
            TT.WALL_BaseLength = WALL_BaseLength
            TT.Wall_BaseThick = Wall_BaseThick
            TT.Wall_Height = Wall_Height

            TT.TOE_BERM_WIDTH = TOE_BERM_WIDTH
            TT.TOE_BERM_HEIGHT = TOE_BERM_HEIGHT
            TT.TOE_BERM_SLOPE = TOE_BERM_SLOPE
            TT.TOE_BERM_START_OFFSET_HEIGHT = TOE_BERM_START_OFFSET_HEIGHT
            TT.TOE_CORE_EXTENSION = TOE_CORE_EXTENSION
            TT.TOE_CORE_HEIGHT = TOE_CORE_HEIGHT

            ' A fresh list is needed here. Reusing the source list would let edits to one
            ' template's layers change the other's.
            TT.ArmorLayers = New List(Of ArmorLayer)
            For Each AL In ArmorLayers
                TT.ArmorLayers.Add(AL.Clone)
            Next
            TT.UseFilterLayer = UseFilterLayer
            ' If the source FilterLayer is Nothing, the clone keeps the new ArmorLayer that its
            ' own field initializer created.
            If FilterLayer IsNot Nothing Then
                TT.FilterLayer = FilterLayer.Clone
            End If
            TT.SOIL_TAG_TOE_BERM = SOIL_TAG_TOE_BERM
            TT.SOIL_TAG_CORE = SOIL_TAG_CORE

            TT.BermLengthFlat = BermLengthFlat
            TT.BermFlat_Elevation = BermFlat_Elevation
            TT.FrontSlope_H_V = FrontSlope_H_V


            TT.TOP_ROCK_ARMOR_ELEVATION_TYPE = TOP_ROCK_ARMOR_ELEVATION_TYPE
            TT.TOP_ROCK_ELEVATION_OFFSET = TOP_ROCK_ELEVATION_OFFSET
            TT.TOP_ROCK_UserElevation = TOP_ROCK_UserElevation
            TT.TOP_ROCK_ARMOR_Boffset = TOP_ROCK_ARMOR_Boffset

            TT.HarborSide_SurfaceMode = HarborSide_SurfaceMode
            TT.HarborSide_DepthBelowRoadway = HarborSide_DepthBelowRoadway
            TT.HarborSide_SurfaceEL = HarborSide_SurfaceEL


            TT.SubGradeElevationMode = SubGradeElevationMode
            TT.SubgradeElevation = SubgradeElevation


            TT.IsRevetment = IsRevetment

            TT.SPECIFY_TOE_ON_LEFT = SPECIFY_TOE_ON_LEFT
            TT.SPECIFY_TOE_ON_RIGHT = SPECIFY_TOE_ON_RIGHT
            TT.SPECIFY_CORE_EXTENSION_RIGHT = SPECIFY_CORE_EXTENSION_RIGHT
            TT.TOE_CORE_EXTENSION_RIGHT = TOE_CORE_EXTENSION_RIGHT
            TT.TOE_CORE_HEIGHT_RIGHT = TOE_CORE_HEIGHT_RIGHT

            Return TT
        End Function

        ''' <summary>
        ''' Writes one EmbankmentTemplate element whose ID attribute is the caller's string. Each
        ''' number or Boolean goes through VB's implicit conversion to text, so Booleans appear as
        ''' True or False; ReadXML converts them back the same implicit way.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("EmbankmentTemplate")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("NAME", NAME)
            w.WriteElementString("TAG", TAG)

            w.WriteElementString("TYPE", TYPE)
            w.WriteElementString("TOP_WIDTH", TOP_WIDTH)


            w.WriteElementString("TOP_EL", TOP_EL)
            w.WriteElementString("SLOPE_LEFT_H", SLOPE_LEFT_H)
            w.WriteElementString("SLOPE_LEFT_V", SLOPE_LEFT_V)
            w.WriteElementString("SLOPE_RIGHT_H", SLOPE_RIGHT_H)
            w.WriteElementString("SLOPE_RIGHT_V", SLOPE_RIGHT_V)
            w.WriteElementString("SOIL_INDEX", SOIL_INDEX)
            w.WriteElementString("SOIL_TAG", SOIL_TAG)
            w.WriteElementString("SPECIFY_TOP_EL", SPECIFY_TOP_EL)
            w.WriteElementString("UseWall", UseWall)
            w.WriteElementString("WallEmbedBelowBase", WallEmbedBelowBase)
            w.WriteElementString("WallSectionIndex", WallSectionIndex)
            w.WriteElementString("WallSectionTag", WallSectionTag)
            w.WriteElementString("UseStickUpElevation", UseStickUpElevation)
            w.WriteElementString("WallTopEL", WallTopEL)
            w.WriteElementString("UseStoneColumns", UseStoneColumns)
            w.WriteElementString("STONEC_SPACING", STONEC_SPACING)

            w.WriteElementString("UseGeotextiles", UseGeotextiles)

            ' STC is written only when present, so a template whose STC was set to Nothing
            ' produces no stone-column element.
            If Me.STC IsNot Nothing Then STC.WriteToXML(w, "STC")

            ' Surcharge Input
            w.WriteElementString("SurchargeType", SurchargeType)
            w.WriteElementString("qSur", qSur)
            w.WriteElementString("NoTracks", NoTracks)

            ' new Parameters for 
            w.WriteElementString("UseRTwall", UseRTwall)
            w.WriteElementString("RT_WallIndex", RT_WallIndex)
            w.WriteElementString("WALL_Thick", WALL_Thick)
            w.WriteElementString("WALL_BaseLength", WALL_BaseLength)
            w.WriteElementString("Wall_BaseThick", Wall_BaseThick)
            w.WriteElementString("Wall_Height", Wall_Height)

            w.WriteElementString("TOE_BERM_WIDTH", TOE_BERM_WIDTH)
            w.WriteElementString("TOE_BERM_HEIGHT", TOE_BERM_HEIGHT)
            w.WriteElementString("TOE_BERM_SLOPE", TOE_BERM_SLOPE)
            w.WriteElementString("TOE_BERM_START_OFFSET_HEIGHT", TOE_BERM_START_OFFSET_HEIGHT)
            w.WriteElementString("TOE_CORE_EXTENSION", TOE_CORE_EXTENSION)
            w.WriteElementString("TOE_CORE_HEIGHT", TOE_CORE_HEIGHT)
            ' Armor layers are written in list order, each with the same ID, so their position is
            ' the only thing that distinguishes them.
            For Each AL In ArmorLayers
                AL.WriteToXML(w, "ArmorLayer")
            Next
            w.WriteElementString("UseFilterLayer", UseFilterLayer)
            If FilterLayer IsNot Nothing Then
                FilterLayer.WriteToXML(w, "FilterLayer")
            End If
            w.WriteElementString("SOIL_TAG_TOE_BERM", SOIL_TAG_TOE_BERM)
            w.WriteElementString("SOIL_TAG_CORE", SOIL_TAG_CORE)

            w.WriteElementString("BermLengthFlat", BermLengthFlat)
            w.WriteElementString("BermFlat_Elevation", BermFlat_Elevation)
            w.WriteElementString("FrontSlope_H_V", FrontSlope_H_V)

            w.WriteElementString("TOP_ROCK_ARMOR_ELEVATION_TYPE", TOP_ROCK_ARMOR_ELEVATION_TYPE)
            w.WriteElementString("TOP_ROCK_ELEVATION_OFFSET", TOP_ROCK_ELEVATION_OFFSET)
            w.WriteElementString("TOP_ROCK_UserElevation", TOP_ROCK_UserElevation)
            w.WriteElementString("TOP_ROCK_ARMOR_Boffset", TOP_ROCK_ARMOR_Boffset)

            w.WriteElementString("HarborSide_SurfaceMode", HarborSide_SurfaceMode)
            w.WriteElementString("HarborSide_DepthBelowRoadway", HarborSide_DepthBelowRoadway)
            w.WriteElementString("HarborSide_SurfaceEL", HarborSide_SurfaceEL)

            w.WriteElementString("SubGradeElevationMode", SubGradeElevationMode)
            w.WriteElementString("SubgradeElevation", SubgradeElevation)

            w.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Assigns fields from child nodes by LocalName. Unknown names are ignored and absent ones
        ''' keep their current values, so reading into a freshly constructed template leaves missing
        ''' fields at their initializer defaults. Text is converted implicitly to each field's type,
        ''' so non-numeric text in a numeric element raises a conversion error.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As XmlNodeList)

            For Each w As XmlNode In wl

                Select Case w.LocalName
                    Case "NAME" : NAME = w.InnerText
                    Case "TAG" : TAG = w.InnerText

                    Case "TYPE" : TYPE = w.InnerText
                    Case "TOP_WIDTH" : TOP_WIDTH = w.InnerText


                    Case "TOP_EL" : TOP_EL = w.InnerText
                    Case "SLOPE_LEFT_H" : SLOPE_LEFT_H = w.InnerText
                    Case "SLOPE_LEFT_V" : SLOPE_LEFT_V = w.InnerText
                    Case "SLOPE_RIGHT_H" : SLOPE_RIGHT_H = w.InnerText
                    Case "SLOPE_RIGHT_V" : SLOPE_RIGHT_V = w.InnerText
                    Case "SOIL_INDEX" : SOIL_INDEX = w.InnerText
                    Case "SOIL_TAG" : SOIL_TAG = w.InnerText
                    Case "SPECIFY_TOP_EL" : SPECIFY_TOP_EL = w.InnerText
                    Case "UseWall" : UseWall = w.InnerText
                    Case "WallEmbedBelowBase" : WallEmbedBelowBase = w.InnerText
                    Case "WallSectionIndex" : WallSectionIndex = w.InnerText
                    Case "WallSectionTag" : WallSectionTag = w.InnerText
                    Case "UseStickUpElevation" : UseStickUpElevation = w.InnerText
                    Case "WallTopEL" : WallTopEL = w.InnerText
                    Case "UseStoneColumns" : UseStoneColumns = w.InnerText

                    Case "STONEC_SPACING" : STONEC_SPACING = w.InnerText

                    Case "UseGeotextiles"
                        UseGeotextiles = w.InnerText


                    ' Stone-column data is read into the existing STC instance rather than
                    ' replacing it.
                    Case "StoneColumn"
                        Me.STC.ReadXML(w.ChildNodes)

                    ' Surcharge Input
                    Case "SurchargeType" : SurchargeType = w.InnerText
                    Case "qSur" : qSur = w.InnerText
                    Case "NoTracks" : NoTracks = w.InnerText

                    ' new Parameters for 
                    Case "UseRTwall" : UseRTwall = w.InnerText
                    Case "RT_WallIndex" : RT_WallIndex = w.InnerText
                    Case "WALL_Thick" : WALL_Thick = w.InnerText
                    Case "WALL_BaseLength" : WALL_BaseLength = w.InnerText
                    Case "Wall_BaseThick" : Wall_BaseThick = w.InnerText
                    Case "Wall_Height" : Wall_Height = w.InnerText

                    Case "TOE_BERM_WIDTH" : TOE_BERM_WIDTH = w.InnerText
                    Case "TOE_BERM_HEIGHT" : TOE_BERM_HEIGHT = w.InnerText
                    Case "TOE_BERM_SLOPE" : TOE_BERM_SLOPE = w.InnerText
                    Case "TOE_BERM_START_OFFSET_HEIGHT" : TOE_BERM_START_OFFSET_HEIGHT = w.InnerText
                    Case "TOE_CORE_EXTENSION" : TOE_CORE_EXTENSION = w.InnerText
                    Case "TOE_CORE_HEIGHT" : TOE_CORE_HEIGHT = w.InnerText
                    ' Each ArmorLayer node appends a new layer, so reading twice into the same
                    ' template accumulates layers. A fresh template starts with an empty list.
                    Case "ArmorLayer"
                        Dim L As New ArmorLayer
                        L.ReadXML(w.ChildNodes)
                        ArmorLayers.Add(L)
                    Case "UseFilterLayer" : UseFilterLayer = w.InnerText
                    ' Reads into the existing FilterLayer object, so FilterLayer must not be
                    ' Nothing when this node is met.
                    Case "FilterLayer"
                        FilterLayer.ReadXML(w.ChildNodes)
                    Case "SOIL_TAG_TOE_BERM" : SOIL_TAG_TOE_BERM = w.InnerText
                    Case "SOIL_TAG_CORE" : SOIL_TAG_CORE = w.InnerText

                    Case "BermLengthFlat" : BermLengthFlat = w.InnerText
                    Case "BermFlat_Elevation" : BermFlat_Elevation = w.InnerText
                    Case "FrontSlope_H_V" : FrontSlope_H_V = w.InnerText

                    Case "TOP_ROCK_ARMOR_ELEVATION_TYPE" : TOP_ROCK_ARMOR_ELEVATION_TYPE = w.InnerText
                    Case "TOP_ROCK_ELEVATION_OFFSET" : TOP_ROCK_ELEVATION_OFFSET = w.InnerText
                    Case "TOP_ROCK_UserElevation" : TOP_ROCK_UserElevation = w.InnerText
                    Case "TOP_ROCK_ARMOR_Boffset" : TOP_ROCK_ARMOR_Boffset = w.InnerText

                    Case "HarborSide_SurfaceMode" : HarborSide_SurfaceMode = w.InnerText
                    Case "HarborSide_DepthBelowRoadway" : HarborSide_DepthBelowRoadway = w.InnerText
                    Case "HarborSide_SurfaceEL" : HarborSide_SurfaceEL = w.InnerText
                    Case "SubGradeElevationMode" : SubGradeElevationMode = w.InnerText
                    Case "SubgradeElevation" : SubgradeElevation = w.InnerText

                End Select
            Next


        End Sub


        ''' <summary>
        ''' Wraps the templates in one element named GENNAME and gives each template its zero-based
        ''' position as ID. The Integer i is converted for the ByRef String parameter, so the IDs
        ''' read 0, 1, 2 and so on.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of EmbankmentTemplate), Optional ByRef GENNAME As String = "EmbankmentTemplateList")

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")
            Dim i As Integer = -1
            For Each S In L
                i += 1
                S.WriteToXML(w, i)
            Next
            w.WriteEndElement()

        End Sub

        Public Shared Sub ReadXMLlist(ByRef wl As XmlNodeList, ByRef L As List(Of EmbankmentTemplate))

            ' L is ByRef, so the caller's variable is replaced by a new list and any templates it
            ' held before are dropped. Nodes other than EmbankmentTemplate are skipped.
            L = New List(Of EmbankmentTemplate)
            For Each w As XmlNode In wl
                Select Case w.LocalName
                    Case "EmbankmentTemplate"
                        Dim S As New EmbankmentTemplate
                        S.ReadXML(w.ChildNodes)
                        L.Add(S)

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Returns the first template whose TAG equals mytag, or Nothing when none matches. When
        ''' TAGs are duplicated, the later templates are never reached.
        ''' </summary>
        Public Shared Function ReturnBasedOnTag(ByRef mytag As String, ByRef L As List(Of EmbankmentTemplate)) As EmbankmentTemplate
            For Each S In L
                If S.TAG = mytag Then Return S
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Index counterpart of ReturnBasedOnTag. It returns the first matching position, or -1 for
        ''' a Nothing list, an empty list or no match.
        ''' </summary>
        Public Shared Function ReturnIndexBasedOnTag(ByRef mytag As String, ByRef L As List(Of EmbankmentTemplate)) As Integer
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1
            For i As Integer = 0 To L.Count - 1
                If L(i).TAG = mytag Then Return i
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Without the RT wall, the harbor side is simply TOP_EL. With it, DepthBelowWall computes
        ''' WallTopEL - Wall_Height + Wall_BaseThick - depth. With the single-breakwater defaults
        ''' (TOP_EL 15, Wall_Height 15, Wall_BaseThick 3, so WallTopEL 27) and depth 0, this gives
        ''' 27 - 15 + 3 = 15, back at TOP_EL; a depth of 2 gives 13.
        ''' </summary>
        Public Function GetHarborSideTopElevation() As Double

            Dim TT As Double = TOP_EL
            If Not UseRTwall Then
                Return TT
            End If
            ' Any mode outside the three constants leaves TT at TOP_EL.
            Select Case HarborSide_SurfaceMode

                Case HarborSide_Mode_DepthBelowWall
                    TT = WallTopEL - Wall_Height + Wall_BaseThick - HarborSide_DepthBelowRoadway

                Case HarborSide_Mode_SameAsTopEL
                    Return TT

                Case HarborSide_Mode_SpecificElevation
                    Return HarborSide_SurfaceEL

            End Select
            Return TT

        End Function

        ''' <summary>
        ''' Without the RT wall, this returns TOP_EL. With it, type 0 returns WallTopEL minus
        ''' TOP_ROCK_ELEVATION_OFFSET: WallTopEL 27 and offset 7 give 20, and the field's default
        ''' offset of -3 puts the result 3 above the wall top. Any other type reaches the second
        ''' Case, which compares the field with itself, and returns TOP_ROCK_UserElevation.
        ''' </summary>
        Public Function GetSeasideTopElevation() As Double
            If Not UseRTwall Then
                Return TOP_EL
            End If

            Select Case TOP_ROCK_ARMOR_ELEVATION_TYPE
                Case TOPROCK_WALL_MINUS_DEPTH

                    If UseRTwall Or UseWall Then
                        Return WallTopEL - TOP_ROCK_ELEVATION_OFFSET
                    End If
                    Dim tt As Double = TOP_EL
                    For Each AL In ArmorLayers
                        tt += AL.Thickness
                    Next
                    Return tt

                Case TOP_ROCK_ARMOR_ELEVATION_TYPE

                    Return TOP_ROCK_UserElevation

            End Select
        End Function ' returns either wall Top elevation aboce crown of embankemnt , or top of Rock Armor layer,depending on point location and naming of variables

        ''' <summary>
        ''' Without the RT wall, the crest is centred on xREF, so TOP_WIDTH 30 and xREF 100 give a
        ''' seaside crest at 85. With the wall, the crest starts TOP_ROCK_ARMOR_Boffset seaward of
        ''' xREF, so Boffset 10 gives 90.
        ''' </summary>
        Public Function GetSeaSideCrestX(ByRef xREF As Double) As Double ' gives the crest for different layers of the embankment
            If Not UseRTwall Then

                Return xREF - TOP_WIDTH / 2
            End If
            Return xREF - TOP_ROCK_ARMOR_Boffset
        End Function

        ''' <summary>
        ''' In both branches the harbor-side crest lies TOP_WIDTH from the seaside crest: 100 + 15 =
        ''' 115 without the wall in the example above, and 90 + 30 = 120 with it.
        ''' </summary>
        Public Function GetHarborSideCrestX(ByRef xREF As Double) As Double ' gives the crest for different layers of the embankment
            If Not UseRTwall Then

                Return xREF + TOP_WIDTH / 2
            End If
            Return GetSeaSideCrestX(xREF) + TOP_WIDTH

        End Function

        ''' <summary>
        ''' With the RT wall, the seaside offset cancels out: (xREF - Boffset) + Boffset +
        ''' WALL_BaseLength = xREF + WALL_BaseLength, for example 100 + 15 = 115. Without it, the
        ''' caller-supplied WallWidth is added to xREF instead.
        ''' </summary>
        Public Function GetHarborSideSurfaceX0(ByRef xREF As Double, ByRef WallWidth As Double) As Double
            If Not UseRTwall Then

                Return xREF + WallWidth
            End If
            Return GetSeaSideCrestX(xREF) + (TOP_ROCK_ARMOR_Boffset + WALL_BaseLength)

        End Function

        ''' <summary>
        ''' Empties ArmorLayers, so a template set up through SetDefaultSingleBreakWater ends with
        ''' no armor layers and only its filter layer configured.
        ''' </summary>
        Public Sub SetDefaultArmorLayers(ByRef MyI As ProjectInformation)

            ArmorLayers.Clear()
            Dim i As Integer = MyI.UnitSystem

        End Sub
        ''' <summary>
        ''' Sets up a crown-wall breakwater in two passes: imperial-sized values first, then a
        ''' metric-sized set that overrides the dimensional values when UnitSystem is above 1.
        ''' WallTopEL is derived only after that branch, so it uses the final numbers: 15 + 15 - 3 =
        ''' 27 for the first set and 8 + 5 - 1 = 12 for the second.
        ''' </summary>
        Public Sub SetDefaultSingleBreakWater(ByRef MyI As ProjectInformation)
            STONEC_SPACING = 8.0#
            SoilReinf.SetDefaultRFs(MyI.UnitSystem)
            SoilReinf.Type = 1
            SoilReinfSpacingV = 1
            SoilReinf.S = 1
            SoilReinf.IsContinuous = True

            NAME = "Typical breakwater with crown wall"
            TOP_WIDTH = 30
            UseRTwall = True
            Wall_Height = 15.0#
            WALL_Thick = 5
            Wall_BaseThick = 3
            WALL_BaseLength = 15
            TOP_ROCK_ELEVATION_OFFSET = 7
            TOP_EL = 15
            FilterLayer.Thickness = 3
            SLOPE_LEFT_H = 2
            SLOPE_RIGHT_H = 1.5
            SLOPE_LEFT_V = 1
            SLOPE_RIGHT_V = 1
            TOE_BERM_HEIGHT = 6
            TOE_BERM_WIDTH = 10
            TOE_CORE_EXTENSION = 6
            TOE_CORE_HEIGHT = 6
            TOE_BERM_SLOPE = 1.5
            SubgradeElevation = -30.0#
            SOIL_INDEX = -1
            SOIL_TAG = ""
            SOIL_TAG_CORE = ""


            ' Fields not reassigned here, such as TOE_BERM_SLOPE and STONEC_SPACING, keep the
            ' first-pass values in either unit system.
            If (MyI.UnitSystem > 1) Then

                ' metric units
                Wall_Height = 5.0#
                WALL_Thick = 1.5
                Wall_BaseThick = 1
                WALL_BaseLength = 5
                TOP_ROCK_ELEVATION_OFFSET = 2
                TOP_EL = 8
                FilterLayer.Thickness = 1
                SubgradeElevation = -10.0#
                SLOPE_LEFT_H = 2
                SLOPE_RIGHT_H = 1
                SLOPE_LEFT_V = 1
                SLOPE_RIGHT_V = 1
                TOE_BERM_HEIGHT = 2
                TOE_BERM_WIDTH = 4
                TOE_CORE_EXTENSION = 2
                TOE_CORE_HEIGHT = 2
                TOP_WIDTH = 17.5

            End If

            HarborSide_SurfaceMode = HarborSide_Mode_DepthBelowWall
            TOP_ROCK_ARMOR_ELEVATION_TYPE = TOPROCK_WALL_MINUS_DEPTH
            TYPE = TYPE_BREAKWATER_SINGLE
            UseRTwall = True 'yes , design wall
            ' This choice makes WallTopEL - Wall_Height + Wall_BaseThick equal TOP_EL, so the
            ' harbor-side DepthBelowWall formula with zero depth lands on the crest elevation.
            WallTopEL = TOP_EL + Wall_Height - Wall_BaseThick


            SetDefaultArmorLayers(MyI)
            UseFilterLayer = True
            ' Side is assigned twice. The second value, 2, is the one kept, and
            ' ArmorLayer.ExtendFull returns True only for 2.
            FilterLayer.Side = 0   ' both sides
            FilterLayer.SOIL_TAG = ""
            FilterLayer.ArmorType = 0
            FilterLayer.Side = 2 ' layer on left side extends to rand of crest

            SubGradeElevationMode = Subgrade_UserElevation
            ' This overrides the DepthBelowWall mode set above, so the finished template reports
            ' TOP_EL as the harbor-side surface.
            HarborSide_SurfaceMode = HarborSide_Mode_SameAsTopEL
            HarborSide_DepthBelowRoadway = 0

        End Sub

    End Class

    ''' <summary>
    ''' A layer description that the template carries both in ArmorLayers and as FilterLayer. Clone
    ''' copies all seven fields, and WriteToXML and ReadXML use the same element names for each
    ''' field.
    ''' </summary>
    Public Class ArmorLayer
        Public Thickness As Double = 7.0#
        Public SOIL_TAG As String = ""
        Public SOIL_Index As Integer = -1
        Public ArmorType As Integer = 1 ' 1 separated armor of size D.50 ,  
        Public Side As Integer = -1 '-1 left,+1 right, 0 both sides

        Public LimitElevationOnRight As Boolean = False
        Public LimitELright As Double = -10.0#

        Public Function Clone() As ArmorLayer
            Dim t As New ArmorLayer With {.ArmorType = Me.ArmorType, .SOIL_TAG = Me.SOIL_TAG, .SOIL_Index = Me.SOIL_Index,
                    .Side = Me.Side, .LimitElevationOnRight = Me.LimitElevationOnRight, .LimitELright = Me.LimitELright,
                    .Thickness = Me.Thickness}
            Return t
        End Function


        ''' <summary>
        ''' ID goes only into the attribute; the element name is ArmorLayer whatever ID is passed.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("ArmorLayer")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Thickness", Thickness)
            w.WriteElementString("SOIL_TAG", SOIL_TAG)
            w.WriteElementString("SOIL_Index", SOIL_Index)
            w.WriteElementString("ArmorType", ArmorType)

            w.WriteElementString("Side", Side)

            w.WriteElementString("LimitElevationOnRight", LimitElevationOnRight)
            w.WriteElementString("LimitELright", LimitELright)
            w.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Same pattern as the template reader: matching nodes overwrite fields, others are
        ''' ignored, and missing elements keep their defaults, such as Thickness 7 and Side -1.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As XmlNodeList)

            For Each w As XmlNode In wl

                Select Case w.LocalName
                    Case "Thickness" : Thickness = w.InnerText
                    Case "SOIL_TAG" : SOIL_TAG = w.InnerText
                    Case "SOIL_Index" : SOIL_Index = w.InnerText
                    Case "ArmorType" : ArmorType = w.InnerText
                    Case "Side" : Side = w.InnerText
                    Case "LimitElevationOnRight" : LimitElevationOnRight = w.InnerText
                    Case "LimitELright" : LimitELright = w.InnerText

                End Select
            Next

        End Sub

        ''' <summary>
        ''' Returns True only when Side is 2, a value beyond the -1, 0 and +1 listed in the Side
        ''' note; SetDefaultSingleBreakWater gives the filter layer this value.
        ''' </summary>
        Public Function ExtendFull() As Boolean
            If Side = 2 Then
                ExtendFull = True
            Else
                ExtendFull = False
            End If
        End Function
    End Class

End Module
