Imports HelixPile.ModMain
Imports HelixPile.ModFEM
Imports vb = Microsoft.VisualBasic
Imports System.Math
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports ETABSv1

Module MOD_ETABS_Joint
    ''' <summary>
    ''' Joint position and its list of reaction results, one per load case or step.
    ''' </summary>
    Public Class JointReactionDataETABS
        '------------- related to Joints coordinates as inserted
        'name is the joint name
        Public Name As String
        Public X As Double
        Public Y As Double
        Public Z As Double
        '---------------------------------
        Public RES As New List(Of JointResultsETABS)

        ''' <summary>
        ''' Returns the first joint whose Name equals NAMEtoMatch, or Nothing if the list is
        ''' Nothing, empty or has no match. With duplicate names, later joints are never returned.
        ''' </summary>
        Public Shared Function ReturnFromNameMatch(ByRef L As List(Of JointReactionDataETABS), ByRef NAMEtoMatch As String) As JointReactionDataETABS
            If L Is Nothing OrElse L.Count = 0 Then
                Return Nothing
            End If
            '------------------------------
            For Each j In L
                If j.Name = NAMEtoMatch Then Return j
            Next j
            Return Nothing

        End Function

    End Class      'here NAME can be just an ID

    '==========================================================================================
    Public Class JointResultsETABS
        Public LoadCase As String          'load case name
        Public IsActive As Boolean = True
        'header: LoadCase	StepType	StepNum	FX	FY	FZ	MX	MY	MZ    '
        Public FX, FY, FZ, MX, MY, MZ As Double
        '------------------------------------
        Public StepNum As String                   'step number (for non linear it is the time)
        Public StepTyp As String               'these are NON MANDATORY parameters: may be filled oe not filled
        '-----------------------
        Public Function IsZERO() As Boolean
            ' True only when every component is exactly zero, since a sum of absolute values
            ' cannot cancel. There is no tolerance, so tiny round-off values count as non-zero.
            If Abs(FX) + Abs(FY) + Abs(FZ) + Abs(MX) + Abs(MY) + Abs(MZ) = 0.0# Then Return True Else Return False
        End Function 'if all components are = zero
    End Class
End Module
