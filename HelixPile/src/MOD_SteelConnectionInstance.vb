' Holds the data for one steel connection between a strut and a waler: its weld, stiffener and
' connector-beam settings, the maxima from its checks, and list helpers that find connections by
' tag or by strut and waler tags. A shared counter issues tags of the form STLCONNECT_n. The XML
' save writes that counter, and the load restores it before giving fresh tags to any instance left
' without one. Saving runs writeSectionsToXMLString, then WriteList, then WriteToXML for each
' instance, then the deep calculator's own section. Loading runs readXMLString, then ReadList,
' then each instance's ReadXML, while Clone and CopyProperties move settings between instances and
' ModifyUnits rescales dimensions.
Imports System.Xml
Imports System.Text

Partial Module MOD_SteelConnectionInstance
    Public EnableSteelConnections As Boolean = True
    Partial Public Class SteelConnectionInstance
        Public NAME As String 'Name for the connection
        Public TAG As String
        Public SECTION_TAG As String
        Public WeldDesignation As Integer
        Public STRUT_TAG As String
        ''' <summary>
        ''' Holds STRUT_TAG_TYPE_STRUT (0) or STRUT_TAG_TYPE_WALER (1); within this class it is only
        ''' cloned and saved.
        ''' </summary>
        Public STRUT_TAG_TYPE As Integer
        Public Const STRUT_TAG_TYPE_STRUT = 0
        Public Const STRUT_TAG_TYPE_WALER = 1

        Public WALER_TAG As String
        Public Z As Double
        Public WebsAreNormal As Boolean ' Long sides of the section are normal to the wall
        ''' <summary>
        ''' These weld sizes start at 0.375; the ProjectInformation constructor may replace them,
        ''' while the parameterless constructor keeps them.
        ''' </summary>
        Public StiffenerWeld As Double = 0.375 'Base weld for stiffeners
        Public BaseWeld As Double = 0.375 ' Base weld thickness for typical welds
        Public AngHOR As Double 'Inclination in the horizontal direction
        Public AngVER As Double 'Inclination in the vertical direction
        ''' <summary>
        ''' Neither BasePlateDescribe nor BaseWeldRatioMax is copied by Clone or CopyProperties or
        ''' written by WriteToXML.
        ''' </summary>
        Public BasePlateDescribe As String = "" 'Describing text of he base plate
        Public BasePlateWeld As Double = 0.375 'Base plate weld thickness
        Public BasePlateWelds As New List(Of Weld)
        Public BaseWeldRatioMax As Double
        Public StrutWelds As New List(Of Weld)
        Public Stiffeners As New List(Of SteelStiffener)
        Public DetectPath As New DetectionPath
        ''' <summary>
        ''' Takes one of the four ConnectionBeamType_ constants below;
        ''' ReturnStubConnectorDescription chooses its text from it, and any other value reads as
        ''' N/A.
        ''' </summary>
        Public ConnectionBeamType As Integer
        Public Const ConnectionBeamType_None = 0
        Public Const ConnectionBeamType_Plate = 1
        Public Const ConnectionBeamType_StubBeam = 2
        Public Const ConnectionBeamType_StubBeamWithCoverPlate = 3
        ''' <summary>
        ''' Read as a plate (D by tw) for the Plate type and by its DES text for both stub beam
        ''' types; Clone and CopyProperties assign it directly, with no clone call as used for the
        ''' weld and stiffener lists.
        ''' </summary>
        Public ConnectorBeam As SteelBeam
        Public Stub_L As Double
        Public Stub_C As Double
        Public ConnectorWeld As Double = 0.375
        Public ConnectorWelds As New List(Of Weld)

        ''' <summary>
        ''' Clone does not copy this list, so a clone starts with it empty.
        ''' </summary>
        Public RES As New List(Of SteelConnectionDeepResults)
        'Results
        Public StiffenersRequired As Boolean
        ''' <summary>
        ''' Clone copies StiffenersRequired, WeldStressMax, WeldStressRatioMax and StiffenersOK but
        ''' not StiffenerCheckMax or the three connector maxima; WriteToXML saves none of these
        ''' results.
        ''' </summary>
        Public WeldStressMax As Double
        Public WeldStressRatioMax As Double
        Public StiffenerCheckMax As Double
        Public StiffenersOK As Boolean
        Public ConnectorWeldStressCheckMax As Double
        Public ConnectorAxialShearStressCheckMax As Double
        Public ConnectorAxialMemberStressCheckMax As Double

        Public CoverPlateTag As String
        ''' <summary>
        ''' Shared by every instance and starting at -1, so the first GetNextTag call yields
        ''' STLCONNECT_0; readXMLString resets it and then loads the saved value.
        ''' </summary>
        Public Shared NextItemTagCounter As Integer = -1
        Public ConsiderMoment As Boolean = False
        ''' <summary>
        ''' Leaves TAG empty and the weld sizes at their defaults; Clone and ReadList create
        ''' instances through this constructor.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub New(ByRef MyI As ProjectInformation, Optional SetTAG As Boolean = False)
            ' For unit systems above 1, the default weld sizes become ConvLD * 0.01. For example,
            ' a ConvLD of 10 sets each of these to 0.1. StiffenerWeld is set the same way.
            If MyI.UnitSystem > 1 Then
                Dim cnvL = MyI.ConvLD * 0.01
                Me.StiffenerWeld = cnvL
                Me.BaseWeld = cnvL
                Me.ConnectorWeld = cnvL
                Me.BasePlateWeld = cnvL
            End If

            ' Taking a tag advances the shared counter even if this instance is later discarded.
            If SetTAG Then
                Me.TAG = GetNextTag()
            End If
        End Sub
        ''' <summary>
        ''' Increments before formatting, so three calls starting from -1 give STLCONNECT_0,
        ''' STLCONNECT_1 and STLCONNECT_2.
        ''' </summary>
        Public Shared Function GetNextTag() As String
            NextItemTagCounter += 1
            Return "STLCONNECT_" & NextItemTagCounter
        End Function
        ''' <summary>
        ''' Builds a new instance field by field; with CopyTags False the clone's TAG stays empty so
        ''' it can be tagged afresh. Weld and stiffener lists are filled through the CloneList
        ''' helpers, and fields not assigned here keep their defaults.
        ''' </summary>
        Public Function Clone(Optional CopyTags As Boolean = True) As SteelConnectionInstance
            Dim Q As New SteelConnectionInstance()
            Q.NAME = Me.NAME
            If CopyTags Then Q.TAG = Me.TAG
            Q.SECTION_TAG = Me.SECTION_TAG
            Q.WeldDesignation = Me.WeldDesignation
            Q.STRUT_TAG = Me.STRUT_TAG
            Q.WALER_TAG = Me.WALER_TAG
            Q.STRUT_TAG_TYPE = Me.STRUT_TAG_TYPE
            Q.WebsAreNormal = Me.WebsAreNormal
            Q.StiffenerWeld = Me.StiffenerWeld
            Q.BaseWeld = Me.BaseWeld
            Q.Z = Me.Z
            Q.AngHOR = Me.AngHOR
            Q.AngVER = Me.AngVER
            Q.BasePlateWeld = Me.BasePlateWeld
            Q.BasePlateWelds.AddRange(Weld.CloneList(BasePlateWelds))
            Q.StrutWelds.AddRange(Weld.CloneList(StrutWelds))
            Q.ConnectorWelds.AddRange(Weld.CloneList(ConnectorWelds))
            Q.Stiffeners.AddRange(SteelStiffener.CloneList(Stiffeners))
            Q.ConnectionBeamType = ConnectionBeamType
            Q.ConnectorBeam = ConnectorBeam
            Q.Stub_C = Stub_C
            Q.Stub_L = Stub_L
            Q.StiffenersRequired = StiffenersRequired
            Q.WeldStressMax = WeldStressMax
            Q.WeldStressRatioMax = WeldStressRatioMax
            Q.StiffenersOK = Me.StiffenersOK
            Q.CoverPlateTag = Me.CoverPlateTag
            Q.ConnectorWeld = Me.ConnectorWeld
            Q.ConsiderMoment = Me.ConsiderMoment
            Return Q
        End Function
        ''' <summary>
        ''' Calls Clone with its default, so every copy keeps its source's TAG; a Nothing list makes
        ''' For Each throw.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of MOD_SteelConnectionInstance.SteelConnectionInstance)) As List(Of MOD_SteelConnectionInstance.SteelConnectionInstance)
            Dim q As New List(Of MOD_SteelConnectionInstance.SteelConnectionInstance)
            For Each item In L
                q.Add(item.Clone)
            Next
            Return q
        End Function
        ''' <summary>
        ''' Pushes this instance's design settings onto v, leaving v's name, tag, strut and waler
        ''' tags, Z and angles as they were. The three weld lists on v are emptied and then refilled
        ''' from this instance's lists.
        ''' </summary>
        Public Sub CopyProperties(ByRef v As SteelConnectionInstance)
            v.WeldDesignation = Me.WeldDesignation
            v.WebsAreNormal = Me.WebsAreNormal
            v.StiffenerWeld = Me.StiffenerWeld
            v.BaseWeld = Me.BaseWeld
            v.CoverPlateTag = Me.CoverPlateTag
            v.BasePlateWeld = Me.BasePlateWeld
            v.BasePlateWelds.Clear()
            v.BasePlateWelds.AddRange(Weld.CloneList(Me.BasePlateWelds))
            v.StrutWelds.Clear()
            v.StrutWelds.AddRange(Weld.CloneList(Me.StrutWelds))
            v.ConnectorWelds.Clear()
            v.ConnectorWelds.AddRange(Weld.CloneList(Me.ConnectorWelds))
            v.ConnectorWeld = ConnectorWeld
            ' Only stiffener thickness carries over: each of v's existing stiffeners takes T of
            ' this instance's first stiffener, and v keeps its own stiffener count; with no
            ' stiffeners here, v's are untouched.
            If Me.Stiffeners.Count > 0 Then
                For Each S In v.Stiffeners
                    S.T = Me.Stiffeners(0).T
                Next
            End If
            v.ConnectionBeamType = ConnectionBeamType
            v.ConnectorBeam = ConnectorBeam
            v.Stub_C = Stub_C
            v.Stub_L = Stub_L
            v.ConsiderMoment = ConsiderMoment
        End Sub
        ''' <summary>
        ''' Z scales by the length factor U.L, while weld sizes and stub dimensions scale by U.D;
        ''' for example, U.D of 2 turns a 0.375 weld into 0.75.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, DoRound As Boolean)
            Me.Z *= U.L
            Me.StiffenerWeld *= U.D
            Me.BaseWeld *= U.D
            Me.BasePlateWeld *= U.D
            Me.ConnectorWeld *= U.D
            Me.Stub_C *= U.D
            Me.Stub_L *= U.D
            ' Only the two stub dimensions are rounded, to U.rD places; the weld sizes above keep
            ' full precision.
            If DoRound Then
                Me.Stub_C = Math.Round(Me.Stub_C, U.rD)
                Me.Stub_L = Math.Round(Me.Stub_L, U.rD)
            End If
            For Each item In Me.BasePlateWelds
                ' Every weld and stiffener is passed True for rounding, whatever DoRound is.
                item.ModifyUnits(U, True)
            Next
            For Each item In Me.StrutWelds
                item.ModifyUnits(U, True)
            Next
            For Each item In Me.ConnectorWelds
                item.ModifyUnits(U, True)
            Next
            For Each item In Me.Stiffeners
                item.ModifyUnits(U, True)
            Next
            ' The connector beam is rescaled through the module-level helper, with the caller's
            ' DoRound.
            ModifyUnits_SteelBeam(Me.ConnectorBeam, U, DoRound)
        End Sub

        ''' <summary>
        ''' Returns the first strut weld whose SideIndex equals LOCATION, so when two welds share a
        ''' side the later one is never found; returns Nothing when none matches.
        ''' </summary>
        Public Function ReturnMatchingWeld(ByRef LOCATION As Integer) As Weld
            For Each w In Me.StrutWelds
                If w.SideIndex = LOCATION Then Return w
            Next
            Return Nothing
        End Function
        Public Function IncludesWeldOnSide(ByRef LOCATION As Integer) As Boolean
            Dim w = ReturnMatchingWeld(LOCATION)
            If w IsNot Nothing Then Return True Else Return False
        End Function
        ''' <summary>
        ''' Runs the same side search as the strut version, but over BasePlateWelds.
        ''' </summary>
        Public Function IncludesBasePlateWeldOnSide(ByRef LOCATION As Integer) As Boolean
            Dim w = ReturnMatchingBasePlateWeld(LOCATION)
            If w IsNot Nothing Then Return True Else Return False
        End Function
        Public Function ReturnMatchingBasePlateWeld(ByRef LOCATION As Integer) As Weld
            For Each w In Me.BasePlateWelds
                If w.SideIndex = LOCATION Then Return w
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' When LOCATION has no strut weld, a new weld is added with length Lweld and thickness
        ''' BaseWeld, after all strut welds are cleared if OptResetIfNotFound is set. When one
        ''' exists, only its length and Use flag change and its thickness is kept.
        ''' </summary>
        Public Sub AddOrAdjustMatchingWeld(ByRef Lweld As Double, ByRef LOCATION As Integer, OptResetIfNotFound As Boolean)
            If Not IncludesWeldOnSide(LOCATION) Then
                If OptResetIfNotFound Then Me.StrutWelds.Clear()
                Dim newW = New Weld
                newW.Use = True
                newW.t = Me.BaseWeld
                newW.L = Lweld
                newW.SideIndex = LOCATION
                StrutWelds.Add(newW)
            Else
                Dim w = ReturnMatchingWeld(LOCATION)
                w.Use = True
                w.L = Lweld
                w.SideIndex = LOCATION
            End If
        End Sub

        ''' <summary>
        ''' Scans in order and returns the first instance whose TAG equals TAG_TO_MATCH; a Nothing
        ''' or empty list gives Nothing.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef NN As List(Of SteelConnectionInstance), ByRef TAG_TO_MATCH As String) As SteelConnectionInstance
            If NN Is Nothing Then Return Nothing
            If NN.Count = 0 Then Return Nothing
            For I = 0 To NN.Count - 1
                If NN(I).TAG = TAG_TO_MATCH Then Return NN(I)
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Needs the exact orientation: STRUTTAG against STRUT_TAG and WALETAG against WALER_TAG.
        ''' </summary>
        Public Shared Function ReturnMatch(ByRef C As List(Of SteelConnectionInstance), ByRef STRUTTAG As String, ByRef WALETAG As String) As SteelConnectionInstance
            For Each X In C
                If X.STRUT_TAG = STRUTTAG And X.WALER_TAG = WALETAG Then Return X
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Also accepts a connection stored with the two tags swapped; for each item the stated
        ''' orientation is tested first.
        ''' </summary>
        Public Shared Function ReturnAnyMatch(ByRef C As List(Of SteelConnectionInstance), ByRef STRUTTAG As String, ByRef WALETAG As String) As SteelConnectionInstance
            For Each X In C
                If X.STRUT_TAG = STRUTTAG And X.WALER_TAG = WALETAG Then Return X
                If X.STRUT_TAG = WALETAG And X.WALER_TAG = STRUTTAG Then Return X
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns every connection for the strut tag in list order, or an empty list rather than
        ''' Nothing when none match.
        ''' </summary>
        Public Shared Function ReturnListForStrutTag(ByRef C As List(Of SteelConnectionInstance), ByRef STRUTTAG As String) As List(Of SteelConnectionInstance)
            Dim res As New List(Of SteelConnectionInstance)
            For Each X In C
                If X.STRUT_TAG = STRUTTAG Then
                    res.Add(X)
                End If
            Next
            Return res
        End Function

        Public Shared Function ReturnListForWaleTag(ByRef C As List(Of SteelConnectionInstance), ByRef WALETAG As String) As List(Of SteelConnectionInstance)
            Dim res As New List(Of SteelConnectionInstance)
            For Each X In C
                If X.WALER_TAG = WALETAG Then
                    res.Add(X)
                End If
            Next
            Return res
        End Function
        ''' <summary>
        ''' Sums L over every strut weld, including any whose Use flag is off; gives zero for an
        ''' empty list.
        ''' </summary>
        Public Function ReturnWeldLength() As Double
            Dim L As Double
            For Each X In StrutWelds
                L += X.L
            Next
            Return L
        End Function
        ''' <summary>
        ''' Returns False only for a strut of GENERALTYPE 0 that uses a second wale whose tag,
        ''' looked up by WL2_Index in W, equals this connection's WALER_TAG; every other case counts
        ''' as the start. WL2_Index must be a valid index into W when that branch runs.
        ''' </summary>
        Public Function IsAtStartOfStrut(ByRef S3 As Strut3DD, ByRef W As List(Of WaleSegment)) As Boolean
            If S3.GENERALTYPE = 0 Then
                If S3.UseWaleN2 Then
                    If W(S3.WL2_Index).Tag = Me.WALER_TAG Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' For a Plate whose ConnectorBeam has D 12.3456 and tw 0.5, with RoundDX 2, the text is
        ''' PL12.35x0.5 followed by MyI.UnitD in brackets.
        ''' </summary>
        Public Function ReturnStubConnectorDescription(ByRef MyI As ProjectInformation) As String
            Select Case Me.ConnectionBeamType
                Case ConnectionBeamType_None
                    Return "N/A"
                Case ConnectionBeamType_Plate
                    Return "PL" & Math.Round(Me.ConnectorBeam.D, MyI.RoundDX) & "x" & Math.Round(Me.ConnectorBeam.tw, MyI.RoundDX) & " (" & MyI.UnitD & ")"
                Case ConnectionBeamType_StubBeam, ConnectionBeamType_StubBeamWithCoverPlate
                    Return Me.ConnectorBeam.DES
                Case Else
                    Return "N/A"
            End Select
        End Function

        ''' <summary>
        ''' Writes a root SteelConnections3D element that holds the instance list, the tag counter
        ''' and the deep calculator's section, in that order. Any exception while writing makes it
        ''' return an empty string instead of partial output.
        ''' </summary>
        Public Shared Function writeSectionsToXMLString(ByRef T As List(Of SteelConnectionInstance)) As String
            Dim Output = New System.Text.StringBuilder()
            Try
                Dim XMLSettings = New Xml.XmlWriterSettings
                XMLSettings.Indent = True
                XMLSettings.IndentChars = vbTab
                XMLSettings.Encoding = New System.Text.UTF8Encoding()
                Dim writer As XmlWriter
                writer = XmlWriter.Create(Output, XMLSettings)
                writer.WriteStartElement("SteelConnections3D")
                writer.WriteAttributeString("ID", "ALL")
                WriteList(T, writer, "SteelConnectionInstanceList")
                writer.WriteElementString("NextItemTagCounter", CStr(NextItemTagCounter))
                MOD_SteelConnectionDeep.SteelConnectionDeepCalculator.SaveToXML(writer, "ALL")
                writer.WriteEndElement()
                ' The writer must be flushed and closed before Output is read, or buffered content
                ' can be missing from the returned string.
                writer.Flush()
                writer.Close()
            Catch ex As Exception
                Return ""
            End Try
            Return Output.ToString()
        End Function
        ''' <summary>
        ''' Clears NH and resets the counter before parsing, so a failed read returns False with NH
        ''' possibly half filled. Only children of the SteelConnections3D root are read, and other
        ''' element names are ignored.
        ''' </summary>
        Public Shared Function readXMLString(ByRef xml As String, ByRef NH As List(Of SteelConnectionInstance)) As Boolean
            NH.Clear()
            NextItemTagCounter = -1
            Try
                Dim reader = XmlReader.Create(New IO.StringReader(xml))
                Dim xmlDoc As New System.Xml.XmlDocument()
                xmlDoc.Load(reader)
                For Each NODE As System.Xml.XmlNode In xmlDoc.SelectNodes("/SteelConnections3D")
                    Select Case NODE.LocalName
                        Case "SteelConnections3D"
                            For Each subnode As System.Xml.XmlNode In NODE.ChildNodes
                                Select Case subnode.LocalName
                                    Case "SteelConnectionInstanceList"
                                        ReadList(NH, subnode.ChildNodes)
                                    Case "NextItemTagCounter"
                                        ' CInt throws on text that is not a number, which ends the
                                        ' read with False.
                                        NextItemTagCounter = CInt(subnode.InnerText)
                                    Case "SteelConnectionDeepOptimization"
                                        MOD_SteelConnectionDeep.SteelConnectionDeepCalculator.ReadXML(subnode.ChildNodes)
                                End Select
                            Next
                    End Select
                Next
                ' Runs after the whole root has been read, so fresh tags continue from the
                ' restored counter: with a saved counter of 4, two untagged instances get
                ' STLCONNECT_5 and STLCONNECT_6. In Visual Basic this comparison also matches a
                ' TAG that is Nothing.
                For Each sl In NH
                    If sl.TAG = "" Then sl.TAG = GetNextTag()
                Next
                reader.Close()
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function
        ''' <summary>
        ''' Numbers the items from 1 in list order and passes that number as each item's ID
        ''' attribute.
        ''' </summary>
        Public Shared Sub WriteList(ByRef C As List(Of SteelConnectionInstance), ByRef w As XmlWriter, ByRef GENNAME As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "ALL")
            Dim i As Integer
            For Each item In C
                i += 1
                item.WriteToXML(w, i)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Empties C first, then builds one instance per SteelConnectionInstance child through the
        ''' parameterless constructor and its ReadXML; children with other names are skipped.
        ''' </summary>
        Public Shared Sub ReadList(ByRef C As List(Of SteelConnectionInstance), ByRef wl As XmlNodeList)
            C.Clear()

            For Each subnode As System.Xml.XmlNode In wl
                Select Case subnode.LocalName
                    Case "SteelConnectionInstance"
                        Dim newitem As New SteelConnectionInstance
                        newitem.ReadXML(subnode.ChildNodes)
                        C.Add(newitem)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' TAG is not among the elements written here, and readXMLString gives a new tag to any
        ''' instance whose TAG is empty after loading.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("SteelConnectionInstance")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("NAME", Me.NAME)
            w.WriteElementString("SECTION_TAG", Me.SECTION_TAG)
            ' Numeric and Boolean values here are converted implicitly to the string that
            ' WriteElementString takes.
            w.WriteElementString("WeldDesignation", Me.WeldDesignation)
            w.WriteElementString("STRUT_TAG", Me.STRUT_TAG)
            w.WriteElementString("STRUT_TAG_TYPE", Me.STRUT_TAG_TYPE)
            w.WriteElementString("WALER_TAG", Me.WALER_TAG)
            w.WriteElementString("Z", Me.Z)
            w.WriteElementString("WebsAreNormal", Me.WebsAreNormal)
            w.WriteElementString("StiffenerWeld", Me.StiffenerWeld)
            w.WriteElementString("BaseWeld", Me.BaseWeld)

            w.WriteElementString("BasePlateWeld", Me.BasePlateWeld)


            w.WriteElementString("Stub_L", Me.Stub_L)
            w.WriteElementString("Stub_C", Me.Stub_C)
            w.WriteElementString("AngHOR", Me.AngHOR)
            w.WriteElementString("AngVER", Me.AngVER)


            w.WriteElementString("ConnectorWeld", Me.ConnectorWeld)
            Weld.WriteList(w, Me.BasePlateWelds, "BasePlateWelds", "ALL")
            Weld.WriteList(w, Me.StrutWelds, "StrutWelds", "ALL")
            Weld.WriteList(w, Me.ConnectorWelds, "ConnectorWelds", "ALL")
            SteelStiffener.WriteList(w, Me.Stiffeners, "Stiffeners", "ALL")
            w.WriteElementString("ConnectionBeamType", Me.ConnectionBeamType)
            ' The connector beam is written through the module helper whatever ConnectionBeamType
            ' is, including None.
            WriteSteelBeamToXML(Me.ConnectorBeam, w, "ConnectorBeam", "SteelBeamSection")
            w.WriteElementString("CoverPlateTag", CoverPlateTag)
            w.WriteElementString("ConsiderMoment", Me.ConsiderMoment)
            w.WriteEndElement()
        End Sub
    End Class
End Module
