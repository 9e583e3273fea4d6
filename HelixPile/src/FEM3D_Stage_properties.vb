' Holds the settings for one analysis stage of a 3D finite-element run: solver control,
' substepping, drained or undrained and water options, flow boundaries, consolidation and dynamic
' timing, and earthquake loading. copyme returns a new instance with the same field values, so one
' stage's settings can be changed without touching another's. WriteToXML and ReadXML save and
' restore the same set of fields, one child element per field, under an element whose name and ID
' attribute the caller supplies. ReadXML overwrites only fields whose element is present, so
' absent elements keep the initializer defaults declared here.
Imports System.Xml

Public Class FEM3D_Stage_properties
    Public Name As String
    Public UseArcLengthControl As Boolean = True
    Public FE_InitialSubStepIncrement As Double = 0.2     'DEFINES THE INTIAL INCREMENT IN EVERY SUBSATE in FE analysis
    Public FE_SubStepRelativeTolerance As Double = 0.03     'DEFINES THE ERROR BOUND ALLOWED IN EVERY SUBSTEP in FE analysis
    Public FE_resetdisps As Boolean = False
    ''' <summary>
    ''' Holds one of the four Analysistype_ constants below; the default of 0 selects the plastic
    ''' analysis.
    ''' </summary>
    Public AnalysisType As Integer = 0
    Public Const Analysistype_plastic As Integer = 0
    Public Const Analysistype_Consolidation As Integer = 1
    Public Const Analysistype_strenghtReduction As Integer = 2
    Public Const Analysistype_Dynamic As Integer = 3
    Public Algorithm As Integer = 2 '0:linesearch 1:Modified Newton  2:Krylov subspace
    ''' <summary>
    ''' These three codes are instance fields, not Const, so copyme, WriteToXML and ReadXML never
    ''' touch them; they always keep the values given here, which match the codes listed in the
    ''' comment on Algorithm.
    ''' </summary>
    Public algorithm_linesearch As Integer = 0
    Public algorithm_modified As Integer = 1
    Public algorithm_krylov As Integer = 2
    Public combineAlgos As Boolean = False '0:no or 1:yes
    Public substepMethod As Integer = 0 '0:Only Decrease  1:adaptive non iterative 2:adpative iterative (desired number of iterations)
    ''' <summary>
    ''' Like the algorithm codes above, these substep codes are plain fields that are neither copied
    ''' nor saved, so they stay at 0, 1 and 2.
    ''' </summary>
    Public substepMethod_onlyDecrease As Integer = 0
    Public substepMethod_AdaptiveNonIt As Integer = 1
    Public substepMethod_AdaptiveIt As Integer = 2 '(desired number of iterations)
    Public desired_max_it As Integer = 30
    Public desired_min_it As Integer = 5
    Public max_iterations As Integer = 150
    Public over_relaxation As Double = 1
    Public UndrainedAnalysis As Integer = 2
    'SPECIFIES DRAINED/UNDRAINED ANALYSIS OF STAGE
    ' UNDEFINED    (-1)   :  SECTION
    ' DRAINED      ( 0)   :  FALSE
    ' UNDRAIND     ( 1)   :  TRUE
    ' DEFAULT      ( 2)   : UNDRAIND ANALYSIS (TRUE)
    Public Const UndrainedAnalysis_DesignSection As Integer = -1
    Public Const UndrainedAnalysis_Drained As Integer = 0
    Public Const UndrainedAnalysis_Undrained As Integer = 1
    Public Const UndrainedAnalysis_Default As Integer = 2

    Public WaterAnalysis As Integer = 0
    ' SPECIFIES HYDROSTATIC(0)/STEADY STATE(1)/TRANSIENT(2) WATER ANALYSIS
    ' SECTION (-1)
    Public Const WaterAnalysis_DesignSection As Integer = -1
    Public Const WaterAnalysis_Hydrostatic As Integer = 0
    Public Const WaterAnalysis_SteadyState As Integer = 1
    Public Const WaterAnalysis_Transient As Integer = 2

    ''' <summary>
    ''' Each face holds FlowBoundary_open (0) or FlowBoundary_closed (1); by default every listed
    ''' face is open except Zmin, which starts closed.
    ''' </summary>
    Public FlowBoundary_Xmin As Integer = 0
    Public FlowBoundary_Xmax As Integer = 0
    Public FlowBoundary_Ymin As Integer = 0
    Public FlowBoundary_Ymax As Integer = 0
    Public FlowBoundary_Zmin As Integer = 1
    Public Const FlowBoundary_open As Integer = 0
    Public Const FlowBoundary_closed As Integer = 1

    ''' <summary>
    ''' Neither consolidation field has an initializer, so both start at 0 until they are set or
    ''' read from XML.
    ''' </summary>
    Public Cons_Duration As Double '(days)
    Public Cons_timestep As Double  '(days)
    Public dynaDt As Double = 0.01
    Public dynaN As Integer = 100
    ''' <summary>
    ''' Starts at -1, below any non-negative index, and is saved and copied like the other settings
    ''' rather than reset.
    ''' </summary>
    Public currentDtIndex As Integer = -1
    Public DynImport As Boolean = False

    ''' <summary>
    ''' Holds EQ_analysis_Pseuodostatic (0) or EQ_analysis_TimeHistory (1); the default is
    ''' pseudostatic.
    ''' </summary>
    Public EQanalysisType As Integer = 0
    Public Const EQ_analysis_Pseuodostatic As Integer = 0
    Public Const EQ_analysis_TimeHistory As Integer = 1

    Public UseEQx As Boolean = False
    Public UseEQz As Boolean = False
    Public multiplyEQx As Boolean = False
    Public multiplyEQz As Boolean = False
    ''' <summary>
    ''' Assigning Nothing to an Integer gives 0, so both time-history IDs start at 0, like the other
    ''' unset integer fields.
    ''' </summary>
    Public EQzTimeHistoryId As Integer = Nothing
    Public EQxTimeHistoryId As Integer = Nothing

    ''' <summary>
    ''' Assigns every instance field except the algorithm_ and substepMethod_ code fields, which the
    ''' new object already holds at their initializer values. Const members belong to the type and
    ''' need no copying. Every copied field is a value type or a String, so changing the copy's
    ''' fields never alters the original.
    ''' </summary>
    Public Function copyme() As FEM3D_Stage_properties
        Dim WS As New FEM3D_Stage_properties
        WS.Name = Me.Name
        WS.UseArcLengthControl = Me.UseArcLengthControl
        WS.FE_InitialSubStepIncrement = Me.FE_InitialSubStepIncrement
        WS.FE_SubStepRelativeTolerance = Me.FE_SubStepRelativeTolerance
        WS.FE_resetdisps = Me.FE_resetdisps
        WS.AnalysisType = Me.AnalysisType
        WS.Algorithm = Me.Algorithm
        WS.combineAlgos = Me.combineAlgos
        WS.substepMethod = Me.substepMethod
        WS.desired_max_it = Me.desired_max_it
        WS.desired_min_it = Me.desired_min_it
        WS.max_iterations = Me.max_iterations
        WS.over_relaxation = Me.over_relaxation
        WS.UndrainedAnalysis = Me.UndrainedAnalysis
        WS.WaterAnalysis = Me.WaterAnalysis
        WS.FlowBoundary_Xmin = Me.FlowBoundary_Xmin
        WS.FlowBoundary_Xmax = Me.FlowBoundary_Xmax
        WS.FlowBoundary_Ymin = Me.FlowBoundary_Ymin
        WS.FlowBoundary_Ymax = Me.FlowBoundary_Ymax
        WS.FlowBoundary_Zmin = Me.FlowBoundary_Zmin
        WS.Cons_Duration = Me.Cons_Duration
        WS.Cons_timestep = Me.Cons_timestep
        WS.dynaDt = Me.dynaDt
        WS.dynaN = Me.dynaN
        WS.currentDtIndex = Me.currentDtIndex
        WS.DynImport = Me.DynImport

        WS.EQanalysisType = Me.EQanalysisType
        WS.UseEQx = Me.UseEQx
        WS.UseEQz = Me.UseEQz
        WS.multiplyEQx = Me.multiplyEQx
        WS.multiplyEQz = Me.multiplyEQz
        WS.EQzTimeHistoryId = Me.EQzTimeHistoryId
        WS.EQxTimeHistoryId = Me.EQxTimeHistoryId

        Return WS
    End Function

    ''' <summary>
    ''' Writes one element named GENNAME with an ID attribute, then one child element per setting,
    ''' in the same order as copyme. WriteElementString takes strings, so each Integer, Double and
    ''' Boolean is converted implicitly, for example True becomes "True". ReadXML converts the text
    ''' back the same way, so a file written and then read under the same culture settings restores
    ''' the same values.
    ''' </summary>
    Public Sub WriteToXML(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String) 'IO
        ' The writer must be at a point where an element may start; this start element is closed
        ' by the WriteEndElement call at the end of the method.
        wn.WriteStartElement(GENNAME)
        wn.WriteAttributeString("ID", ID)
        wn.WriteElementString("Name", Me.Name)
        wn.WriteElementString("UseArcLengthControl", Me.UseArcLengthControl)
        wn.WriteElementString("FE_InitialSubStepIncrement", Me.FE_InitialSubStepIncrement)
        wn.WriteElementString("FE_SubStepRelativeTolerance", Me.FE_SubStepRelativeTolerance)
        wn.WriteElementString("FE_resetdisps", Me.FE_resetdisps)
        wn.WriteElementString("AnalysisType", Me.AnalysisType)
        wn.WriteElementString("Algorithm", Me.Algorithm)
        wn.WriteElementString("combineAlgos", Me.combineAlgos)
        wn.WriteElementString("substepMethod", Me.substepMethod)
        wn.WriteElementString("desired_max_it", Me.desired_max_it)
        wn.WriteElementString("desired_min_it", Me.desired_min_it)
        wn.WriteElementString("max_iterations", Me.max_iterations)
        wn.WriteElementString("over_relaxation", Me.over_relaxation)
        wn.WriteElementString("UndrainedAnalysis", Me.UndrainedAnalysis)
        wn.WriteElementString("WaterAnalysis", Me.WaterAnalysis)
        wn.WriteElementString("FlowBoundary_Xmin", Me.FlowBoundary_Xmin)
        wn.WriteElementString("FlowBoundary_Xmax", Me.FlowBoundary_Xmax)
        wn.WriteElementString("FlowBoundary_Ymin", Me.FlowBoundary_Ymin)
        wn.WriteElementString("FlowBoundary_Ymax", Me.FlowBoundary_Ymax)
        wn.WriteElementString("FlowBoundary_Zmin", Me.FlowBoundary_Zmin)
        wn.WriteElementString("Cons_Duration", Me.Cons_Duration)
        wn.WriteElementString("Cons_timestep", Me.Cons_timestep)
        wn.WriteElementString("dynaDt", Me.dynaDt)
        wn.WriteElementString("dynaN", Me.dynaN)
        wn.WriteElementString("currentDtIndex", Me.currentDtIndex)
        wn.WriteElementString("DynImport", Me.DynImport)

        wn.WriteElementString("EQanalysisType", Me.EQanalysisType)
        wn.WriteElementString("UseEQx", Me.UseEQx)
        wn.WriteElementString("UseEQz", Me.UseEQz)
        wn.WriteElementString("multiplyEQx", Me.multiplyEQx)
        wn.WriteElementString("multiplyEQz", Me.multiplyEQz)
        wn.WriteElementString("EQzTimeHistoryId", Me.EQzTimeHistoryId)
        wn.WriteElementString("EQxTimeHistoryId", Me.EQxTimeHistoryId)
        ' Closes the GENNAME element, so the caller can write sibling elements after it.
        wn.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Expects the child nodes of an element written by WriteToXML and matches each node on its
    ''' LocalName, so a namespace prefix does not affect matching. Nodes with any other name,
    ''' including text or comment nodes, fall through the Select Case and are ignored. When a name
    ''' repeats, the last node wins. Each InnerText is converted implicitly to the field's type.
    ''' Text that does not convert, such as "abc" for dynaN or an empty string for an Integer field,
    ''' throws and stops the loop, but fields already assigned keep their new values.
    ''' </summary>
    Public Sub ReadXML(ByRef wn1 As System.Xml.XmlNodeList)
        For Each xmlN As XmlNode In wn1
            Dim Field As String = xmlN.LocalName
            Select Case Field
                Case Is = "Name" : Name = xmlN.InnerText
                ' The Boolean fields accept the "True" and "False" text that WriteToXML produces.
                ' Numeric text also converts, with "0" read as False.
                Case Is = "UseArcLengthControl" : UseArcLengthControl = xmlN.InnerText
                Case Is = "FE_InitialSubStepIncrement" : FE_InitialSubStepIncrement = xmlN.InnerText
                Case Is = "FE_SubStepRelativeTolerance" : FE_SubStepRelativeTolerance = xmlN.InnerText
                Case Is = "FE_resetdisps" : FE_resetdisps = xmlN.InnerText
                Case Is = "AnalysisType" : AnalysisType = xmlN.InnerText
                Case Is = "Algorithm" : Algorithm = xmlN.InnerText
                Case Is = "combineAlgos" : combineAlgos = xmlN.InnerText
                Case Is = "substepMethod" : substepMethod = xmlN.InnerText
                Case Is = "desired_max_it" : desired_max_it = xmlN.InnerText
                Case Is = "desired_min_it" : desired_min_it = xmlN.InnerText
                Case Is = "max_iterations" : max_iterations = xmlN.InnerText
                Case Is = "over_relaxation" : over_relaxation = xmlN.InnerText
                ' No range check is applied, so any integer is stored here even if it matches none
                ' of the UndrainedAnalysis_ constants; the same holds for the other coded option
                ' fields.
                Case Is = "UndrainedAnalysis" : UndrainedAnalysis = xmlN.InnerText
                Case Is = "WaterAnalysis" : WaterAnalysis = xmlN.InnerText
                Case Is = "FlowBoundary_Xmin" : FlowBoundary_Xmin = xmlN.InnerText
                Case Is = "FlowBoundary_Xmax" : FlowBoundary_Xmax = xmlN.InnerText
                Case Is = "FlowBoundary_Ymin" : FlowBoundary_Ymin = xmlN.InnerText
                Case Is = "FlowBoundary_Ymax" : FlowBoundary_Ymax = xmlN.InnerText
                Case Is = "FlowBoundary_Zmin" : FlowBoundary_Zmin = xmlN.InnerText
                Case Is = "Cons_Duration" : Cons_Duration = xmlN.InnerText
                Case Is = "Cons_timestep" : Cons_timestep = xmlN.InnerText
                Case Is = "dynaDt" : dynaDt = xmlN.InnerText
                Case Is = "dynaN" : dynaN = xmlN.InnerText
                Case Is = "currentDtIndex" : currentDtIndex = xmlN.InnerText
                Case Is = "DynImport" : DynImport = xmlN.InnerText

                Case Is = "EQanalysisType" : EQanalysisType = xmlN.InnerText
                Case Is = "UseEQx" : UseEQx = xmlN.InnerText
                Case Is = "UseEQz" : UseEQz = xmlN.InnerText
                Case Is = "multiplyEQx" : multiplyEQx = xmlN.InnerText
                Case Is = "multiplyEQz" : multiplyEQz = xmlN.InnerText
                ' Both time-history IDs are restored as integers. Until their elements are read
                ' they keep the 0 they get from Nothing.
                Case Is = "EQzTimeHistoryId" : EQzTimeHistoryId = xmlN.InnerText
                Case Is = "EQxTimeHistoryId" : EQxTimeHistoryId = xmlN.InnerText
            End Select
        Next
    End Sub
End Class
