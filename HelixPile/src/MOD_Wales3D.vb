' Holds wale segment data for the 3D model: a helper that copies one HYDwaleSEG into another, a
' small loading-pattern record, and the WaleSegment class with its geometry, connection,
' stage-activation and analysis settings plus its XML writer. Stage activity lives in the IsActive
' array, indexed by stage. GetActiveState clamps the stage number to the last entry, so a segment
' keeps its last state for all later stages. The first-active and first-deactivated searches are
' built on that lookup. Tags are drawn from the project's CounterNextWaleSegment through SetTag.
' For XML, WriteXMLlist writes each segment through WriteToXML, and ReadXMLlist builds segments
' without drawing a tag and passes each element's children to ReadXML.
Partial Module MOD_Wales3D

    ''' <summary>
    ''' Copies H1's fields into H2 and creates H2 first when it is Nothing; because H2 is ByRef, the
    ''' caller's variable then holds the new object. H1 must not be Nothing, since every line reads
    ''' its members.
    ''' </summary>
    Public Sub copyHYDwaleSeg(ByRef H1 As HYDwaleSEG, ByRef H2 As HYDwaleSEG)


        If H2 Is Nothing Then H2 = New HYDwaleSEG

        H2.Type = H1.Type
        H2.L1 = H1.L1
        H2.L2 = H1.L2

        ' NN1 and NN2 are taken through Clone(True), while Type, L1, L2 and the joint flags are
        ' plain assignments.
        H2.NN1 = H1.NN1.Clone(True)
        H2.NN2 = H1.NN2.Clone(True)

        H2.JointEnd_Free = H1.JointEnd_Free
        H2.JointStart_Free = H1.JointStart_Free

    End Sub


    ''' <summary>
    ''' Plain record of two indices and two lengths, kept in WaleSegment.LoadingPatterns and written
    ''' by WriteWaleLoadingPatternsToXML.
    ''' </summary>
    Public Class WaleLoadingPattern

        Public DSindex As Integer
        Public SPindex As Integer
        Public L1 As Double
        Public L2 As Double

    End Class

    Partial Public Class WaleSegment

        Public Name As String
        Public WP_Index As Integer '0-based
        Public SP_Index As Integer '0-based
        Public WS_Index As Integer '0-based
        Public WL_Index As Integer '0-based
        Public WalerSectionType As Integer
        Public IsCapBeam As Boolean
        Public HYDlocations As New List(Of HYDwaleLocationData)
        Public HYDsegs As New List(Of HYDwaleSEG)
        Public HYDcomponents As New List(Of HYDwaleComponent)
        Public UseWallSegment As Boolean


        Public Z As Double
        Public AutoZ As Boolean

        Public StartPT As New PerimeterPointInfo
        Public EndPT As New PerimeterPointInfo

        Public RM1 As Integer
        Public RV1 As Integer
        Public RP1 As Integer

        Public RM2 As Integer
        Public RV2 As Integer
        Public RP2 As Integer


        Public UserActive As Boolean

        ''' <summary>
        ''' One entry per stage. The second constructor sizes it to nST+1 entries, while the first
        ''' leaves it Nothing. GetActiveState then reports active and IsActiveGeneral reports
        ''' inactive.
        ''' </summary>
        Public IsActive() As Boolean
        Public DetectPath As DetectionPath

        Public MyWaler As WalerBeamResults

        ''' <summary>
        ''' Default node count, stored and written as is.
        ''' </summary>
        Public nNodes As Integer = 200

        Public StartWalerIndex As Integer
        Public StartWalerTag As String
        Public EndWalerIndex As Integer
        Public EndWalerTag As String

        Public UseLoadingPatters As Boolean
        Public LoadingPatterns As New List(Of WaleLoadingPattern)

        Public VerticalSpacingOption As Integer
        Public VerticalSpacingUser As Double
        Public LpinOffsetStart As Double
        Public LpinOffsetEnd As Double

        Public MC_L As New List(Of Double)

        Public EndJointUseMainType As Boolean = False

        ''' <summary>
        ''' Meant to hold one of the three friction constants below, 0 to 2.
        ''' </summary>
        Public FrictionReductionMode As Integer
        Public Const FrictionModeIngore As Integer = 0
        Public Const FrictionModeAtSupports As Integer = 1
        Public Const FrictionodeAlongWaler As Integer = 2

        Public deltaInterface As Double

        ''' <summary>
        ''' The default of 0 equals LoadAnalysisMode_AUTO.
        ''' </summary>
        Public LoadAnalysisMode As Integer = 0
        Public Const LoadAnalysisMode_AUTO = 0
        Public Const LoadAnalysisMode_POINTLOADS = 1
        Public Const LoadAnalysisMode_DISTRIBUTED = 2

        Public ConnectToBracingLine As Boolean
        Public ConnectedBracingLineTag As String
        Public X_START As New NODE(False)
        Public X_END As New NODE(False)

        Public Tag As String

        Public UseCustomAngle As Boolean
        Public CustomAngle As Double

        Public ConnectionTypeToStartWaler As Integer
        Public ConnectionTypeToEndWaler As Integer
        Public Const ConnectionType_FullLength As Integer = 0
        Public Const ConnectionType_AttachedToNextWaler As Integer = 1
        Public Const ConnectionType_Diagonal As Integer = 2
        Public Const ConnectionType_Extended As Integer = 3


        Public Const EndTypeConnection_PIN As Integer = -4
        Public Const EndTypeConnection_FREE_LOADED_BY_NEXT_WALL As Integer = -3
        Public Const EndTypeConnection_FREE_NO_REACTION As Integer = -2
        Public Const EndTypeConnection_NOT_CONNECTED As Integer = -1

        Public StartFixPointType As Integer
        Public EndFixPointType As Integer
        Public Const FixCornerPointType_AtCorner As Integer = 0
        Public Const FixCornerPointType_AtHalf As Integer = 1
        Public Const FixCornerPointType_AtInsideEdge As Integer = 2


        Public StartConnectionIsLoadedFromPreviousWaler As Boolean
        Public EndConnectionIsLoadedFromPreviousWaler As Boolean

        Public TYPE_CIRCULAR As Integer = 0

        Public ExtendWalerStartType As Integer = 0
        Public ExtendWalerEndType As Integer = 0
        Public Const ExtendWalerType_NotExtended As Integer = 0
        Public Const ExtendedWalerType_ToWaler As Integer = 1

        Public ExtendStartToWalerTag As String = "-1"

        Public ExtendEndToWalerTag As String = "-1"

        Public StrutPositionAnalysis As Integer = 0
        Public Const StrutPositionAnalysis_Center As Integer = 0
        Public Const StrutPositionAnalysis_Edges As Integer = 1


        Public ConnectionStartIsFixed As Boolean = False
        Public ConnectionEndIsFixed As Boolean = False

        Public OffsetFromWallType As Integer = 0
        Public OffsetFromWall As Double = 0.0

        ''' <summary>
        ''' Used by ReadXMLlist with OptionSetTag False, so loading a file never advances the
        ''' project counter. Only this constructor sets VerticalSpacingUser to 2; the other leaves
        ''' it 0 and this one leaves IsActive Nothing.
        ''' </summary>
        Public Sub New(ByVal OptionSetTag As Boolean, ByRef P3 As Project3D_Deep)
            VerticalSpacingUser = 2
            If OptionSetTag Then Me.SetTag(P3.CounterNextWaleSegment)
        End Sub

        Public Sub New(ByVal OptionSetTag As Boolean, ByVal nST As Integer, ByRef P3 As Project3D_Deep)
            ' New Boolean(nST) has upper bound nST, so stages 0 to nST each get an entry, all
            ' False until set.
            Me.IsActive = New Boolean(nST) {}
            If OptionSetTag Then Me.SetTag(P3.CounterNextWaleSegment)
        End Sub

        ''' <summary>
        ''' Builds the tag from the current counter value and then advances it through ByRef, so the
        ''' caller's counter moves on. For example, a counter of 5 gives "WALESEG3D_5" and leaves
        ''' the counter at 6.
        ''' </summary>
        Public Sub SetTag(ByRef NextTag As Integer)
            Me.Tag = "WALESEG3D_" & NextTag
            NextTag += 1
        End Sub

        ''' <summary>
        ''' A missing array counts as active. Otherwise the stage is clamped to the last index: with
        ''' three entries (upper bound 2), stage 5 reads IsActive(2). MyN must be 0 or more and the
        ''' array non-empty, or the index is out of range.
        ''' </summary>
        Public Function GetActiveState(ByRef MyN As Integer) As Boolean
            If IsActive Is Nothing Then Return True

            Dim s As Integer = Me.IsActive.GetUpperBound(0)
            s = Math.Min(MyN, s)

            Return IsActive(s)
        End Function

        ''' <summary>
        ''' Scans stages 0 to nMAX in order and returns the first active one, or -1 if none is. With
        ''' IsActive Nothing this returns 0.
        ''' </summary>
        Public Function GetFirstActiveStage(ByRef nMAX As Integer) As Integer

            For k As Integer = 0 To nMAX
                If GetActiveState(k) Then Return k
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Returns -1 when the segment is never active, or when it stays active through nMAX.
        ''' </summary>
        Public Function GetFirstDeactivatedStage(ByRef nMAX As Integer) As Integer
            'Da qui vado al primo stage dove è attivo e poi eliminato
            Dim s As Integer = GetFirstActiveStage(nMAX)

            If s < 0 Then
                Return -1
            Else
                ' Example: IsActive = {False, True, True, False} and nMAX = 5. The first active
                ' stage is 1, and the scan from 1 stops at stage 3. Because of clamping, stages 4
                ' and 5 would also read False.
                For k As Integer = s To nMAX
                    If Not GetActiveState(k) Then Return k
                Next
            End If
            Return -1
        End Function


        ''' <summary>
        ''' Unlike GetActiveState, this treats a missing array as inactive. It also guards the
        ''' clamped index, so a negative stage or an empty array (upper bound -1) returns False
        ''' instead of indexing.
        ''' </summary>
        Public Function IsActiveGeneral(ByRef MyN As Integer) As Boolean

            If IsActive Is Nothing Then Return False
            Dim s = Math.Min(MyN, Me.IsActive.GetUpperBound(0))
            If s < 0 Then Return False
            Return IsActive(s)
        End Function

        ''' <summary>
        ''' Both ends report the N1 of their perimeter point, the start from StartPT and the end
        ''' from EndPT.
        ''' </summary>
        Public Function N1() As Integer
            Return StartPT.N1
        End Function
        Public Function N2() As Integer
            Return EndPT.N1
        End Function

        Public Function IsVar1() As Boolean
            Return StartPT.IsVAR
        End Function

        Public Function IsVar2() As Boolean
            Return EndPT.IsVAR
        End Function


        ''' <summary>
        ''' Writes one wrapper element carrying the ID, with each segment as a "WaleSegment" child
        ''' whose ID is its 0-based position in hs.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef hs As List(Of WaleSegment))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            Dim k As Integer = -1
            For Each h As WaleSegment In hs
                k += 1
                h.WriteToXML(wn, "WaleSegment", k)
            Next
            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Empties hs before reading, so the result holds only what the node list contains.
        ''' Elements other than "WaleSegment" are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef hs As List(Of WaleSegment), ByRef P3 As Project3D_Deep)
            hs.Clear()
            For Each xNODE1 As Xml.XmlNode In wn
                Dim GENNAME As String = xNODE1.LocalName
                Select Case GENNAME
                    Case "WaleSegment"
                        ' OptionSetTag False keeps the counter untouched; this constructor leaves
                        ' IsActive Nothing unless ReadXML assigns it.
                        Dim j As New WaleSegment(False, P3)
                        j.ReadXML(xNODE1.ChildNodes)
                        hs.Add(j)

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes the segment as one element with an ID attribute and one child per setting.
        ''' Numeric and Boolean fields reach WriteElementString through Visual Basic's implicit
        ''' conversion to String. The element names written here are the ones a reader has to match.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("Name", Name)
            wn.WriteElementString("WP_Index", WP_Index)
            wn.WriteElementString("SP_Index", SP_Index)
            wn.WriteElementString("WS_Index", WS_Index)
            wn.WriteElementString("WL_Index", WL_Index)
            wn.WriteElementString("WalerSectionType", WalerSectionType)
            wn.WriteElementString("IsCapBeam", IsCapBeam)

            ' k is reset before each list, so every list's IDs start again at 0.
            Dim k As Integer = -1
            For Each h1 As HYDwaleLocationData In HYDlocations
                k += 1
                WriteHYDwaleLocationDataToXML(wn, "HYDlocation", k, h1)
            Next

            k = -1
            For Each h1 As HYDwaleSEG In HYDsegs
                k += 1
                WriteHYDsegToXML(wn, "HYDseg", k, h1)
            Next

            ' Components go through their own list writer under a single "HYDcomponents" element.
            HYDwaleComponent.WriteXMLlist(wn, "HYDcomponents", "list", Me.HYDcomponents)


            wn.WriteElementString("UseWallSegment", UseWallSegment)

            wn.WriteElementString("Z", Z)
            wn.WriteElementString("AutoZ", AutoZ)

            StartPT.WriteToXML(wn, "StartPT", "StartPT")
            EndPT.WriteToXML(wn, "EndPT", "EndPT")

            wn.WriteElementString("RM1", RM1)
            wn.WriteElementString("RV1", RV1)
            wn.WriteElementString("RP1", RP1)

            wn.WriteElementString("RM2", RM2)
            wn.WriteElementString("RV2", RV2)
            wn.WriteElementString("RP2", RP2)

            wn.WriteElementString("UserActive", UserActive)
            ' The per-stage activation array is written by a shared helper under "IsActive".
            WriteBooleanArrayToXM(wn, "IsActive", Me.IsActive, "array")

            wn.WriteElementString("nNodes", nNodes)

            wn.WriteElementString("StartWalerIndex", StartWalerIndex)
            wn.WriteElementString("EndWalerIndex", EndWalerIndex)

            wn.WriteElementString("StartWalerTag", StartWalerTag)
            wn.WriteElementString("EndWalerTag", EndWalerTag)

            wn.WriteElementString("UseLoadingPatters", UseLoadingPatters)
            WriteWaleLoadingPatternsToXML(wn, "LoadingPattens", "list", LoadingPatterns)

            wn.WriteElementString("VerticalSpacingOption", VerticalSpacingOption)
            wn.WriteElementString("VerticalSpacingUser", VerticalSpacingUser)
            wn.WriteElementString("LpinOffsetStart", LpinOffsetStart)
            wn.WriteElementString("LpinOffsetEnd", LpinOffsetEnd)

            WriteDoubleListToXML(wn, "MC_L", MC_L, "list")

            wn.WriteElementString("EndJointUseMainType", Me.EndJointUseMainType)
            wn.WriteElementString("FrictionReductionMode", Me.FrictionReductionMode)

            wn.WriteElementString("deltaInterface", deltaInterface)

            wn.WriteElementString("LoadAnalysisMode", Me.LoadAnalysisMode)

            wn.WriteElementString("ConnectToBracingLine", Me.ConnectToBracingLine)
            wn.WriteElementString("ConnectedBracingLineTag", Me.ConnectedBracingLineTag)
            ' The two connection nodes for the bracing line are written with the node3 helper.
            WriteNode3ToXML(wn, X_START, "X_START", "node3")
            WriteNode3ToXML(wn, X_END, "X_END", "node3")

            wn.WriteElementString("Tag", Tag)

            wn.WriteElementString("UseCustomAngle", UseCustomAngle)
            wn.WriteElementString("CustomAngle", CustomAngle)

            wn.WriteElementString("ConnectionTypeToStartWaler", Me.ConnectionTypeToStartWaler)
            wn.WriteElementString("ConnectionTypeToEndWaler", Me.ConnectionTypeToEndWaler)


            wn.WriteElementString("StartFixPointType", Me.StartFixPointType)
            wn.WriteElementString("EndFixPointType", Me.EndFixPointType)


            wn.WriteElementString("EndConnectionIsLoadedFromPreviousWaler", Me.EndConnectionIsLoadedFromPreviousWaler)
            wn.WriteElementString("StartConnectionIsLoadedFromPreviousWaler", Me.StartConnectionIsLoadedFromPreviousWaler)


            wn.WriteElementString("ExtendEndToWalerTag", Me.ExtendEndToWalerTag)
            wn.WriteElementString("ExtendStartToWalerTag", Me.ExtendStartToWalerTag)
            wn.WriteElementString("ExtendWalerEndType", Me.ExtendWalerEndType)
            wn.WriteElementString("ExtendWalerStartType", Me.ExtendWalerStartType)


            wn.WriteElementString("StrutPositionAnalysis", Me.StrutPositionAnalysis)

            wn.WriteElementString("ConnectionStartIsFixed", Me.ConnectionStartIsFixed)
            wn.WriteElementString("ConnectionEndIsFixed", Me.ConnectionEndIsFixed)


            wn.WriteElementString("OffsetFromWallType", Me.OffsetFromWallType)
            wn.WriteElementString("OffsetFromWall", Me.OffsetFromWall)


            ' Closes the element opened at the start of this method, so every field above lands
            ' inside this segment's element.
            wn.WriteEndElement()


        End Sub

    End Class


End Module
