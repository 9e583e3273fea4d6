' Holds soil design-code definitions: routines that fill load-factor and safety-factor records
' from XML elements, a routine that rescales one design case by a resistance factor, and classes
' for a whole code, its consequence factors and its per-case partial factors. The XML readers take
' a node (or node list) and match child elements by local name, handing nested option elements to
' ReadFSoptionXML. Option Strict Off lets element text be assigned straight to typed fields, so
' text that cannot convert fails at run time. General_SoilCode owns lists of SoilCodeCase,
' pile-factor and ConsequenceFactor objects, and Clone copies each list item by item through the
' items' own Clone methods.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math

Partial Module MOD_SoilCodes
#Region "Misc_Legacy"
    ''' <summary>
    ''' Reads from XML into F, whatever the name says: children are matched by local name, unknown
    ''' elements are ignored, a repeated element overwrites the earlier value, and a missing one
    ''' leaves F's field as it was.
    ''' </summary>
    Public Sub ReadAASHTOLoadFactorToXML(ByRef wn As Xml.XmlNode, ByRef F As AASHTO_LoadFactor)
        For Each wnp As Xml.XmlNode In wn.ChildNodes
            Select Case wnp.LocalName
                Case "ValMax" : F.ValMax = wnp.InnerText
                Case "ValMin" : F.ValMin = wnp.InnerText
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Takes a node list, so the caller passes the children directly; each recognised element is
    ''' parsed into the matching FS_Requirements member by ReadFSoptionXML, and members without an
    ''' element keep their current values.
    ''' </summary>
    Public Sub ReadFSrequirementsXML(ByRef wn As Xml.XmlNodeList, ByRef FS As FS_Requirements)
        For Each wnp As Xml.XmlNode In wn
            Select Case wnp.LocalName
                Case "FS_toe" : ReadFSoptionXML(wnp, FS.FS_toe)
                Case "FS_toe_Length" : ReadFSoptionXML(wnp, FS.FS_toe_Length)
                Case "FS_toe_Rotation" : ReadFSoptionXML(wnp, FS.FS_toe_Rotation)
                Case "FS_toe_Passive" : ReadFSoptionXML(wnp, FS.FS_toe_Passive)
                Case "FS_toe_Cantilever" : ReadFSoptionXML(wnp, FS.FS_toe_Cantilever)
                Case "FS_toe_Circular" : ReadFSoptionXML(wnp, FS.FS_toe_Circular)
                Case "FS_Basal" : ReadFSoptionXML(wnp, FS.FS_Basal)
                Case "FS_Basal_Prandtl" : ReadFSoptionXML(wnp, FS.FS_Basal_Prandtl)
                Case "FS_Basal_PrandtlCN" : ReadFSoptionXML(wnp, FS.FS_Basal_PrandtlCN)
                Case "FS_Basal_Circular" : ReadFSoptionXML(wnp, FS.FS_Basal_Circular)
                Case "FS_HYD" : ReadFSoptionXML(wnp, FS.FS_HYD)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' F and FS are ByRef so the assignments reach the caller's variable even when the type is a
    ''' value type.
    ''' </summary>
    Public Sub ReadFSoptionXML(ByRef wn As Xml.XmlNode, ByRef FS As FS_option)
        For Each wnp As Xml.XmlNode In wn.ChildNodes
            Select Case wnp.LocalName
                Case "IsAvailable" : FS.IsAvailable = wnp.InnerText
                Case "FSval" : FS.FSval = wnp.InnerText
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Rescales case s in place by a resistance factor phi, so calling it twice applies phi twice;
    ''' load-side factors such as F_LV, F_LP, F_EQ and F_DriveEarth are left unchanged.
    ''' </summary>
    Public Sub SoilCodeCaseAdjustPHIresistances(ByRef s As SoilCodeCase, ByRef phi As Double)
        ' Resistance partial factors are divided by phi: with phi = 0.8, xPhi = 1.25, so an F_Fr
        ' of 1.0 becomes 1.25; phi = 0 gives an infinite xPhi in Double arithmetic rather than an
        ' exception.
        Dim xPhi As Double = 1 / phi
        s.F_Fr *= xPhi
        s.F_C *= xPhi
        s.F_Su *= xPhi
        s.F_ANCH_T *= xPhi
        s.F_ANCH_P *= xPhi
        s.F_Wall *= xPhi
        s.F_RES *= xPhi
        s.F_Qskin *= xPhi
        s.F_QskinNails *= xPhi
        s.F_QskinNailsTests *= xPhi
        s.F_FrNailM *= xPhi
        s.F_CnailM *= xPhi
        s.F_SuNailM *= xPhi
        s.F_PL *= xPhi
        s.F_EksB *= xPhi
        s.F_Slope *= xPhi
        s.F_Bearing *= xPhi
        s.F_Sliding *= xPhi
        s.F_BearingMSE *= xPhi
        ' The minimum required slope safety factors are scaled the same way as the resistance
        ' factors above.
        s.FS_SlopeMinRequired_0General *= xPhi
        s.FS_SlopeMinRequired_1Excavate *= xPhi
        s.FS_SlopeMinRequired_2Temporary *= xPhi
        s.FS_SlopeMinRequired_3Permanent *= xPhi
        s.FS_SlopeMinRequired_4ExtremeEQK *= xPhi
        s.FS_SlopeMinRequired_5ExtremeWater *= xPhi

        'souil reinforcemeement
        s.FS_SteelStrip_Static *= phi
        ' Unlike the factors above, the soil-reinforcement values are multiplied by phi itself:
        ' with phi = 0.8, an FS_SteelStrip_Static of 1.5 becomes 1.2.
        s.FS_SteelStrip_Eq *= phi
        s.FS_SteelGrid_Static *= phi
        s.FS_SteelGrid_Eq *= phi
        s.FS_Geosynthetics_Static *= phi
        s.FS_Geosynthetics_Eq *= phi
        s.UseSoilReinf_FS_GEO *= phi
        s.FS_SoilReinforcementGeo *= phi
        s.FS_SoilReinforcementGeo_EQ *= phi

        'soil nailing of facings
        s.FS_STR_SoilNailFacing *= xPhi
        ' The soil-nail facing factors go back to division by phi, like the resistance factors.
        s.FS_STR_SoilNailFacingPermanent *= xPhi

    End Sub
#End Region
    ''' <summary>
    ''' One complete design code, with its name, its list of calculation cases and its pile
    ''' resistance and consequence factor sets.
    ''' </summary>
    Class General_SoilCode
        Public Name As String
        ''' <summary>
        ''' Index i of this list is case i; ResetCases rebuilds it.
        ''' </summary>
        Public S As New List(Of SoilCodeCase)
        Public PileR As New List(Of PileResistanceFactors)
        Public HasAASHTOdefs As Boolean

        Public PileR_AASHTO As New List(Of Pile_ResistaceFactorsAASHTO)

        Public HasGeneralCodeMode As Boolean
        Public GeneralCodeMode As Int32

        ''' <summary>
        ''' Holds one of the three constants below; the shown code only sets and declares it.
        ''' </summary>
        Public ConsequenceFactorType As Int32 = 0
        Public Const Consequence_Resistances As Int32 = 0
        Public Const Consequence_Loads As Int32 = 1
        Public Const Consequence_LoadsAndDriveEarth As Int32 = 2
        Public ConsequenceFactors As New List(Of ConsequenceFactor)

        ''' <summary>
        ''' These EC7 pile settings are not copied by Clone, so a clone starts with False and fresh
        ''' empty objects here.
        ''' </summary>
        Public HasEC72023PileSettings As Boolean = False
        Public PileFactorsEC7_2023 As New List(Of EC7_PileResistanceFactorSet)
        Public PileFactorsGammaRD As New EC7_GammaRD_Piles


        Public Sub New()
        End Sub
        ''' <summary>
        ''' A negative nCASES leaves S empty; otherwise S gets nCASES + 1 new cases.
        ''' </summary>
        Public Sub New(ByRef nCASES As Int32)
            If nCASES >= 0 Then ResetCases(nCASES)

        End Sub
        ''' <summary>
        ''' The loop is inclusive of n, so n = 3 gives four cases (indices 0 to 3) and n = -1 gives
        ''' an empty list; any existing cases are discarded.
        ''' </summary>
        Public Sub ResetCases(ByRef n As Int32)
            S.Clear()
            For i As Int32 = 0 To n
                S.Add(New SoilCodeCase)
            Next
        End Sub
        ''' <summary>
        ''' Same inclusive count as ResetCases: n + 1 entries, each built with nFactors factors.
        ''' </summary>
        Public Sub RedimPileResistanceCases(ByVal n As Integer, ByRef nFactors As Int32)
            PileR.Clear()
            For i As Int32 = 0 To n
                PileR.Add(New PileResistanceFactors(nFactors))
            Next

        End Sub
        ''' <summary>
        ''' Each list item is copied through its own Clone, so the new lists share no list objects
        ''' with this one; ConsequenceFactorType and the EC7 pile fields keep their defaults in the
        ''' copy.
        ''' </summary>
        Public Function Clone() As General_SoilCode
            Dim CC As New MOD_SoilCodes.General_SoilCode
            With CC
                .Name = Name
                .HasAASHTOdefs = HasAASHTOdefs
                .HasGeneralCodeMode = HasGeneralCodeMode
                .GeneralCodeMode = GeneralCodeMode
                For Each s1 As SoilCodeCase In S
                    .S.Add(s1.Clone)
                Next
                For Each p1 As PileResistanceFactors In PileR
                    .PileR.Add(p1.Clone)
                Next
                For Each p1 As Pile_ResistaceFactorsAASHTO In PileR_AASHTO
                    .PileR_AASHTO.Add(p1.Clone)
                Next

                'Items Added for Consequence Factors
                For Each ffactor As ConsequenceFactor In ConsequenceFactors
                    .ConsequenceFactors.Add(ffactor.Clone)
                Next
            End With

            Return CC

        End Function
    End Class
    ''' <summary>
    ''' A named factor; copies are made through Clone and CloneList.
    ''' </summary>
    Class ConsequenceFactor
        Public Name As String
        Public PhiFactor As Double
        Public Function Clone() As ConsequenceFactor
            Return New ConsequenceFactor With {.Name = Me.Name, .PhiFactor = Me.PhiFactor}
        End Function
        ''' <summary>
        ''' Returns an empty list rather than Nothing when L is Nothing, so callers can iterate the
        ''' result without a null check.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of ConsequenceFactor)) As List(Of ConsequenceFactor)
            Dim LL As New List(Of ConsequenceFactor)
            If L IsNot Nothing Then
                For Each L1 As ConsequenceFactor In L
                    LL.Add(L1.Clone)
                Next
            End If
            Return LL
        End Function

    End Class
    Partial Public Class SoilCodeCase
        Public Name As String
        Public Description As String

        ''' <summary>
        ''' F_Fr, F_C, F_Su and the other resistance factors listed in
        ''' SoilCodeCaseAdjustPHIresistances are divided by phi there.
        ''' </summary>
        Public F_Fr As Double
        Public F_C As Double
        Public F_Su As Double

        ''' <summary>
        ''' The load factors in this group are not changed by SoilCodeCaseAdjustPHIresistances.
        ''' </summary>
        Public F_LV As Double
        Public F_LP As Double

        Public F_LVfavor As Double
        Public F_LPfavor As Double

        Public F_EQ As Double

        Public F_ANCH_T As Double
        Public F_ANCH_P As Double

        Public F_Wall As Double

        Public F_gSTAB As Double
        Public F_gDSTAB As Double

        Public F_RES As Double

        Public F_WaterDR As Double
        Public F_WaterRES As Double


        Public F_HYDgSTAB As Double
        Public F_HYDgDST As Double

        Public F_DriveEarth As Double
        Public UseWallFS As Boolean

        Public UseGlobalMultiplierInParatie As Boolean
        Public UseGlobalMultiplierInLEM As Boolean
        Public FEM_GlobalMultiplierMode As Int32
        Public FS_EffectActionsLEM As Double

        Public AllowFSgeoUSER As Boolean

        Public IsService As Boolean
        Public F_Qskin As Double
        Public F_QskinNails As Double
        Public F_QskinNailsTests As Double

        Public F_FrNailM As Double
        Public F_CnailM As Double
        Public F_SuNailM As Double

        Public F_PL As Double
        Public F_EksB As Double

        Public RcombPiles As Int32
        Public RcombHelical As Int32

        Public F_Slope As Double

        Public F_Bearing As Double
        Public F_BearingMSE As Double
        Public F_Sliding As Double

        Public UseCustomGravityWallFactors As Boolean
        Public F_gWall_Bearing As Double
        Public F_gWall_Sliding As Double
        Public F_gBackFill_Bearing As Double
        Public F_gBackFill_Sliding As Double

        Public UseOnlyInSlope As Boolean
        Public UseInSlope As Boolean
        Public LinkCaseToSpecificSlopeCase As Boolean
        Public SlopeLinkCase As Int32
        Public UseFS_STR_Nails As Boolean
        Public FS_STR_NAILS As Double

        Public UseCustomFS_DriveActive As Boolean
        Public FS_DriveActive As Double
        Public UseCustomFS_DriveAtRest As Boolean
        Public FS_DriveAtRest As Double

        Public HasFSslopeRequirements As Boolean
        ''' <summary>
        ''' The six minimum slope safety factors below are all divided by phi in
        ''' SoilCodeCaseAdjustPHIresistances.
        ''' </summary>
        Public FS_SlopeMinRequired_0General As Double
        Public FS_SlopeMinRequired_1Excavate As Double
        Public FS_SlopeMinRequired_2Temporary As Double
        Public FS_SlopeMinRequired_3Permanent As Double
        Public FS_SlopeMinRequired_4ExtremeEQK As Double
        Public FS_SlopeMinRequired_5ExtremeWater As Double

        Public UseSoilReinf_FS As Boolean
        ''' <summary>
        ''' The steel strip, steel grid, geosynthetic and FS_SoilReinforcementGeo values are
        ''' multiplied, not divided, by phi in SoilCodeCaseAdjustPHIresistances.
        ''' </summary>
        Public FS_SteelStrip_Static As Double
        Public FS_SteelStrip_Eq As Double

        Public FS_SteelGrid_Static As Double
        Public FS_SteelGrid_Eq As Double

        Public FS_Geosynthetics_Static As Double
        Public FS_Geosynthetics_Eq As Double

        Public UseSoilReinf_FS_GEO As Boolean
        Public FS_SoilReinforcementGeo As Double
        Public FS_SoilReinforcementGeo_EQ As Double

        Public DivideRatEnd As Boolean

        Public UseFS_STR_SoinNailFacing As Boolean
        Public FS_STR_SoilNailFacing As Double
        Public FS_STR_SoilNailFacingPermanent As Double

        Public DoNotUseNetWaterMethod As Boolean

        Public UseSlopeFactorForTiebackShear As Boolean
        Public SlopeFactorForTiebackShear As Double
        Public IgnoreNormalTiebackAtWall As Boolean


        Public HasFSrecommendations As Boolean

        Public UseExtendedAASHTOdefinitions As Boolean


        Public HasExtendedBS_6349_definitions As Boolean



        Public UseActiveFactorBelowExcavation As Boolean


        Public HasAdditionalPHIforNonRedundantPiles As Boolean
        Public PHI_NON_REDUNDANT_PILES As Double

        Public HasAccidentalEC7 As Boolean

        'Items Added Flood
        Public HasFloodFactor As Boolean

        'Items Added Overstress

        'S) Items Added for AS1170

    End Class

End Module
