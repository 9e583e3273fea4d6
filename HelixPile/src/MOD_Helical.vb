Imports DeepEx
Imports System.Math
Imports HelixPile.MOD_HELICAL_LATERAL_STIFFNESS
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DevExpress.Utils.Serialization.NativeFormatBinary

Partial Module MOD_Helical


    ''' <summary>
    ''' With no initializer these three flags start False, unlike Show_ResultControling, which
    ''' starts True.
    ''' </summary>
    Public Show_ResultCylinder As Boolean
    Public Show_ResultPlates As Boolean
    Public Show_ResultTension As Boolean

    ''' <summary>
    ''' Declared without bounds, this array and TorqueInstallationProfiles are Nothing until
    ''' assigned, so check for Nothing before indexing or reading Length.
    ''' </summary>
    Public PileSettlementCriteria() As PileSettlementAcceptance
    Public PlateInstallationDisturb As PlateDisturbanceFactors
    Public TorqueInstallationProfiles() As TorqueFactorProfile


    Public EnableHelicalAnchors As Boolean = False


    Public Show_ResultControling As Boolean = True
    Public Show_ResultAllGEOvalues As Boolean = False

    Public AskElasticityNL As Boolean = True


    Public AskElasticityAsked As Boolean = False


    'Tipos de sección resistente
    'SECTION_TYPE_SHAFT:                            Fuste (Solo acero)
    'SECTION_TYPE_SHAFT_WITH_INTERNAL_CONCRETE:     Cilindro compuesto por camisa, acero y hormigón poste interno
    'SECTION_TYPE_SHAFT_WITH_EXTERNAL_CONCRETE:     Cilindro compuesto por camisa, acero y hormigón poste externo
    'SECTION_TYPE_EXTERNAL_CASING_NO_CONCRETE:      Solo camisa
    'SECTION_TYPE_EXTERNAL_CASING_WITH_CONCRETE:    Camisa + Hormigón exterior
    Public Const SECTION_TYPE_SHAFT As Integer = 0
    Public Const SECTION_TYPE_SHAFT_WITH_INTERNAL_CONCRETE As Integer = 1
    Public Const SECTION_TYPE_SHAFT_WITH_EXTERNAL_CONCRETE As Integer = 2
    Public Const SECTION_TYPE_EXTERNAL_CASING_NO_CONCRETE As Integer = 3
    Public Const SECTION_TYPE_EXTERNAL_CASING_WITH_CONCRETE As Integer = 4

    ''' <summary>
    ''' Codes 5 and 6 continue the same numbering as 0 to 4, so every section type needs its own
    ''' distinct value.
    ''' </summary>
    Public Const SECTION_TYPE_RC_EXTERNAL_WITH_HELICAL As Integer = 5 'Perfil externo de PHM en hormigón  con hélices
    Public Const SECTION_TYPE_RC_EXTERNAL_WITHOUT_HELICAL As Integer = 6 'Perfil externo de PHM en hormigón  sin hélices

End Module
