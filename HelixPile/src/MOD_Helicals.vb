' Holds the input description of a single pile, helical pile or stone column: head position,
' inclination, shaft subsections, per-stage activation and prestress, corrosion protection,
' unbraced-length options, fins and coded installation attributes used for DeepEx exchange.
' getNodeAtL turns a distance measured along the pile axis into a 3D point by stepping down from
' the head at (X, Y, Z) using Angle and AnglePlan. WriteToXML writes the stored state as one
' HelicalPile element with nested subsection and stage lists, so the per-stage arrays must be
' sized consistently before it runs. Many fields are plain integer codes whose meanings come only
' from the constant groups declared beside them.
Option Explicit On
Imports GMap.NET.MapProviders
Imports HelixPile.MOD_Combined_Settlement
Imports HelixPile.MODELER
Imports HelixPile.MOD_BatchMode
Imports HelixPile.MOD_NewDrawingFunctions
Imports HelixPile.MOD_PileFins
Imports HelixPile.MOD_Lateral
Imports HelixPile.Mod_UpliftDamping
Imports DeepEx
Imports DeepEx.Plaxis2D

Partial Module MOD_Helical

    Partial Public Class Helical_Pile
        Public Name As String
        Public Type As Integer
        Public Index As Integer
        Public Y As Double

        ''' <summary>
        ''' Defaults to GeneralType_PILE, so a newly created object is treated as a plain pile until
        ''' the value is set to one of the three GeneralType constants below.
        ''' </summary>
        Public GeneralType As Integer = Helical_Pile.GeneralType_PILE ' 0 is for piles | 1 is for helical

        Public Const GeneralType_PILE = 0
        Public Const GeneralType_HELICAL = 1
        Public Const GeneralType_STONECOLUMN = 2

        ''' <summary>
        ''' Shaft subsections in order, created empty with the object; WriteToXML emits one
        ''' SubSectionInput per entry and uses the list position as its ID.
        ''' </summary>
        Public Li As New List(Of Lsection)
        Public IncludeShaftFriction As Boolean
        Public ShaftIsGrouted As Boolean

        Public UseProtection As Boolean
        Public ProtectionType As Integer

        Public Tgalvanize As Double
        Public AllowTension As Boolean

        Public IsPile As Boolean
        Public IsPermanent As Boolean
        ''' <summary>
        ''' One entry per construction stage; WriteToXML takes the stage range from this array's
        ''' upper bound and indexes IsPrestressed and Prestress with the same index, so those arrays
        ''' need at least as many entries as this one.
        ''' </summary>
        Public IsActive() As Boolean
        Public IsPrestressed() As Boolean


        ''' <summary>
        ''' getNodeAtL treats Angle = 90 as the vertical case; otherwise Angle sets how an
        ''' along-axis distance splits into horizontal and vertical parts, and AnglePlan sets the
        ''' horizontal direction.
        ''' </summary>
        Public Angle As Double
        Public AnglePlan As Double ' angle of the manufacturing plan

        Public Rfix As Double

        Public LrcONLY As Double = 0



        Public UseCustomUnbraced As Boolean
        Public kUnbraced As Double

        Public UnbracedMainShaftDoNotUse As Boolean

        Public DetectPath As DetectionPath
        Public DetectPathPlan As DetectionPath
        Public MyPlates() As HelicPlatePositioned

        ' the tip plate is separate, because it is located at the tip of the pile 
        Public MyTipPlate As New HelicPlatePositioned ' this is the actual installed helical plate number 3, allowed for piles only

        Public Lunbraced() As Double

        Public ShaftGroutLimitLength As Boolean

        Public PileInstallMethod As Integer
        Public PrecastTypeDriven As Integer
        Public PileDriveConditions As Integer
        ''' <summary>
        ''' Starts as unplugged; the three PileTip constants are the values this field is expected
        ''' to hold, with PileTip_PlugAuto as a third choice besides the two fixed states.
        ''' </summary>
        Public PileTipPlugCondition As Integer = Helical_Pile.PileTip_Unplugged
        Public Const PileTip_Unplugged = 0
        Public Const PileTip_Plugged = 1
        Public Const PileTip_PlugAuto = 2


        ''' <summary>
        ''' Defaults to NotDefined (0); the PileType_DD constants run from 0 to 8 and are stored and
        ''' written to XML as the bare integer.
        ''' </summary>
        Public PileTypeDD As Integer = Helical_Pile.PileType_DD_NotDefined
        Public Const PileType_DD_NotDefined = 0
        Public Const PileType_DD_Atlas = 1
        Public Const PileType_DD_DeWaal = 2
        Public Const PileType_DD_Fundex = 3
        Public Const PileType_DD_Franki = 4
        Public Const PileType_DD_Gewi = 5
        Public Const PileType_DD_Prefab = 6
        Public Const PileType_DD_Olivier = 7
        Public Const PileType_DD_Omega = 8

        Public UseBelledCaisson As Boolean

        Public IsNotRedundant As Boolean
        Public nfFEM As Integer

        ''' <summary>
        ''' Created empty with the object, so it is not Nothing unless reassigned, and WriteToXML
        ''' hands it to PileFinArrangement.WriteListXML as is.
        ''' </summary>
        Public MyFins As New List(Of PileFinArrangement)

        'DEEPEX RELATED PILE ATTRIBUTES
        Public BottomCleanOutMethod As Integer = 0
        Public ConcretePlacementMethod As Integer = 0
        Public ConstructionCodeMethod As Integer = 0
        Public DeepFoundationTypeCode As Integer = 0
        Public DisplacementLocation As Integer = 0
        Public DriveSequenceCode As Integer = 0
        Public DriveSequence2Code As Integer = 0
        Public PileTipTreatment As Integer = 0
        ''' <summary>
        ''' The default 0 matches neither drilling fluid constant, so 0 stands for no fluid
        ''' selected; WriteToXML writes the number unchanged.
        ''' </summary>
        Public DrillingFluid As Integer = 0 ' 1 or 2
        Public Const DrillingFluid_Bentonite = 1
        Public Const DrillingFluid_PolymerSlurry = 2

        Public InstallationDate As String
        Public Contractor As String
        Public Notes As String

        Public Const BottomCleanOutCode_NotDefined = 0
        Public Const BottomCleanOutCode_ALP = 1
        Public Const BottomCleanOutCode_COB = 2
        Public Const BottomCleanOutCode_HC = 3
        Public Const BottomCleanOutCode_HP = 4
        Public Const BottomCleanOutCode_NC = 5
        Public Const BottomCleanOutCode_UNK = 6

        ''' <summary>
        ''' NotDefined and UNK share the value 0 here and in the construction-method group below, so
        ''' once stored the two cannot be told apart.
        ''' </summary>
        Public Const ConcretePlacementCode_NotDefined = 0
        Public Const ConcretePlacementCode_UNK = 0
        Public Const ConcretePlacementCode_FF = 1
        Public Const ConcretePlacementCode_T = 2


        Public Const ConstructionMethodCode_NotDefined = 0
        Public Const ConstructionMethodCode_UNK = 0
        Public Const ConstructionMethodCode_ACNP = 1
        Public Const ConstructionMethodCode_DS = 2
        Public Const ConstructionMethodCode_DSD = 3
        Public Const ConstructionMethodCode_DSOSC = 4
        Public Const ConstructionMethodCode_DSRC = 5
        Public Const ConstructionMethodCode_DSRO = 6
        Public Const ConstructionMethodCode_DSWB = 7
        Public Const ConstructionMethodCode_DSWBC = 8
        Public Const ConstructionMethodCode_DSWP = 9
        Public Const ConstructionMethodCode_DSWPC = 10
        Public Const ConstructionMethodCode_DSWW = 11
        Public Const ConstructionMethodCode_DSWWC = 12
        Public Const ConstructionMethodCode_FCC = 13
        Public Const ConstructionMethodCode_ID = 14
        Public Const ConstructionMethodCode_JACK = 15
        Public Const ConstructionMethodCode_JET = 16
        Public Const ConstructionMethodCode_JETID = 17
        Public Const ConstructionMethodCode_MDC = 18
        Public Const ConstructionMethodCode_MIP = 19
        Public Const ConstructionMethodCode_SP = 20
        Public Const ConstructionMethodCode_VD = 21
        Public Const ConstructionMethodCode_VDID = 22

        Public Const ConstructionMethodShortCode_NotDefined = 0
        Public Const ConstructionMethodShortCode_ACNP = 1
        Public Const ConstructionMethodShortCode_CIP = 2
        Public Const ConstructionMethodShortCode_DS = 3
        Public Const ConstructionMethodShortCode_ID = 4
        Public Const ConstructionMethodShortCode_SP = 5
        Public Const ConstructionMethodShortCode_HEL = 6

        Public Const DeepFoundationGeometryCode_NotDefined = 0
        Public Const DeepFoundationGeometryCode_U = 1
        Public Const DeepFoundationGeometryCode_V = 2

        Public Const DeepFoundationTypeCode_NotDefined = 0
        Public Const DeepFoundationTypeCode_AC = 1
        Public Const DeepFoundationTypeCode_BC = 2
        Public Const DeepFoundationTypeCode_CC = 3
        Public Const DeepFoundationTypeCode_CMP = 4
        Public Const DeepFoundationTypeCode_FC = 5
        Public Const DeepFoundationTypeCode_HEL = 6
        Public Const DeepFoundationTypeCode_M = 7
        Public Const DeepFoundationTypeCode_MI = 8
        Public Const DeepFoundationTypeCode_OC = 9
        Public Const DeepFoundationTypeCode_RC = 10
        Public Const DeepFoundationTypeCode_SC = 11
        Public Const DeepFoundationTypeCode_SH = 12
        Public Const DeepFoundationTypeCode_SP = 13
        Public Const DeepFoundationTypeCode_SPC = 14
        Public Const DeepFoundationTypeCode_SPO = 15
        Public Const DeepFoundationTypeCode_ST = 16
        Public Const DeepFoundationTypeCode_T = 17

        Public Const DisplacementLocationCode_T = 0
        Public Const DisplacementLocationCode_B = 1
        Public Const DisplacementLocationCode_S = 2

        Public Const DriveSequenceCode_UNK = 0
        Public Const DriveSequenceCode_INIT = 1
        Public Const DriveSequenceCode_RD1 = 2
        Public Const DriveSequenceCode_RD2 = 3
        Public Const DriveSequenceCode_RD3 = 4
        Public Const DriveSequenceCode_RD4 = 5
        Public Const DriveSequenceCode_RD5 = 6
        Public Const DriveSequenceCode_RD6 = 7
        Public Const DriveSequenceCode_RD7 = 8


        Public Const DriveSequence2Code_UNK = 0
        Public Const DriveSequence2Code_BOD = 1
        Public Const DriveSequence2Code_BOD2 = 2
        Public Const DriveSequence2Code_BOR1 = 3
        Public Const DriveSequence2Code_BOR2 = 4
        Public Const DriveSequence2Code_BOR3 = 5
        Public Const DriveSequence2Code_BOR4 = 6
        Public Const DriveSequence2Code_BOR5 = 7
        Public Const DriveSequence2Code_BOR6 = 8
        Public Const DriveSequence2Code_EOD = 9
        Public Const DriveSequence2Code_EOR1 = 10
        Public Const DriveSequence2Code_EOR2 = 11
        Public Const DriveSequence2Code_EOR3 = 12
        Public Const DriveSequence2Code_EOR4 = 13

        ''' <summary>
        ''' The integer tip-treatment codes have a single UNK at 0, while the string codes and
        ''' descriptions below carry a separate UNK entry for each group (SH, SPC, SPO, T), so an
        ''' integer cannot be turned into a string code by position alone.
        ''' </summary>
        Public Const PileTipTreatment_UNK = 0
        Public Const PileTipTreatment_SH_DS = 1
        Public Const PileTipTreatment_SH_HPP = 2
        Public Const PileTipTreatment_SH_HPT = 3
        Public Const PileTipTreatment_SH_NONE = 4
        Public Const PileTipTreatment_SH_OTHER = 5
        Public Const PileTipTreatment_SPC_CP = 6
        Public Const PileTipTreatment_SPC_CTDT = 7
        Public Const PileTipTreatment_SPC_CTTP = 8
        Public Const PileTipTreatment_SPC_CTTR = 9
        Public Const PileTipTreatment_SPC_NONE = 10
        Public Const PileTipTreatment_SPC_OTHER = 11
        Public Const PileTipTreatment_SPC_RC = 12
        Public Const PileTipTreatment_SPO_CSI = 13
        Public Const PileTipTreatment_SPO_CSO = 14
        Public Const PileTipTreatment_SPO_CSU = 15
        Public Const PileTipTreatment_SPO_NONE = 16
        Public Const PileTipTreatment_SPO_OTHER = 17
        Public Const PileTipTreatment_SPO_TWB = 18
        Public Const PileTipTreatment_T_NONE = 19
        Public Const PileTipTreatment_T_OTHER = 20
        Public Const PileTipTreatment_T_PB = 21
        Public Const PileTipTreatment_T_PP = 22
        ''' <summary>
        ''' Each code string pairs with the PileTipTreatmentDesc constant of the same suffix, giving
        ''' a short label and a readable description for the same tip treatment.
        ''' </summary>
        Public Const PileTipTreatmentCode_SH_DS = "SH DS"
        Public Const PileTipTreatmentCode_SH_HPP = "SH HPP"
        Public Const PileTipTreatmentCode_SH_HPT = "SH HPT"
        Public Const PileTipTreatmentCode_SH_NONE = "SH NONE"
        Public Const PileTipTreatmentCode_SH_OTHER = "SH OTHER"
        Public Const PileTipTreatmentCode_SH_UNK = "SH UNK"
        Public Const PileTipTreatmentCode_SPC_CP = "SPC CP"
        Public Const PileTipTreatmentCode_SPC_CTDT = "SPC CTDT"
        Public Const PileTipTreatmentCode_SPC_CTTP = "SPC CTTP"
        Public Const PileTipTreatmentCode_SPC_CTTR = "SPC CTTR"
        Public Const PileTipTreatmentCode_SPC_NONE = "SPC NONE"
        Public Const PileTipTreatmentCode_SPC_OTHER = "SPC OTHER"
        Public Const PileTipTreatmentCode_SPC_RC = "SPC RC"
        Public Const PileTipTreatmentCode_SPC_UNK = "SPC UNK"
        Public Const PileTipTreatmentCode_SPO_CSI = "SPO CSI"
        Public Const PileTipTreatmentCode_SPO_CSO = "SPO CSO"
        Public Const PileTipTreatmentCode_SPO_CSU = "SPO CSU"
        Public Const PileTipTreatmentCode_SPO_NONE = "SPO NONE"
        Public Const PileTipTreatmentCode_SPO_OTHER = "SPO OTHER"
        Public Const PileTipTreatmentCode_SPO_TWB = "SPO TWB"
        Public Const PileTipTreatmentCode_SPO_UNK = "SPO UNK"
        Public Const PileTipTreatmentCode_T_NONE = "T NONE"
        Public Const PileTipTreatmentCode_T_OTHER = "T OTHER"
        Public Const PileTipTreatmentCode_T_PB = "T PB"
        Public Const PileTipTreatmentCode_T_PP = "T PP"
        Public Const PileTipTreatmentCode_T_UNK = "T UNK"
        Public Const PileTipTreatmentDesc_SH_DS = "Driving Shoe"
        Public Const PileTipTreatmentDesc_SH_HPP = "H-Pile Point"
        Public Const PileTipTreatmentDesc_SH_HPT = "H-Pile Thickened Section"
        Public Const PileTipTreatmentDesc_SH_NONE = "None"
        Public Const PileTipTreatmentDesc_SH_OTHER = "Other"
        Public Const PileTipTreatmentDesc_SH_UNK = "Unknown"
        Public Const PileTipTreatmentDesc_SPC_CP = "Closure Plate"
        Public Const PileTipTreatmentDesc_SPC_CTDT = "Drive-Tite Boot"
        Public Const PileTipTreatmentDesc_SPC_CTTP = "Conical Toe - Pointed"
        Public Const PileTipTreatmentDesc_SPC_CTTR = "Conical Toe - Rounded"
        Public Const PileTipTreatmentDesc_SPC_NONE = "None"
        Public Const PileTipTreatmentDesc_SPC_OTHER = "Other"
        Public Const PileTipTreatmentDesc_SPC_RC = "Rock Crusher"
        Public Const PileTipTreatmentDesc_SPC_UNK = "Unknown"
        Public Const PileTipTreatmentDesc_SPO_CSI = "Cutting Shoe - Inside Fit"
        Public Const PileTipTreatmentDesc_SPO_CSO = "Cutting Shoe - Outside Fit"
        Public Const PileTipTreatmentDesc_SPO_CSU = "Cutting Shoe - Unknown"
        Public Const PileTipTreatmentDesc_SPO_NONE = "None"
        Public Const PileTipTreatmentDesc_SPO_OTHER = "Other"
        Public Const PileTipTreatmentDesc_SPO_TWB = "Thicker Wall Bottom Section"
        Public Const PileTipTreatmentDesc_SPO_UNK = "Unknown"
        Public Const PileTipTreatmentDesc_T_NONE = "None"
        Public Const PileTipTreatmentDesc_T_OTHER = "Other"
        Public Const PileTipTreatmentDesc_T_PB = "Pile Boot"
        Public Const PileTipTreatmentDesc_T_PP = "Pile Point"
        Public Const PileTipTreatmentDesc_T_UNK = "Unknown"


        ''' <summary>
        ''' Returns a new node for the point at distance L along the pile axis, measured from the
        ''' head; L is only read, and L = 0 returns the head position itself.
        ''' </summary>
        Public Overloads Function getNodeAtL(ByRef L As Double) As FEnode3D
            Dim nx As FEnode3D = New FEnode3D(0, 0, 0, 0, 0)
            ' The comparison is exact, so only an Angle of exactly 90 takes this branch, which
            ' copies X and Y from the head directly instead of relying on a cosine evaluating to
            ' zero.
            If Angle = 90 Then
                nx.x = Me.X
                nx.y = Me.Y
                nx.z = Me.Z - L
            Else
                ' The horizontal reach L·cos(Angle) is split by AnglePlan into X and Y parts, and
                ' both are subtracted, so the pile runs away from the plan direction. Example with
                ' Angle 60, AnglePlan 0 and L = 10: x = X − 10·0.5·1 = X − 5 and y = Y − 10·0.5·0
                ' = Y.
                nx.x = Me.X - L * Math.Cos(Mod_Math.RAD(Angle)) * Math.Cos(Mod_Math.RAD(AnglePlan))
                nx.y = Me.Y - L * Math.Cos(Mod_Math.RAD(Angle)) * Math.Sin(Mod_Math.RAD(AnglePlan))
                ' The vertical drop is L·sin(Angle); continuing the example, z = Z − 10·0.866 = Z
                ' − 8.66, and the point stays 10 from the head because 5² + 8.66² ≈ 100.
                nx.z = Me.Z - L * Math.Sin(Mod_Math.RAD(Angle))
            End If
            Return nx
        End Function


        ''' <summary>
        ''' Writes one HelicalPile element, opened here and closed at the end, under the
        ''' caller-supplied ID; the caller owns the writer and the enclosing document. Booleans and
        ''' numbers passed without ToString are turned into text by Visual Basic's implicit string
        ''' conversion.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("HelicalPile")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("IncludeShaftFriction", IncludeShaftFriction)
            w.WriteElementString("ShaftIsGrouted", ShaftIsGrouted)
            w.WriteElementString("ShaftGroutDiameter", ShaftGroutDiameter)
            ' GeneralType is written as its integer value, so a reader maps it back through the
            ' GeneralType constants.
            w.WriteElementString("GeneralType", Me.GeneralType)

            w.WriteElementString("Type", Type)
            w.WriteElementString("Index", Index)
            w.WriteElementString("Z", Z)
            w.WriteElementString("X", X)
            w.WriteElementString("Y", Y)

            w.WriteElementString("AllowTension", AllowTension)
            w.WriteElementString("IsPile", IsPile)
            w.WriteElementString("IsPermanent", IsPermanent)

            w.WriteElementString("PileInstallMethod", PileInstallMethod)
            w.WriteElementString("PrecastTypeDriven", PrecastTypeDriven)
            w.WriteElementString("PileDriveConditions", PileDriveConditions)
            w.WriteElementString("PileTipPlugCondition", PileTipPlugCondition)


            w.WriteElementString("GeneralType", Me.GeneralType)
            w.WriteElementString("isHelical", Me.IsHelical)

            w.WriteElementString("PileTypeDD", PileTypeDD)

            ' Li
            Dim ups As Integer = Li.Count - 1
            ' The ID attribute carries the last index, Li.Count - 1, not the count: three
            ' subsections give "2", and an empty list gives "-1" with no SubSectionInput children
            ' because the loop body never runs.
            w.WriteStartElement("SubSections")
            w.WriteAttributeString("ID", ups)
            For k As Integer = 0 To ups
                w.WriteStartElement("SubSectionInput")
                w.WriteAttributeString("ID", k)
                ' If reading a subsection's values throws, the remaining elements for that
                ' subsection are skipped, but the element opened above is still closed after the
                ' Try block.
                Try
                    w.WriteElementString("NonHelicalINdexes", Li(k).NonHelicalIndex)
                    w.WriteElementString("IsTampered", Li(k).IsTampered)
                    w.WriteElementString("previousSection", Li(k).PreviousSection)
                    w.WriteElementString("Li.dL", Li(k).dL)
                    w.WriteElementString("Li.Lf", Li(k).Lf)
                    w.WriteElementString("Li.Li", Li(k).Li)
                Catch ex As Exception
                End Try
                ' Runs for every entry, whether or not the Try block finished, matching the
                ' WriteStartElement at the top of the loop.
                w.WriteEndElement()
            Next
            w.WriteEndElement()

            ' Uses IsActive's upper bound as the stage range, so the array must be allocated
            ' before this call, since GetUpperBound on Nothing throws. With four stages this gives
            ' 3.
            Dim ups2 As Integer = Me.IsActive.GetUpperBound(0)
            ' As with SubSections, both the Stages value and the StageParameters ID hold the upper
            ' bound rather than the count, so four stages are written as 3.
            w.WriteElementString("Stages", ups2)
            w.WriteStartElement("StageParameters")
            w.WriteAttributeString("ID", ups2)
            For k As Integer = 0 To ups2
                w.WriteStartElement("StageInput")
                w.WriteAttributeString("ID", k)
                w.WriteElementString("IsActive", Me.IsActive(k))
                w.WriteElementString("IsPrestressed", Me.IsPrestressed(k))
                ' Prestress is indexed by the same k as IsActive, so it needs at least IsActive's
                ' length, or an IndexOutOfRangeException stops the write inside this StageInput
                ' element.
                w.WriteElementString("Prestress", Me.Prestress(k))
                w.WriteEndElement()
            Next
            w.WriteEndElement()

            w.WriteElementString("UseProtection", UseProtection)
            w.WriteElementString("Tgalvanize", Tgalvanize)
            w.WriteElementString("ProtectionType", ProtectionType)


            ' These are the same two values getNodeAtL reads for inclination and plan direction,
            ' written as held.
            w.WriteElementString("Angle", Angle)
            w.WriteElementString("AnglePlan", AnglePlan)

            w.WriteElementString("EI", EI)
            w.WriteElementString("EA", EA)

            w.WriteElementString("S", S)

            w.WriteElementString("Lfree", Lfree)
            w.WriteElementString("Lexternal", Lexternal)
            w.WriteElementString("LrcONLY", LrcONLY)
            w.WriteElementString("Lfix", Lfix)
            w.WriteElementString("Rfix", Rfix)


            w.WriteElementString("LuH", LuH)
            w.WriteElementString("LuV", LuV)

            w.WriteElementString("UseCustomUnbraced", UseCustomUnbraced)
            w.WriteElementString("UnbracedMainShaftDoNotUse", UnbracedMainShaftDoNotUse)
            w.WriteElementString("kUnbraced", kUnbraced)


            w.WriteElementString("ShaftGroutLimitLength", ShaftGroutLimitLength)
            w.WriteElementString("ShaftGrout_Offset", ShaftGrout_Offset)

            ' no need to write the tip plate to XML as it is identical to main plates arrangement

            w.WriteElementString("UseBelledCaisson", UseBelledCaisson)
            w.WriteElementString("BelledDiam", BelledDiam)
            w.WriteElementString("BelledTbase", BelledTbase)
            w.WriteElementString("BelledHeight", BelledHeight)
            w.WriteElementString("IsNotRedundant", Me.IsNotRedundant)


            Call PileFinArrangement.WriteListXML(w, MyFins, "FinArrange", "MyFins")

            ' The coded installation attributes are written as their integer values via ToString,
            ' so a reader needs the constant tables above to interpret them.
            w.WriteElementString("BottomCleanOutMethod", BottomCleanOutMethod.ToString)
            w.WriteElementString("ConcretePlacementMethod", ConcretePlacementMethod.ToString)
            w.WriteElementString("ConstructionCodeMethod", ConstructionCodeMethod.ToString)
            w.WriteElementString("DeepFoundationTypeCode", DeepFoundationTypeCode.ToString)
            w.WriteElementString("DisplacementLocation", DisplacementLocation.ToString)
            w.WriteElementString("DriveSequenceCode", DriveSequenceCode.ToString)
            w.WriteElementString("DriveSequence2Code", DriveSequence2Code.ToString)
            w.WriteElementString("PileTipTreatment", PileTipTreatment.ToString)
            w.WriteElementString("DrillingFluid", DrillingFluid)

            ' Closes the HelicalPile element; every nested element opened in this method has
            ' already been closed, so the writer returns to the level it was at when the method
            ' was called.
            w.WriteEndElement()
        End Sub

    End Class

End Module
