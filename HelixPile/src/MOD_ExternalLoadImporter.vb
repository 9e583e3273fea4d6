' Imports joint reactions from structural analysis models or tab-separated result files and turns
' them into loads on the project's pile and pile-cap design sections. Each source reader builds
' per-joint records with one StagePointLoad per load case row. A merge step then matches those
' records by JointName into the importer's Items, and joints already present keep their TAG.
' ImportLoads dispatches on TYPE, can show the importer form, and then calls
' ImportLoadsToDesignSections, which creates or reuses design sections and hands each joint to
' ImportExternalLoadConnectionToDesignSections. The TAG stored on every transferred load links it
' back to its joint, so importing again overwrites those loads instead of adding copies, and
' importer settings and joints round-trip through XML.
Imports System.Runtime.InteropServices
Imports RobotOM
Imports ETABSv1

Module MOD_ExternalLoadImporter
    ''' <summary>
    ''' One import source: the kind of reader to use, the file it reads, and the joints collected so
    ''' far. The same importer can be run again, and joints whose names match keep their identity
    ''' across runs.
    ''' </summary>
    Public Class ExternalLoadImporter
        ''' <summary>
        ''' Selects the reader in ImportLoads; a value outside the six TYPE_ constants makes
        ''' ImportLoads read nothing while still going on to the form and transfer steps.
        ''' </summary>
        Public TYPE As Integer
        Public NAME As String = "Load importer"
        Public Const TYPE_FILE As Integer = 0
        Public Const TYPE_SAP2000 As Integer = 1
        Public Const TYPE_SAP2000_TABFILE As Integer = 2
        Public Const TYPE_ETABS As Integer = 3
        Public Const TYPE_ETABS_TABFILE As Integer = 4
        Public Const TYPE_ROBOT_API As Integer = 5


        ''' <summary>
        ''' ImportLoadsToDesignSections sets this back to False once the single footing exists, so
        ''' it only affects the first transfer after it is switched on.
        ''' </summary>
        Public ImportToSingleMat As Boolean = False 'in this case all joint loads are superimposed in a single load node whose location is the minX and minY and has a MAT footing
        Public FileName As String
        ''' <summary>
        ''' Joints found by earlier imports. New results are matched to these by JointName, and
        ''' ReturnIndexFromJointName returns the first match, so each name is expected to appear
        ''' once.
        ''' </summary>
        Public Items As New List(Of ExternalLoadConnection)
        ''' <summary>
        ''' Items are copied with CloneList, which keeps every TAG, so loads already placed in
        ''' design sections still match the cloned joints.
        ''' </summary>
        Public Function Clone() As ExternalLoadImporter
            Dim MYCLONE As New ExternalLoadImporter
            MYCLONE.TYPE = TYPE
            MYCLONE.FileName = FileName
            MYCLONE.NAME = NAME
            MYCLONE.Items = ExternalLoadConnection.CloneList(Items)
            MYCLONE.ImportToSingleMat = ImportToSingleMat
            Return MYCLONE
        End Function
        ''' <summary>
        ''' Each importer is written with its list position (0, 1, 2, ...) as ID. L is passed ByRef,
        ''' so a Nothing list in the caller is replaced by an empty list, and an empty wrapper
        ''' element is still written.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef ID As String, ByRef L As List(Of ExternalLoadImporter), Optional GENNAME As String = "ExternalLoadImporterList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim i As Integer = -1
            If L Is Nothing Then L = New List(Of ExternalLoadImporter)
            For Each X In L
                i = i + 1
                X.WriteToXML(w, i, "ExternalLoadImporter")
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' L is always replaced by a new list, so anything it held before is dropped; child
        ''' elements not named ExternalLoadImporter are ignored.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of ExternalLoadImporter))
            L = New List(Of ExternalLoadImporter)
            For Each nn As Xml.XmlNode In wn
                Select Case nn.LocalName
                    Case "ExternalLoadImporter"
                        Dim x As New ExternalLoadImporter
                        x.ReadFromXML(nn.ChildNodes)
                        L.Add(x)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' TYPE and ImportToSingleMat are converted to text implicitly, and ReadFromXML converts
        ''' them back, so the element names written here must match the ones in its Select Case.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional GENNAME As String = "ExternalLoadImporter")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("TYPE", TYPE)
            w.WriteElementString("NAME", NAME)
            w.WriteElementString("FileName", FileName)
            w.WriteElementString("ImportToSingleMat", ImportToSingleMat)
            ExternalLoadConnection.WriteXMLlist(w, "List", Items, "Items")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Elements missing from the XML leave the field at its current value. InnerText is
        ''' converted implicitly to Integer or Boolean, and that conversion throws on text that is
        ''' not a valid value.
        ''' </summary>
        Public Sub ReadFromXML(ByRef wn As Xml.XmlNodeList)
            For Each n As Xml.XmlNode In wn
                Select Case n.LocalName
                    Case "TYPE" : TYPE = n.InnerText
                    Case "NAME" : NAME = n.InnerText
                    Case "FileName" : FileName = n.InnerText
                    ' Items is replaced, not appended to, because ReadXMLlist always creates a new
                    ' list.
                    Case "Items" : ExternalLoadConnection.ReadXMLlist(n.ChildNodes, Items)
                    Case "ImportToSingleMat" : ImportToSingleMat = n.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Takes the smallest X and the smallest Y over all joints independently, so the result
        ''' need not be a joint: points (3,5), (1,8) and (4,2) give (1,2). Returns Nothing for a
        ''' null or empty list, and Z is not set.
        ''' </summary>
        Public Function ReturnMinXY() As Node3D
            If Items Is Nothing Then Return Nothing
            If Items.Count = 0 Then Return Nothing
            Dim n As Node3D = New Node3D
            n.X = Items(0).PT.X   'get minx,miny
            n.Y = Items(0).PT.Y
            If Items.Count > 0 Then
                For i As Integer = 1 To Items.Count - 1
                    n.X = Math.Min(n.X, Items(i).PT.X)
                    n.Y = Math.Min(n.Y, Items(i).PT.Y)
                Next
            End If
            Return n
        End Function
        ''' <summary>
        ''' Mirror of ReturnMinXY using Math.Max: the same three points give (4,8).
        ''' ImportLoadsToDesignSections uses both results to size and centre a single footing.
        ''' </summary>
        Public Function ReturnMaxXY() As Node3D
            If Items Is Nothing Then Return Nothing
            If Items.Count = 0 Then Return Nothing
            Dim n As Node3D = New Node3D
            n.X = Items(0).PT.X
            n.Y = Items(0).PT.Y
            If Items.Count > 0 Then
                For i As Integer = 1 To Items.Count - 1
                    n.X = Math.Max(n.X, Items(i).PT.X)
                    n.Y = Math.Max(n.Y, Items(i).PT.Y)
                Next
            End If
            Return n
        End Function
    End Class
    ''' <summary>
    ''' One imported joint: its name, position and reaction load per load case, plus where that load
    ''' is sent. DaldaDexTYPE chooses the pile (0) or the pile cap (1) in
    ''' ImportExternalLoadConnectionToDesignSections, DSindex chooses the design section, and
    ''' ItemIndex chooses the pile or footing inside it.
    ''' </summary>
    Public Class ExternalLoadConnection
        ''' <summary>
        ''' Identity that links the joint to the loads placed in design sections through
        ''' BasicLoad.ExternalLoadConnectionTag; GetNextTag builds it as "ELC_" followed by the
        ''' counter.
        ''' </summary>
        Public TAG As String
        Public JointName As String 'used to encode in the XML npoint3d.name the spatial coordinates
        Public PT As New Node3D
        Public DaldaDexTYPE As Integer = 0 'if this is greater then 0 then a deep fundation is connected there
        ''' <summary>
        ''' A value of -1 makes ImportLoadsToDesignSections create or reuse a section for this joint
        ''' and then store that section's index here.
        ''' </summary>
        Public DSindex As Integer = -1 'this is the reference index to the design section 
        Public ItemIndex As Integer = 0  'this is the index to an item (for footing is the footing index to which this load should apply generally will.. if -1 in case of ImportToSingleMat then joint is ignored is used
        ''' <summary>
        ''' VAL holds one StagePointLoad per load case row. VAL.Count - 1 is compared with the
        ''' section's stage count to decide how many stages to append.
        ''' </summary>
        Public MyLoad As New BasicLoad
        ''' <summary>
        ''' ImportLoadsToDesignSections sets DX and DY to minus the centre of the joints' bounding
        ''' box. ImportExternalLoadConnectionToDesignSections adds them to the load position when it
        ''' builds a new load group.
        ''' </summary>
        Public DX As Double = 0 'this is an offset used if ImportToSingleMat
        Public DY As Double = 0 'this is an offset used if ImportToSingleMat
        ''' <summary>
        ''' Shared by every instance, so the first tag handed out is ELC_0 and each call moves on by
        ''' one. Tags restored by ReadFromXML are assigned directly and leave the counter unchanged.
        ''' </summary>
        Public Shared CounterNextItem As Integer = -1
        ''' <summary>
        ''' The readers create joints with SetTag False and call GetNextTag only for joints that
        ''' turn out to be new, so merged joints use no counter values.
        ''' </summary>
        Public Sub New(Optional SetTag As Boolean = False)
            If SetTag Then GetNextTag()
        End Sub
        Public Sub GetNextTag()
            CounterNextItem = CounterNextItem + 1
            TAG = "ELC_" & CounterNextItem
        End Sub
        ''' <summary>
        ''' Each copy keeps its TAG, so the copies still match loads already tagged in design
        ''' sections; a Nothing list gives Nothing.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of ExternalLoadConnection)) As List(Of ExternalLoadConnection)
            If L Is Nothing Then Return Nothing
            Dim LL As New List(Of ExternalLoadConnection)
            For Each u In L
                LL.Add(u.Clone(True))
            Next
            Return LL
        End Function
        ''' <summary>
        ''' With CopyTag False the clone gets a fresh tag. It then counts as a different joint, so
        ''' its loads are added beside the original's rather than overwriting them.
        ''' </summary>
        Public Function Clone(ByVal CopyTag As Boolean) As ExternalLoadConnection
            Dim MYCLONE As New ExternalLoadConnection(False)
            If CopyTag Then MYCLONE.TAG = Me.TAG Else MYCLONE.GetNextTag()
            MYCLONE.JointName = Me.JointName
            MYCLONE.PT = Me.PT.Clone
            MYCLONE.DaldaDexTYPE = Me.DaldaDexTYPE
            MYCLONE.DSindex = Me.DSindex
            MYCLONE.ItemIndex = Me.ItemIndex
            MYCLONE.MyLoad = Me.MyLoad.Clone
            MYCLONE.DX = Me.DX
            MYCLONE.DY = Me.DY
            Return MYCLONE
        End Function
        ''' <summary>
        ''' Overwrites the target's name, position, type, indexes and load with copies of this
        ''' object's values. The target keeps its own TAG unless CopyTag is True, and its DX and DY
        ''' are not touched. The merge routines pass False, so a re-imported joint keeps its
        ''' identity while DSindex and ItemIndex take the new joint's values (-1 and 0 for a freshly
        ''' read one).
        ''' </summary>
        Public Sub CopyTo(ByVal CopyTag As Boolean, ByRef v As ExternalLoadConnection)
            If CopyTag Then v.TAG = TAG
            v.JointName = JointName
            v.PT = Me.PT.Clone
            v.DaldaDexTYPE = Me.DaldaDexTYPE
            v.DSindex = Me.DSindex
            v.ItemIndex = Me.ItemIndex
            v.MyLoad = Me.MyLoad.Clone
        End Sub
        ''' <summary>
        ''' Same layout as the importer list: the position is the ID, and a Nothing list passed
        ''' ByRef becomes an empty one.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef ID As String, ByRef L As List(Of ExternalLoadConnection), Optional GENNAME As String = "ExternalLoadConnectionList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim i As Integer = -1
            If L Is Nothing Then L = New List(Of ExternalLoadConnection)
            For Each X In L
                i = i + 1
                X.WriteToXML(w, i, "ExternalLoadConnection")
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Joints are created with SetTag False so that the TAG comes only from the XML and the
        ''' shared counter is not moved.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of ExternalLoadConnection))
            L = New List(Of ExternalLoadConnection)
            For Each nn As Xml.XmlNode In wn
                Select Case nn.LocalName
                    Case "ExternalLoadConnection"
                        Dim x As New ExternalLoadConnection(False)
                        x.ReadFromXML(nn.ChildNodes)
                        L.Add(x)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' PT and MyLoad are skipped when Nothing. On reading, a missing element leaves the
        ''' instance created by the field initialiser.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional GENNAME As String = "ExternalLoadConnection")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("JointName", JointName)
            If PT IsNot Nothing Then PT.WriteXML(w, "PT", "Node3D")
            w.WriteElementString("DaldaDexTYPE", DaldaDexTYPE)
            w.WriteElementString("DSindex", DSindex)
            w.WriteElementString("ItemIndex", ItemIndex)
            w.WriteElementString("DX", DX)
            w.WriteElementString("DY", DY)
            If MyLoad IsNot Nothing Then MyLoad.WriteToXML(w, "MyLoad")
            w.WriteEndElement()
        End Sub
        Public Sub ReadFromXML(ByRef wn As Xml.XmlNodeList)
            For Each n As Xml.XmlNode In wn
                Select Case n.LocalName
                    Case "TAG" : TAG = n.InnerText
                    Case "JointName" : JointName = n.InnerText
                    Case "PT" : PT.ReadFromXML(n)
                    Case "DaldaDexTYPE" : DaldaDexTYPE = n.InnerText
                    Case "DSindex" : DSindex = n.InnerText
                    Case "ItemIndex" : ItemIndex = n.InnerText
                    Case "DX" : DX = n.InnerText
                    Case "DY" : DY = n.InnerText
                    ' The load is read from a child element named BasicLoad.
                    Case "BasicLoad" : MyLoad.ReadFromXML(n)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Linear search that returns the index of the first joint whose name equals NAME_TO_MATCH.
        ''' It returns -1 for a null or empty list or when nothing matches.
        ''' </summary>
        Public Shared Function ReturnIndexFromJointName(ByRef L As List(Of ExternalLoadConnection), ByRef NAME_TO_MATCH As String) As Integer
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1
            For i As Integer = 0 To L.Count - 1
                If L(i).JointName = NAME_TO_MATCH Then Return i
            Next
            Return -1
        End Function
    End Class
    ''' <summary>
    ''' Shared routines only: one reader per source, the merge into an importer's Items, and the
    ''' transfer of joint loads into design sections.
    ''' </summary>
    Public Class ExternalConnectionLoadGenerator
        ''' <summary>
        ''' Returns False when the source file does not exist or the user leaves the form with
        ''' GetVals False, and True otherwise, even if the reader found nothing. The reader fills
        ''' o.Items first so the form can show the joints. Loads reach the design sections only when
        ''' OptImportToDesignSections is set or the user answers Yes.
        ''' </summary>
        Public Shared Function ImportLoads(ByRef P3 As Project3D_Deep, ByRef o As ExternalLoadImporter, OptAskFooting As Boolean, OptLaunchForm As Boolean, OptImportToDesignSections As Boolean) As Boolean
            If Not My.Computer.FileSystem.FileExists(o.FileName) Then Return False
            Dim ICHECK As Boolean = True
            Select Case o.TYPE
                Case ExternalLoadImporter.TYPE_FILE
                    ImportFrom_TABFILE(o.FileName, o)
                Case ExternalLoadImporter.TYPE_SAP2000
                    ImportFromSAP2000(P3, o.FileName, o)
                Case ExternalLoadImporter.TYPE_SAP2000_TABFILE
                    ImportFromSAP2000_TABFILE(o.FileName, o)
                Case ExternalLoadImporter.TYPE_ETABS
                    ImportFromETABS(P3, o.FileName, o)
                Case ExternalLoadImporter.TYPE_ETABS_TABFILE
                    ImportFromETABS_TABFILE(o.FileName, o)
                Case ExternalLoadImporter.TYPE_ROBOT_API
                    ImportFromRobot(P3, o.FileName, o)
            End Select
            If OptLaunchForm Then
                Dim frm = New FRM_ExternalLoadImporter(o)
                ' Cancelling here returns before any design section is changed, but o.Items
                ' already holds the freshly read joints.
                If frm.GetVals = False Then Return False
                ICHECK = True
                If OptImportToDesignSections = False Then
                    If MsgBox("Would you like to import the loads now and generate any new design sections (if specified)?", MsgBoxStyle.YesNo, MyProgName & ": Import loads to design sections?") = MsgBoxResult.Yes Then
                        OptImportToDesignSections = True
                    End If
                End If
            End If
            ' OptAskFooting is passed through and decides which pile cap wizard path runs for pile
            ' cap joints.
            If OptImportToDesignSections Then ImportLoadsToDesignSections(P3, o, OptAskFooting)
            Return ICHECK
        End Function
        ''' <summary>
        ''' For each joint, a design section is created when DSindex is -1, or the stored one is
        ''' reused. The joint's load then goes to the pile (DaldaDexTYPE 0) or the pile cap (1). In
        ''' single-mat mode, the first joint's section receives every joint.
        ''' </summary>
        Public Shared Sub ImportLoadsToDesignSections(ByRef P3 As Project3D_Deep, ByRef o As ExternalLoadImporter, ByVal OptAskFooting As Boolean)
            ' index is the position of the current joint in o.Items. Position 0 is the only one
            ' that may reuse design section 0, and in single-mat mode it is the one that builds
            ' the shared section.
            Dim index As Integer = -1
            Dim minXY As Node3D = Nothing
            Dim MaxXY As Node3D = Nothing
            Dim DIFF As New Node3D
            Dim FND_LX As Double
            Dim FND_LY As Double
            ' In single-mat mode the footing covers the joints' bounding box grown by EXT_FACTOR
            ' on every side, and DIFF holds the centre of the ungrown box. Points (3,5), (1,8) and
            ' (4,2) give a box from (1,2) to (4,8) and DIFF = (2.5,5). The grown box runs from
            ' (-1,0) to (6,10), so FND_LX = 7 and FND_LY = 10. With no joints minXY is Nothing and
            ' both lengths stay 0.
            If o.ImportToSingleMat Then
                minXY = o.ReturnMinXY
                MaxXY = o.ReturnMaxXY
                If minXY IsNot Nothing Then
                    Dim EXT_FACTOR As Double = 2 'this is the extension in m for the footing
                    DIFF.X = 0.5 * (MaxXY.X + minXY.X)
                    DIFF.Y = 0.5 * (MaxXY.Y + minXY.Y)
                    minXY.X = minXY.X - EXT_FACTOR
                    minXY.Y = minXY.Y - EXT_FACTOR
                    MaxXY.X = MaxXY.X + EXT_FACTOR
                    MaxXY.Y = MaxXY.Y + EXT_FACTOR
                    FND_LX = MaxXY.X - minXY.X
                    FND_LY = MaxXY.Y - minXY.Y
                End If
            End If
            For Each v In o.Items
                index = index + 1
                Dim id As Integer = -1
                ' For the first joint in single-mat mode, DSindex is reset to -1 when design
                ' section 0 is in analysis mode 0. This makes the creation branch below run for
                ' the shared section instead of reusing a stored index.
                If index = 0 Then
                    If o.ImportToSingleMat Then
                        If P3.DesignSections(0).DaldaDexanalysisMode = 0 Then
                            v.DSindex = -1
                        End If
                    End If
                End If
                If v.DSindex = -1 Then
                    ' Section 0 is reused only when the array holds exactly one section,
                    ' ModMain.nDesignSection is 0 and this is the first joint. In every other case
                    ' ADD_DesignSection appends a section, and the code reads the last index as
                    ' the new one. Only pile joints rename the section after the joint.
                    If P3.DesignSections.GetUpperBound(0) = 0 And ModMain.nDesignSection = 0 And index = 0 Then
                        'this is the first design section which is basic as it is
                        If v.DaldaDexTYPE = 0 Then
                            P3.DesignSections(0).Name = "Joint " & v.JointName
                        End If
                    Else
                        Dim ADDNEW As Integer = P3.DesignSections.GetUpperBound(0)
                        ADD_DesignSection(P3.DesignSections, ADDNEW, True)
                        If v.DaldaDexTYPE = 0 Then
                            P3.DesignSections(P3.DesignSections.GetUpperBound(0)).Name = "Joint " & v.JointName
                        End If
                    End If
                    ' id is the section just reused or appended. It is written back to the joint
                    ' so the next import goes straight to the transfer.
                    id = P3.DesignSections.GetUpperBound(0)
                    v.DSindex = id
                    Dim DSM As DesignSection = P3.DesignSections(id)
                    ' Every stage of the section gets -1 for both moment directions.
                    For Each SG In DSM.Stages
                        SG.HelicalSettings.LateralAssume.MomentDirectionXX = -1
                        SG.HelicalSettings.LateralAssume.MomentDirectionYY = -1
                    Next
                    ' In single-mat mode every joint is bound to this one section, so later joints
                    ' skip the creation branch and only receive loads. Each joint's DX and DY
                    ' become minus the box centre, (-2.5,-5) in the example above, which shifts
                    ' load positions so the box centre becomes the origin.
                    If o.ImportToSingleMat Then
                        For Each vvv In o.Items
                            vvv.DSindex = id
                        Next
                        If minXY IsNot Nothing Then

                            For Each vv In o.Items
                                vv.DX = -DIFF.X
                                vv.DY = -DIFF.Y
                            Next
                        End If
                    End If
                    Select Case v.DaldaDexTYPE
                        ' A pile joint puts the section in mode 0 and empties the first pile's
                        ' load list before the load is added below.
                        Case 0
                            DSM.DaldaDexanalysisMode = 0
                            DSM.PileSupports(0).MyLoads.MyLoads.Clear()
                        ' A pile cap joint puts the section in mode 1. In single-mat mode, when
                        ' the section has no footing, the wizard gets the box size and centre (7
                        ' by 10 at (2.5,5) in the example). If it returns values, every joint
                        ' targets footing 0 and single-mat mode is switched off on the importer.
                        Case 1
                            DSM.DaldaDexanalysisMode = 1
                            If OptAskFooting Then
                                If o.ImportToSingleMat = False Then
                                    Dim frm = New FRM_PileCapWiz(DSM, True, 0)
                                Else
                                    If DSM.Footings.Count = 0 Then
                                        Dim frm = New FRM_PileCapWiz(DSM, True, 0, FND_LX, FND_LY, DIFF.X, DIFF.Y)
                                        If frm.GetVals Then
                                            'in this case I have created a single footing defined over the indicated area shifted from the origin sl these coordinates is moved in DIFF
                                            If minXY IsNot Nothing Then
                                                For Each vv In o.Items
                                                    vv.ItemIndex = 0
                                                Next
                                            End If
                                            ' Later joints in this loop already carry DSindex and
                                            ' skip this branch. The cleared flag matters for later
                                            ' runs of this importer.
                                            o.ImportToSingleMat = False
                                        End If
                                    End If
                                End If
                            Else
                                ' Same footing handling used when OptAskFooting is False. In
                                ' separate-joint mode the wizard is only constructed when no
                                ' footing exists yet, and its result is not read.
                                If o.ImportToSingleMat = False Then
                                    If DSM.Footings.Count = 0 Then
                                        Dim frm = New FRM_PileCapWiz(DSM, True, 0)
                                    End If
                                Else
                                    If DSM.Footings.Count = 0 Then
                                        Dim frm = New FRM_PileCapWiz(DSM, True, 0, FND_LX, FND_LY, DIFF.X, DIFF.Y)
                                        If frm.GetVals Then
                                            If minXY IsNot Nothing Then
                                                For Each vv In o.Items
                                                    vv.ItemIndex = 0
                                                Next
                                            End If
                                            o.ImportToSingleMat = False
                                        End If
                                    End If
                                End If
                            End If
                            ' If the section still has no footing after the steps above, a default
                            ' footing named "Pile cap" is built here.
                            Dim bcheck As Boolean = False
                            If DSM.Footings Is Nothing Then bcheck = True Else If DSM.Footings.Count = 0 Then bcheck = True
                            If bcheck Then
                                Dim bb As New Footing(True)
                                bb.Name = "Pile cap"
                                ' The load's highest stage index is VAL.Count - 1, and missing
                                ' stages are appended so every load case has a stage. A load with
                                ' 4 entries against a section reporting 1 adds stages 2 and 3, and
                                ' MY_NUM_STAGES ends as 3.
                                Dim MY_NUM_STAGES As Integer = v.MyLoad.VAL.Count - 1
                                Dim MY_NUM_STAGES_1 As Integer = DSM.GetNumberOfStages
                                If MY_NUM_STAGES > MY_NUM_STAGES_1 Then
                                    For i As Integer = MY_NUM_STAGES_1 + 1 To MY_NUM_STAGES
                                        DSM.AddStage(DSM.Stages, i)
                                    Next
                                End If
                                MY_NUM_STAGES = Math.Max(MY_NUM_STAGES, MY_NUM_STAGES_1)
                                Dim XXX As New Node3D
                                XXX = v.PT.Clone
                                ' In single-mat mode the footing sits at the box centre instead of
                                ' at the first joint's point.
                                If o.ImportToSingleMat AndAlso minXY IsNot Nothing Then XXX = DIFF.Clone
                                bb.SetDefault(XXX.X, XXX.Z, 0, 0, DSM.Staging(0), DSM.ProjectInfo.UnitSystem, MY_NUM_STAGES)
                                ' Bx and By come from the grown box only in single-mat mode with
                                ' joints. Otherwise both lengths are 0 and the size set by
                                ' SetDefault is kept.
                                If FND_LX > 0 And FND_LY > 0 Then
                                    bb.Bx = FND_LX
                                    bb.By = FND_LY
                                End If
                                bb.LoadingMode = 1
                                ' Footings is replaced by a list holding only this footing, which
                                ' makes it index 0 for every joint.
                                DSM.Footings = New List(Of Footing)
                                DSM.Footings.Add(bb)
                                ' As after the wizard, every joint is pointed at footing 0 and the
                                ' single-mat flag is cleared.
                                If o.ImportToSingleMat Then
                                    If minXY IsNot Nothing Then
                                        For Each vv In o.Items
                                            vv.ItemIndex = 0
                                        Next
                                    End If
                                    o.ImportToSingleMat = False
                                End If
                            Else
                                ' An existing footing is kept as it is. Only missing stages are
                                ' added, and Exit Select leaves early when the section already has
                                ' enough.
                                Dim MY_NUM_STAGES As Integer = v.MyLoad.VAL.Count - 1
                                Dim MY_NUM_STAGES_1 As Integer = DSM.GetNumberOfStages
                                If MY_NUM_STAGES <= MY_NUM_STAGES_1 Then Exit Select
                                For i As Integer = MY_NUM_STAGES_1 + 1 To MY_NUM_STAGES
                                    DSM.AddStage(DSM.Stages, i)
                                Next
                            End If
                    End Select
                Else
                    ' A joint that already has a section index goes straight to the load transfer,
                    ' and that section's setup is left unchanged.
                    id = v.DSindex
                End If
                ' A stored negative index other than -1 skips the transfer for that joint.
                If id >= 0 Then
                    v.DSindex = id
                    ImportExternalLoadConnectionToDesignSections(P3.DesignSections(id), v)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Copies one joint's load onto the pile or footing at o.ItemIndex in the section, then
        ''' recalculates the section. Existing loads are found by the joint's TAG, so a repeated
        ''' import updates them in place and adds a load only when none carries the tag. As a side
        ''' effect the tag is set on o.MyLoad, a blank load name becomes the joint name, and stages
        ''' may be appended.
        ''' </summary>
        Public Shared Sub ImportExternalLoadConnectionToDesignSections(ByRef DS As DesignSection, ByRef o As ExternalLoadConnection)
            Select Case o.DaldaDexTYPE
                Case 0
                    ' ItemIndex has to be a valid index into PileSupports.
                    Dim MPD As Pile = DS.PileSupports(o.ItemIndex)
                    ' IDXS lists the positions of loads on this pile that already carry the
                    ' joint's TAG.
                    Dim IDXS As List(Of Integer) = BasicLoad.ReturnListMatchingExternalConnectionTagIndex(o.TAG, MPD.MyLoads.MyLoads)
                    If o.MyLoad.Name = "" Then o.MyLoad.Name = o.JointName
                    Dim N1 As Integer = DS.GetNumberOfStages()
                    Dim N2 As Integer = o.MyLoad.VAL.Count - 1
                    ' Stages are appended until the section's highest stage index reaches the
                    ' load's: a section at 1 with 4 load entries gains stages 2 and 3.
                    If N1 < N2 Then
                        For ii As Integer = N1 + 1 To N2
                            DS.AddStage(DS.Stages, ii)
                        Next
                    End If
                    ' The tag is set on the joint's load before that load is cloned onto the pile
                    ' or copied over each matching entry. Storing a clone keeps later edits to the
                    ' joint separate from the pile's load list.
                    If IDXS.Count = 0 Then
                        o.MyLoad.ExternalLoadConnectionTag = o.TAG
                        MPD.MyLoads.MyLoads.Add(o.MyLoad.Clone)
                    Else
                        For Each pos In IDXS
                            o.MyLoad.ExternalLoadConnectionTag = o.TAG
                            o.MyLoad.CopyTo(MPD.MyLoads.MyLoads(pos))
                        Next
                    End If
                    ' Stage names come from the load's output case, with the step type added after
                    ' a dash when it is present. OutputCase "DLL-Short" with StepType "Step By
                    ' Step" names the stage "DLL-Short-Step By Step". Stages past the load's
                    ' entries, or entries with an empty case, keep their names.
                    N2 = DS.GetNumberOfStages() 'this is the number of stages it can have as max
                    For i As Integer = 0 To N2
                        If i <= o.MyLoad.VAL.Count - 1 Then
                            If o.MyLoad.VAL(i).OutputCase <> "" Then
                                DS.Stages(i).Name = o.MyLoad.VAL(i).OutputCase
                                If o.MyLoad.VAL(i).StepType <> "" Then
                                    DS.Stages(i).Name = o.MyLoad.VAL(i).OutputCase & "-" & o.MyLoad.VAL(i).StepType
                                End If
                            End If
                        End If
                    Next
                ' The wizard is constructed when the section has no footing. The analysis mode is
                ' raised to at least 1, and a higher value is never lowered.
                Case 1
                    If DS.Footings.Count = 0 Then
                        Dim F As New FRM_PileCapWiz(DS, True, 0)
                    End If
                    DS.DaldaDexanalysisMode = Math.Max(DS.DaldaDexanalysisMode, 1)
                    ' ItemIndex has to be a valid footing index; that footing's loading mode is
                    ' set to 1 before loads are placed on it.
                    Dim b As Footing = DS.Footings(o.ItemIndex)
                    b.LoadingMode = 1
                    Dim FLAG As Boolean = False
                    o.MyLoad.ExternalLoadConnectionTag = o.TAG
                    ' Every load group on the footing is searched. Each load carrying the joint's
                    ' TAG is overwritten, and FLAG records that at least one was found.
                    For ib = 0 To b.MyLoads.Count - 1
                        Dim IDXS As List(Of Integer) = BasicLoad.ReturnListMatchingExternalConnectionTagIndex(o.TAG, b.MyLoads(ib).MyLoads)
                        If o.MyLoad.Name = "" Then o.MyLoad.Name = o.JointName
                        If IDXS.Count = 0 Then
                        Else
                            For Each pos2 In IDXS
                                FLAG = True
                                o.MyLoad.CopyTo(b.MyLoads(ib).MyLoads(pos2))
                            Next
                        End If
                    Next
                    ' With no tagged load on any group, stages are extended and a new group
                    ' "Imported <joint name>" holding a clone of the load is appended.
                    If Not FLAG Then
                        Dim N1 As Integer = DS.GetNumberOfStages()
                        Dim N2 As Integer = o.MyLoad.VAL.Count - 1
                        If N1 < N2 Then
                            For ii As Integer = N1 + 1 To N2
                                DS.AddStage(DS.Stages, ii)
                            Next
                        End If
                        Dim grp As New LoadGroup
                        grp.Name = "Imported " & o.JointName
                        grp.MyLoads = New List(Of BasicLoad)
                        grp.MyLoads.Add(o.MyLoad.Clone)
                        ' The group is placed at the load's x and y plus the joint's offset; with
                        ' a single load the loop sets the position once. In single-mat mode a load
                        ' at x = 4 with DX = -2.5 lands at 1.5.
                        For Each xy In grp.MyLoads
                            grp.X = xy.x + o.DX
                            grp.Y = xy.y + o.DY
                        Next
                        b.MyLoads.Add(grp)
                    End If
            End Select
            ' Runs after every joint so the section totals reflect the new or updated load.
            DS.CalculateLoadsAllStages()
        End Sub
        ''' <summary>
        ''' Turns SAP2000 API results into joints: one StagePointLoad per load case that has a
        ''' non-zero reaction, with CaseType "-" and no step type. A joint with the same name in
        ''' o.Items is overwritten through CopyTo and keeps its TAG, while a new one gets a fresh
        ''' tag. If the reader returns Nothing, nothing changes.
        ''' </summary>
        Public Shared Sub ImportFromSAP2000(ByRef P3 As Project3D_Deep, ByRef fname As String, ByRef o As ExternalLoadImporter)
            Dim RES As List(Of JointReactionDataSAP) = SAPGetBaseReactionsNew(fname)
            If RES Is Nothing Then Exit Sub
            For Each v In RES
                Dim MY_JOINT As New ExternalLoadConnection(False)
                MY_JOINT.JointName = v.Name
                MY_JOINT.PT.X = v.X
                MY_JOINT.PT.Y = v.Y
                MY_JOINT.PT.Z = v.Z
                MY_JOINT.PT.Name = v.Name
                MY_JOINT.MyLoad.IsSameAllStages = False
                For Each vv In v.RES
                    Dim vvv As New StagePointLoad
                    vvv.IsActive = vv.IsActive
                    vvv.FX = vv.FX
                    vvv.FY = vv.FY
                    vvv.FZ = vv.FZ
                    vvv.Mxx = vv.MX
                    vvv.Myy = vv.MY
                    vvv.Mzz = vv.MZ
                    vvv.OutputCase = vv.LoadCase
                    vvv.CaseType = "-"
                    MY_JOINT.MyLoad.VAL.Add(vvv)
                Next
                Dim INDEX As Integer = ExternalLoadConnection.ReturnIndexFromJointName(o.Items, v.Name)
                If INDEX >= 0 Then
                    MY_JOINT.CopyTo(False, o.Items(INDEX))
                Else
                    MY_JOINT.GetNextTag()
                    o.Items.Add(MY_JOINT)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Default executable paths. ReadEXElocation replaces the SAP2000 and ETABS paths with ones
        ''' saved in the temporary folder, or with an empty string when a saved path does not exist.
        ''' Each API reader returns Nothing when its path is not an existing file.
        ''' </summary>
        Public Shared SAP2000_EXE_LOCATION As String = "C:\Program Files\Computers and Structures\SAP2000 26\SAP2000.exe"
        Public Shared ETABS_EXE_LOCATION As String = "C:\Program Files\Computers and Structures\ETABS 22\ETABS.exe"
        Public Shared ROBOT_EXE_LOCATION As String = "C:\Program Files\Autodesk\Robot Structural Analysis Professional 2026\Exe\robot.exe"
        ''' <summary>
        ''' Saves only the SAP2000 path, using file number 139, and returns True on success or False
        ''' on any I/O error. The leading FileClose frees that number in case it was left open.
        ''' </summary>
        Public Shared Function WriteExeLocation()
            Try
                Dim fpath As String = ModMain.FullTemporaryFilesDirectory & "SapLocation.TXT" 'a temporary text file to write the results
                Dim nfile As Integer = 139
                Try : FileClose(nfile) : Catch ex As Exception : End Try
                FileOpen(nfile, fpath, OpenMode.Output)
                WriteLine(nfile, SAP2000_EXE_LOCATION)
                FileClose(nfile)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads the first line of each saved file. A file that does not exist leaves the current
        ''' path unchanged, while a saved path that no longer exists clears it.
        ''' </summary>
        Public Shared Sub ReadEXElocation()
            Dim fpath As String = ModMain.FullTemporaryFilesDirectory & "SapLocation.TXT" 'a temporary text file to write the results
            If My.Computer.FileSystem.FileExists(fpath) Then
                Dim nfile As Integer = 139
                Try : FileClose(nfile) : Catch ex As Exception : End Try
                FileOpen(nfile, fpath, OpenMode.Input)
                SAP2000_EXE_LOCATION = LineInput(nfile)
                FileClose(nfile)
                If Not My.Computer.FileSystem.FileExists(SAP2000_EXE_LOCATION) Then SAP2000_EXE_LOCATION = ""
            End If
            fpath = ModMain.FullTemporaryFilesDirectory & "EtabsLocation.TXT" 'a temporary text file to write the results
            If My.Computer.FileSystem.FileExists(fpath) Then
                Dim nfile As Integer = 139
                Try : FileClose(nfile) : Catch ex As Exception : End Try
                FileOpen(nfile, fpath, OpenMode.Input)
                ETABS_EXE_LOCATION = LineInput(nfile)
                FileClose(nfile)
                If Not My.Computer.FileSystem.FileExists(ETABS_EXE_LOCATION) Then ETABS_EXE_LOCATION = ""
            End If
        End Sub
        ''' <summary>
        ''' Opens the model in SAP2000 through its API, runs the analysis and returns every point
        ''' object with its global coordinates and one result per load case that is not all zero.
        ''' Length, force and moment are converted from the model's present units to the project's
        ''' unit system by SetConversions. It returns Nothing if the executable path, the helper or
        ''' the object creation fails. Later API errors make it exit the application and rethrow,
        ''' and points with no remaining results are dropped.
        ''' </summary>
        Public Shared Function SAPGetBaseReactionsNew(ByRef fname As String) As List(Of JointReactionDataSAP)
            Dim finMASS As New List(Of JointReactionDataSAP)
            Dim RUNFIRST As Boolean = False
            Dim ATTACHTONEWINSTANCE As Boolean = False
            Dim SAPEXE As String = SAP2000_EXE_LOCATION
            If My.Computer.FileSystem.FileExists(SAPEXE) = False Then Return Nothing
            Dim filepath As String = fname
            Dim mySapObject As SAP2000v1.cOAPI = Nothing
            Dim myHelper As SAP2000v1.cHelper
            Try
                myHelper = New SAP2000v1.Helper
            Catch ex As Exception
                Return Nothing
            End Try
            ' Both flags are False, so the object is created through its ProgID. The other
            ' branches attach to a running instance or start the executable at SAPEXE.
            If ATTACHTONEWINSTANCE Then
                Try
                    mySapObject = myHelper.GetObject("CSI.SAP2000.API.SapObject")
                Catch ex As Exception
                    Return Nothing
                End Try
            Else
                If RUNFIRST Then
                    Try
                        mySapObject = myHelper.CreateObject(SAPEXE)
                    Catch ex As Exception
                        Return Nothing
                    End Try
                Else
                    Try
                        mySapObject = myHelper.CreateObjectProgID("CSI.SAP2000.API.SapObject")
                    Catch ex As Exception
                        Return Nothing
                    End Try
                End If
            End If
            Dim caseCount As Integer = 0
            Dim cases() As String = Nothing
            Try
            ' The application and a blank model start in kip_in_F before the file is opened. The
            ' conversion factors are then based on the present units read after opening.
            mySapObject.ApplicationStart(SAP2000v1.eUnits.kip_in_F)
            Dim mySapModel As SAP2000v1.cSapModel = mySapObject.SapModel
            mySapModel.InitializeNewModel(SAP2000v1.eUnits.kip_in_F)
            mySapModel.File.OpenFile(filepath) 'Open the model file
            mySapModel.Analyze.RunAnalysis() 'Run the analysis
            ' cases receives every load case name; load combinations are not read here.
            mySapModel.LoadCases.GetNameList(caseCount, cases)
            Dim units As SAP2000v1.eUnits = mySapModel.GetPresentUnits
            Dim dbUnit = mySapModel.GetDatabaseUnits()
            Dim forceConversion As Double = 1
            Dim lengthConversion As Double = 1
            Dim momentConversion As Double = 1
            SetConversions(lengthConversion, forceConversion, momentConversion, units, Project3D.GeneralInfo)

            Dim numberReactionCases As Integer = 0
            Dim reactionCases() As String = Nothing
            ' The names returned here are those of every point object, and each point's global
            ' coordinates are scaled by lengthConversion.
            mySapModel.PointObj.GetNameList(numberReactionCases, reactionCases)
            mySapModel.Results.Setup.DeselectAllCasesAndCombosForOutput()
            For Each reactionCase As String In reactionCases
                Dim xxx As New JointReactionDataSAP
                mySapModel.PointObj.GetCoordCartesian(reactionCase, xxx.X, xxx.Y, xxx.Z, "Global")
                xxx.Name = reactionCase
                xxx.X *= lengthConversion
                xxx.Y *= lengthConversion
                xxx.Z *= lengthConversion
                finMASS.Add(xxx)
            Next
            Dim NumberResults As Long
            Dim Obj() As String
            Dim Elm() As String
            Dim LoadCase() As String
            Dim StepType() As String
            Dim StepNum() As Double
            Dim FX() As Double
            Dim FY() As Double
            Dim FZ() As Double
            Dim MX() As Double
            Dim MYY() As Double
            Dim MZ() As Double
            ' Each load case is selected alone before the joints are queried, so each JointReact
            ' call is limited to that case. Only the first returned row (index 0) is kept.
            For Each xLoadCase In cases
                mySapModel.Results.Setup.DeselectAllCasesAndCombosForOutput()
                mySapModel.Results.Setup.SetCaseSelectedForOutput(xLoadCase, True)
                For Each vvv In finMASS
                    Dim ret As Long = mySapModel.Results.JointReact(vvv.Name, SAP2000v1.eItemTypeElm.ObjectElm, NumberResults, Obj, Elm, LoadCase,
                                                                       StepType, StepNum, FX, FY, FZ, MX, MYY, MZ)
                    ' A non-zero return code, no rows, or a null FX array skips the point for this
                    ' case. A reaction with all six components exactly zero is left out via
                    ' IsZERO.
                    If ret <> 0 OrElse NumberResults < 1 OrElse FX Is Nothing Then
                    Else
                        Dim xv As New JointResultsSap
                        xv.LoadCase = xLoadCase
                        xv.IsActive = True
                        xv.FX = FX(0) * forceConversion
                        xv.FY = FY(0) * forceConversion
                        xv.FZ = FZ(0) * forceConversion
                        xv.MX = MX(0) * momentConversion
                        xv.MY = MYY(0) * momentConversion
                        xv.MZ = MZ(0) * momentConversion
                        xv.StepNum = StepNum(0)
                        ' Step number and type are kept on the result, but ImportFromSAP2000
                        ' copies neither into the stage load.
                        xv.StepTyp = StepType(0)
                        If xv.IsZERO() Then
                        Else
                            vvv.RES.Add(xv)
                        End If
                    End If
                Next
            Next
            mySapObject.ApplicationExit(True)
            mySapModel = Nothing
            mySapObject = Nothing
            Catch ex As Exception
                ' On any error the application is asked to exit and the exception is rethrown; a
                ' failure while exiting is ignored.
                Try : mySapObject.ApplicationExit(False) : Catch ex2 As Exception : End Try
                Throw
            End Try
            ' Walked backwards so RemoveAt cannot shift entries that have not been checked yet.
            For i As Integer = finMASS.Count - 1 To 0 Step -1
                If finMASS(i).RES.Count = 0 Then
                    finMASS.RemoveAt(i)
                End If
            Next
            Return finMASS
        End Function
        ''' <summary>
        ''' Merges joints read from a SAP2000 tab file into e.Items by JointName. New joints get a
        ''' fresh tag and are appended, and existing ones are overwritten through CopyTo and keep
        ''' their TAG. A missing or empty result leaves Items untouched.
        ''' </summary>
        Public Shared Sub ImportFromSAP2000_TABFILE(ByRef fname As String, ByRef e As ExternalLoadImporter)
            Dim L As List(Of ExternalLoadConnection) = ImportFromSAP2000_TABFILE_RAW(fname)
            If L Is Nothing Then Exit Sub
            If L.Count = 0 Then Exit Sub
            For Each g In L
                Dim INDEX As Integer = ExternalLoadConnection.ReturnIndexFromJointName(e.Items, g.JointName)
                If INDEX < 0 Then
                    g.GetNextTag()
                    e.Items.Add(g)
                Else
                    g.CopyTo(False, e.Items(INDEX))
                End If
            Next
        End Sub
        ''' <summary>
        ''' Expected layout: a title line, a tab-separated header, a units line, then one row per
        ''' joint and case. Columns are found by exact header text, so a missing header leaves that
        ''' value at its default, and values are not unit-converted. Rows must be grouped by joint,
        ''' because a new joint starts whenever the first column differs from the previous row's, so
        ''' a name that comes back later becomes a second entry.
        ''' </summary>
        Public Shared Function ImportFromSAP2000_TABFILE_RAW(ByRef fname As String) As List(Of ExternalLoadConnection)
            'joint force results
            '	JointLabel	F1	F2	F3	M1	M2	M3	LoadCaseType	OutputCase	StepType	StepNum
            '	Text	Text	Text	Text	Text	Text	Text	Text	Text	Text	Unitless
            '	3507	-29.	5.71	8012.	-36.87	-572.4	0.	NonlinearStatic	DLL-Short	Step By Step	1
            Dim fhandle As Integer = 159 'file handle
            FileOpen(fhandle, fname, OpenMode.Input)
            Try
            Dim words() As String
            LineInput(fhandle) 'this is the first line of junk
            words = LineInput(fhandle).Split(Chr(9)) 'this is the actual header

            Dim id_f1 As Integer = System.Array.IndexOf(words, "F1")
            Dim id_f2 As Integer = System.Array.IndexOf(words, "F2")
            Dim id_f3 As Integer = System.Array.IndexOf(words, "F3")
            Dim id_m1 As Integer = System.Array.IndexOf(words, "M1")
            Dim id_m2 As Integer = System.Array.IndexOf(words, "M2")
            Dim id_m3 As Integer = System.Array.IndexOf(words, "M3")
            Dim id_OutputCase As Integer = System.Array.IndexOf(words, "OutputCase")
            Dim id_CaseType As Integer = System.Array.IndexOf(words, "CaseType")
            ' Either CaseType or LoadCaseType is accepted as the case-type header.
            If id_CaseType < 0 Then id_CaseType = System.Array.IndexOf(words, "LoadCaseType")
            Dim id_StepType As Integer = System.Array.IndexOf(words, "StepType")
            LineInput(fhandle) 'this is the unit of measure line
            Dim JointNames As String = ""
            Dim jointRes As List(Of ExternalLoadConnection) = New List(Of ExternalLoadConnection)
            While Not EOF(fhandle)
                words = LineInput(fhandle).Split(Chr(9))
                If Not words Is Nothing Then
                    ' Rows with fewer than four cells are skipped.
                    If words.GetUpperBound(0) > 2 Then
                        If words(0) <> JointNames Then
                            Dim jointReact As New ExternalLoadConnection(False)
                            jointReact.JointName = words(0)
                            jointRes.Add(jointReact)
                            JointNames = words(0)
                        End If
                        ' Each accepted row adds one stage load to the joint created most
                        ' recently.
                        Dim jointReact2 As ExternalLoadConnection = jointRes(jointRes.Count - 1)
                        jointReact2.MyLoad.IsSameAllStages = False
                        Dim yy As New StagePointLoad
                        yy.IsActive = True
                        ' CType parses with the current culture and throws on non-numeric text;
                        ' the Finally block still closes the file.
                        If id_f1 >= 0 Then yy.FX = CType((words(id_f1)), Double)
                        If id_f2 >= 0 Then yy.FY = CType((words(id_f2)), Double)
                        If id_f3 >= 0 Then yy.FZ = CType((words(id_f3)), Double)
                        If id_m1 >= 0 Then yy.Mxx = CType((words(id_m1)), Double)
                        If id_m2 >= 0 Then yy.Myy = CType((words(id_m2)), Double)
                        If id_m3 >= 0 Then yy.Mzz = CType((words(id_m3)), Double)
                        If id_OutputCase >= 0 Then yy.OutputCase = words(id_OutputCase)
                        If id_CaseType >= 0 Then yy.CaseType = words(id_CaseType)
                        If id_StepType >= 0 Then yy.StepType = words(id_StepType)
                        jointReact2.MyLoad.VAL.Add(yy)
                    End If
                End If
            End While
            Return jointRes
            Finally
                FileClose(fhandle)
            End Try
        End Function

        ''' <summary>
        ''' Splits the SAP2000 unit enum name at underscores: the first token is the force unit and
        ''' the second the length unit. The force token sets the unit family (ndest 1 or 2) and a
        ''' scale, and DetermineUnitConvertorForce maps that family to the project system. The
        ''' length token does the same through DetermineUnitConvertor, and the moment factor is the
        ''' length factor times the force factor. For lb_in_F the force scale is 0.001 in family 1
        ''' and the length scale is 1/12. For kN_m_C both tokens give family 2 with scale 1.
        ''' </summary>
        Public Shared Sub SetConversions(ByRef convL As Double, ByRef convF As Double, ByRef convM As Double, ByRef u As SAP2000v1.eUnits, ByRef MyI As ProjectInformation)
            Dim d() As String = u.ToString.Split("_")
            Dim ndest As Integer = 1
            Dim convUnit As Double = 1
            Select Case d(0).ToUpper
                Case "LB" : convUnit = 0.001
                Case "N" : ndest = 2 : convUnit = 0.001
                Case "KN" : ndest = 2 : convUnit = 1
                Case "K" : ndest = 1 : convUnit = 1
            End Select
            Dim convF2 As Double = 1
            convF2 = DetermineUnitConvertorForce(ndest, MyI.UnitSystem)
            convF2 = convF2 * convUnit
            convF = convF2

            Select Case d(1).ToUpper
                Case "IN" : ndest = 1 : convUnit = 1 / 12
                Case "M" : ndest = 2 : convUnit = 1
                Case "CM" : ndest = 2 : convUnit = 0.01
                Case "MM" : ndest = 2 : convUnit = 0.001
                Case "FT", "FEET"
                    ndest = 1
                    convUnit = 1
            End Select
            Dim c As UnitConversion = DetermineUnitConvertor(ndest, MyI.UnitSystem)
            convL = c.L * convUnit
            convM = convL * convF
            ''N_m_C  LB_in_C  KN_mm_C
        End Sub
        ''' <summary>
        ''' Same conversion to stage loads and the same merge as ImportFromSAP2000, fed by
        ''' ETABSGetBaseReactionsNew.
        ''' </summary>
        Public Shared Sub ImportFromETABS(ByRef P3 As Project3D_Deep, ByRef fname As String, ByRef o As ExternalLoadImporter)
            Dim RES As List(Of JointReactionDataETABS) = ETABSGetBaseReactionsNew(fname)
            If RES Is Nothing Then Exit Sub
            For Each v In RES
                Dim MY_JOINT As New ExternalLoadConnection(False)
                MY_JOINT.JointName = v.Name
                MY_JOINT.PT.X = v.X
                MY_JOINT.PT.Y = v.Y
                MY_JOINT.PT.Z = v.Z
                MY_JOINT.PT.Name = v.Name
                MY_JOINT.MyLoad.IsSameAllStages = False
                For Each vv In v.RES
                    Dim vvv As New StagePointLoad
                    vvv.IsActive = vv.IsActive
                    vvv.FX = vv.FX
                    vvv.FY = vv.FY
                    vvv.FZ = vv.FZ
                    vvv.Mxx = vv.MX
                    vvv.Myy = vv.MY
                    vvv.Mzz = vv.MZ
                    vvv.OutputCase = vv.LoadCase
                    vvv.CaseType = "-"
                    MY_JOINT.MyLoad.VAL.Add(vvv)
                Next
                Dim INDEX As Integer = ExternalLoadConnection.ReturnIndexFromJointName(o.Items, v.Name)
                If INDEX >= 0 Then
                    MY_JOINT.CopyTo(False, o.Items(INDEX))
                Else
                    MY_JOINT.GetNextTag()
                    o.Items.Add(MY_JOINT)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Opens and saves the model in ETABS, runs the analysis, selects every combination and
        ''' every load case except one named Modal, and reads the "Joint Reactions" database table.
        ''' Rows are grouped by joint name with converted values, and coordinates are then fetched
        ''' for each joint. Conversion is based on the database units. It returns Nothing when the
        ''' path or object creation fails, and later API errors make it exit ETABS and rethrow.
        ''' Joints with no non-zero result are dropped.
        ''' </summary>
        Public Shared Function ETABSGetBaseReactionsNew(ByRef fname As String) As List(Of JointReactionDataETABS)
            Dim finMASS As New List(Of JointReactionDataETABS)

            ' --- Configuration ---
            Dim ATTACHTONEWINSTANCE As Boolean = False
            Dim RUNFIRST As Boolean = False
            Dim ETABSEXe As String = ETABS_EXE_LOCATION
            If Not My.Computer.FileSystem.FileExists(ETABSEXe) Then Return Nothing

            ' --- Variables ---
            Dim ETABSobject As ETABSv1.cOAPI = Nothing
            Dim ETABSmodel As ETABSv1.cSapModel
            Dim helper As ETABSv1.cHelper
            Dim retCode As Long

            ' --- Initialize Helper and ETABS Object ---
            Try
                helper = New ETABSv1.Helper
            Catch ex As Exception
                Return Nothing
            End Try

            ' Both flags are False, so the object is created through its ProgID.
            If ATTACHTONEWINSTANCE Then
                Try
                    ETABSobject = helper.GetObject("CSI.ETABS.API.ETABSObject")
                Catch ex As Exception
                    Return Nothing
                End Try
            Else
                If RUNFIRST Then
                    Try
                        ETABSobject = helper.CreateObject(ETABSEXe)
                    Catch ex As Exception
                        Return Nothing

                    End Try
                Else
                    Try
                        ETABSobject = helper.CreateObjectProgID("CSI.ETABS.API.ETABSObject")
                    Catch ex As Exception
                        Return Nothing
                    End Try
                End If
            End If

            ' --- Start ETABS Application ---
            Try
            ETABSobject.ApplicationStart()
            ETABSmodel = ETABSobject.SapModel

            ' --- Open and Save Model ---
            Dim filepath As String = fname
            ETABSmodel.File.OpenFile(filepath)

            ETABSmodel.File.Save(filepath)

            ' --- Run Analysis ---
            ETABSmodel.Analyze.RunAnalysis()

            ' --- Deselect all cases/combos before enabling export ---
            ETABSmodel.Results.Setup.DeselectAllCasesAndCombosForOutput()

            ' --- Enable Output for All Combos ---
            Dim comboCount As Integer = 0
            Dim comboCase() As String = New String() {}
            ' Selection only happens when GetNameList returns 0 with a positive count; the
            ' selection calls' return codes are not checked.
            If ETABSmodel.RespCombo.GetNameList(comboCount, comboCase) = 0 AndAlso comboCount > 0 Then
                For Each combo In comboCase
                    retCode = ETABSmodel.Results.Setup.SetComboSelectedForOutput(combo)
                Next
            End If

            ' --- Enable Output for All Load Cases ---
            Dim loadCaseCount As Integer = 0
            Dim loadCases() As String = New String() {}
            If ETABSmodel.LoadCases.GetNameList(loadCaseCount, loadCases) = 0 AndAlso loadCaseCount > 0 Then
                For Each loadCase In loadCases
                    If loadCase <> "Modal" Then retCode = ETABSmodel.Results.Setup.SetCaseSelectedForOutput(loadCase)
                Next
            End If
            Dim units As ETABSv1.eUnits = ETABSmodel.GetPresentUnits
            Dim dbUnits As ETABSv1.eUnits = ETABSmodel.GetDatabaseUnits
            Console.WriteLine("ETABS Database Units: " & dbUnits.ToString())
            Dim forceConversion As Double = 1
            Dim lengthConversion As Double = 1
            Dim momentConversion As Double = 1
            SetConversionsETABS(lengthConversion, forceConversion, momentConversion, dbUnits, Project3D.GeneralInfo)
            Dim tableKey As String = "Joint Reactions"
            Dim fields() As String = New String() {} ' we request all fields so 'UniqueName	OutputCase	StepType	StepNum	Fx	Fy	Fz	Mx	My	Mz
            Dim GroupName As String = ""
            Dim numRecordsTotal As Integer = Nothing
            Dim fieldsKeysIncluded As String() = New String() {}
            Dim numberFields As Integer = Nothing
            Dim tableData() As String = New String() {}
            ' An empty field list asks for every column. tableData comes back as one flat array,
            ' row after row, and fieldsKeysIncluded gives the column order.
            Dim result As Integer = ETABSmodel.DatabaseTables.GetTableForDisplayArray(tableKey, fields, GroupName, numRecordsTotal, fieldsKeysIncluded, numberFields, tableData)
            If result = 0 AndAlso numberFields > 0 AndAlso fieldsKeysIncluded.Length > 0 Then
                Dim columnCount As Integer = fieldsKeysIncluded.Length
                Dim rowCount As Integer = numberFields ' in ETABS this contains the numbers of fields of the object
                Dim parsedTable As New List(Of String())
                parsedTable.Add(fieldsKeysIncluded)

                ' The flat array is cut into rows of columnCount cells, with numberFields used as
                ' the row count; 3 rows of 10 columns use offsets 0, 10 and 20. Nothing cells
                ' become empty strings, and row 0 of parsedTable is the header, so data starts at
                ' row 1.
                For offset As Integer = 0 To rowCount * columnCount - 1 Step columnCount
                    Dim row() As String = tableData.Skip(offset).Take(columnCount).Select(Function(x) If(x IsNot Nothing, x.ToString(Globalization.CultureInfo.InvariantCulture), "")).ToArray()
                    parsedTable.Add(row)
                Next

                Dim jointReactions As New List(Of JointReactionDataETABS)
                ' Columns are found by substring match on the header text, taking the first header
                ' that contains it. The joint column is the first one containing Point or
                ' UniqueName, and a column that is not found gives -1.
                Dim jointNameIndex As Integer = System.Array.FindIndex(fieldsKeysIncluded, Function(x) x.Contains("Point") Or x.Contains("UniqueName"))
                Dim loadCaseIndex As Integer = Array.FindIndex(fieldsKeysIncluded, Function(x) x.Contains("OutputCase"))
                Dim stepTypeIndex As Integer = Array.FindIndex(fieldsKeysIncluded, Function(x) x.Contains("StepType"))
                Dim stepNumberIndex As Integer = Array.FindIndex(fieldsKeysIncluded, Function(x) x.Contains("StepNum"))
                Dim fxIndex As Integer = Array.FindIndex(fieldsKeysIncluded, Function(x) x.Contains("FX"))
                Dim fyIndex As Integer = Array.FindIndex(fieldsKeysIncluded, Function(x) x.Contains("FY"))
                Dim fzIndex As Integer = Array.FindIndex(fieldsKeysIncluded, Function(x) x.Contains("FZ"))
                Dim mxIndex As Integer = Array.FindIndex(fieldsKeysIncluded, Function(x) x.Contains("MX"))
                Dim myIndex As Integer = Array.FindIndex(fieldsKeysIncluded, Function(x) x.Contains("MY"))
                Dim mzIndex As Integer = Array.FindIndex(fieldsKeysIncluded, Function(x) x.Contains("MZ"))
                Dim jointMap As New Dictionary(Of String, JointReactionDataETABS)
                ' Logs the header and at most the first 20 data rows to the console.
                For i As Integer = 0 To Math.Min(20, parsedTable.Count - 1)
                    Dim rowText As String = String.Join(" | ", parsedTable(i))

                    Console.WriteLine($"Row {i}: {rowText}")
                Next
                For r As Integer = 1 To parsedTable.Count - 1
                    Dim row() As String = parsedTable(r)

                    ' Check if the row has enough columns for our needed indices
                    If row.Length <= Math.Max(jointNameIndex, Math.Max(loadCaseIndex, Math.Max(fxIndex, Math.Max(mxIndex, mzIndex)))) Then
                        Console.WriteLine($"⚠️ Row {r} skipped — insufficient columns.")
                        Continue For
                    End If
                    Dim jointName = row(jointNameIndex)
                    ' Get or create the joint object
                    Dim joint = finMASS.FirstOrDefault(Function(j) j.Name = jointName)
                    If joint Is Nothing Then
                        joint = New JointReactionDataETABS With {.Name = jointName}
                        finMASS.Add(joint)
                    End If
                    ' Build reaction object

                    Dim readRes As New JointResultsETABS With {
                        .LoadCase = If(loadCaseIndex >= 0, row(loadCaseIndex), ""),
                        .StepTyp = If(stepTypeIndex >= 0, row(stepTypeIndex), ""),
                        .StepNum = If(stepNumberIndex >= 0, row(stepNumberIndex), "")
                    }
                    ' Commas are turned into dots and the text is parsed with the invariant
                    ' culture; a cell that fails to parse leaves the value at 0.
                    If fxIndex >= 0 Then Double.TryParse(row(fxIndex).Replace(",", "."), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, readRes.FX)
                    If fyIndex >= 0 Then Double.TryParse(row(fyIndex).Replace(",", "."), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, readRes.FY)
                    If fzIndex >= 0 Then Double.TryParse(row(fzIndex).Replace(",", "."), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, readRes.FZ)
                    If mxIndex >= 0 Then Double.TryParse(row(mxIndex).Replace(",", "."), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, readRes.MX)
                    If myIndex >= 0 Then Double.TryParse(row(myIndex).Replace(",", "."), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, readRes.MY)
                    If mzIndex >= 0 Then Double.TryParse(row(mzIndex).Replace(",", "."), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, readRes.MZ)
                    readRes.FX *= forceConversion
                    readRes.FY *= forceConversion
                    readRes.FZ *= forceConversion

                    readRes.MX *= momentConversion
                    readRes.MY *= momentConversion
                    readRes.MZ *= momentConversion
                    Console.WriteLine($"✅ Parsed Row {r} → Joint: {jointName}, FX: {readRes.FX}, FY: {readRes.FY}, FZ: {readRes.FZ}, MX: {readRes.MX}, MY: {readRes.MY}, MZ: {readRes.MZ}")
                    ' Only add non-zero or non-empty reactions
                    If Not readRes.IsZERO() Then
                        joint.RES.Add(readRes)
                    End If
                Next
                Dim validJoints As List(Of JointReactionDataETABS) = jointMap.Values.ToList()
                Dim AllPointNames As New HashSet(Of String)()
                ' Point names from rows 1 to rowCount go into a set, so coordinates are requested
                ' once per joint.
                Dim idxUnique2 As Integer = System.Array.FindIndex(fieldsKeysIncluded, Function(x) x.Contains("Point") Or x.Contains("Unique"))
                If idxUnique2 <> -1 Then
                    For i As Integer = 1 To rowCount
                        AllPointNames.Add(parsedTable(i)(idxUnique2))
                    Next
                End If
                ' === Step 3: Get Joint Coordinates from ETABS ===

                Dim parsedPointCoordTable As New List(Of String())
                parsedPointCoordTable.Add({"Joint", "X", "Y", "Z", "CoordSystem"})

                Dim pointObj As cPointObj = ETABSmodel.PointObj
                ' Fill in coordinates
                For Each jointName In AllPointNames
                    Dim PT As New Node3D
                    ' A return code of 0 marks success. The coordinates are then scaled by
                    ' lengthConversion and written onto the joint in finMASS that has the same
                    ' name.
                    retCode = pointObj.GetCoordCartesian(jointName, PT.X, PT.Y, PT.Z, "Global")

                    If retCode = 0 Then
                        PT.Name = jointName
                        PT.X *= lengthConversion
                        PT.Y *= lengthConversion
                        PT.Z *= lengthConversion
                        Dim jr = JointReactionDataETABS.ReturnFromNameMatch(finMASS, jointName)
                        If jr IsNot Nothing Then
                            jr.X = PT.X
                            jr.Y = PT.Y
                            jr.Z = PT.Z
                        End If
                        Console.WriteLine($"📍 Joint: {jr.Name} | X: {jr.X}, Y: {jr.Y}, Z: {jr.Z}")

                    Else
                        Console.WriteLine($"⚠️ Failed to retrieve coordinates for joint: {jointName}")
                    End If
                Next
                Console.WriteLine()
                Console.WriteLine("========= FINAL RESULTS =========")
                ' Writes the final joints and their results to the console.
                For Each a In finMASS
                    Console.WriteLine($"🔹 Joint: {a.Name} | X: {a.X}, Y: {a.Y}, Z: {a.Z}")
                    For Each resultEntry In a.RES
                        Console.WriteLine($"    → LoadCase: {resultEntry.LoadCase}, StepType: {resultEntry.StepTyp}, StepNum: {resultEntry.StepNum}")
                        Console.WriteLine($"      FX: {resultEntry.FX}, FY: {resultEntry.FY}, FZ: {resultEntry.FZ}")
                        Console.WriteLine($"      MX: {resultEntry.MX}, MY: {resultEntry.MY}, MZ: {resultEntry.MZ}")
                    Next
                    Console.WriteLine("--------------------------------------------------")  ' Separator
                Next

            End If

            ' --- Close ETABS Application ---
            ETABSobject.ApplicationExit(False)
            Catch ex As Exception
                ' On any error ETABS is asked to exit and the exception is rethrown; a failure
                ' while exiting is ignored.
                Try : ETABSobject.ApplicationExit(False) : Catch ex2 As Exception : End Try
                Throw
            End Try

            ' Walked backwards so that removing a joint without results does not shift entries
            ' still to be checked.
            For i As Integer = finMASS.Count - 1 To 0 Step -1
                If finMASS(i).RES.Count = 0 Then
                    finMASS.RemoveAt(i)
                End If
            Next
            Return finMASS
        End Function
        ''' <summary>
        ''' Same merge by JointName as the SAP2000 tab import, fed by the ETABS tab reader.
        ''' </summary>
        Public Shared Sub ImportFromETABS_TABFILE(ByRef fname As String, ByRef e As ExternalLoadImporter)
            Dim L As List(Of ExternalLoadConnection) = ImportFromETABS_TABFILE_RAW(fname)
            If L Is Nothing Then Exit Sub
            If L.Count = 0 Then Exit Sub
            For Each g In L
                Dim INDEX As Integer = ExternalLoadConnection.ReturnIndexFromJointName(e.Items, g.JointName)
                If INDEX < 0 Then
                    g.GetNextTag()
                    e.Items.Add(g)
                Else
                    g.CopyTo(False, e.Items(INDEX))
                End If
            Next
        End Sub
        ''' <summary>
        ''' Expected layout: a title line, a tab-separated header, a units line, then data rows,
        ''' with the joint name in the second column (index 1). Rows must be grouped by joint, as in
        ''' the SAP2000 reader. Unlike that reader, force and moment values are converted here using
        ''' the units found under the FX and MX headers.
        ''' </summary>
        Public Shared Function ImportFromETABS_TABFILE_RAW(ByRef fname As String) As List(Of ExternalLoadConnection)
            'joint force results
            Dim fhandle As Integer = 159 'file handle
            FileOpen(fhandle, fname, OpenMode.Input)
            Try

            LineInput(fhandle)
            Dim words() As String = LineInput(fhandle).Split(Chr(9))

            Dim fx As Integer = System.Array.IndexOf(words, "FX")
            Dim fy As Integer = System.Array.IndexOf(words, "FY")
            Dim fz As Integer = System.Array.IndexOf(words, "FZ")
            Dim mx As Integer = System.Array.IndexOf(words, "MX")
            Dim my As Integer = System.Array.IndexOf(words, "MY")
            Dim mz As Integer = System.Array.IndexOf(words, "MZ")
            ' Case headers here contain spaces ("Output Case", "Case Type", "Step Type"), unlike
            ' in the SAP2000 file.
            Dim id_OutputCase As Integer = System.Array.IndexOf(words, "Output Case")
            Dim id_CaseType As Integer = System.Array.IndexOf(words, "Case Type")
            Dim id_StepType As Integer = System.Array.IndexOf(words, "Step Type")
            Dim UnitsF As String = ""
            Dim UnitsM As String = ""
            ' The units line gives the force unit in the FX column and the moment unit in the MX
            ' column. For example, kN and kN-m select family 2 with scale 1 for both.
            words = LineInput(fhandle).Split(Chr(9))
            If fx >= 0 Then UnitsF = words(fx)
            If mx >= 0 Then UnitsM = words(mx)
            Dim forceConversion As Double = 1
            Dim lengthConversion As Double = 1
            Dim momentConversion As Double = 1
            SetConversionsETABS(lengthConversion, forceConversion, momentConversion, UnitsF, UnitsM, Project3D.GeneralInfo)
            Dim JointNames As String = ""
            Dim jointRes As List(Of ExternalLoadConnection) = New List(Of ExternalLoadConnection)
            Dim linenumber As Integer = -1
            While Not EOF(fhandle)
                linenumber = linenumber + 1
                words = LineInput(fhandle).Split(Chr(9))
                If Not words Is Nothing Then
                    ' Rows with fewer than four cells are skipped, and each accepted row adds one
                    ' stage load to the joint created most recently.
                    If words.GetUpperBound(0) > 2 Then
                        If words(1) <> JointNames Then
                            Dim jointReact As New ExternalLoadConnection(False)
                            jointReact.JointName = words(1)
                            jointRes.Add(jointReact)
                            JointNames = words(1)
                        End If
                        Dim jointReact2 As ExternalLoadConnection = jointRes(jointRes.Count - 1)
                        jointReact2.MyLoad.IsSameAllStages = False
                        Dim yy As New StagePointLoad
                        yy.IsActive = True
                        ' CType parses with the current culture and throws on non-numeric text;
                        ' the Finally block still closes the file.
                        If fx >= 0 Then yy.FX = CType((words(fx)), Double) * forceConversion
                        If fy >= 0 Then yy.FY = CType((words(fy)), Double) * forceConversion
                        If fz >= 0 Then yy.FZ = CType((words(fz)), Double) * forceConversion
                        If mx >= 0 Then yy.Mxx = CType((words(mx)), Double) * momentConversion
                        If my >= 0 Then yy.Myy = CType((words(my)), Double) * momentConversion
                        If mz >= 0 Then yy.Mzz = CType((words(mz)), Double) * momentConversion
                        If id_OutputCase >= 0 Then yy.OutputCase = words(id_OutputCase)
                        If id_CaseType >= 0 Then yy.CaseType = words(id_CaseType)
                        If id_StepType >= 0 Then yy.StepType = words(id_StepType)
                        jointReact2.MyLoad.VAL.Add(yy)
                    End If
                End If
            End While
            Return jointRes
            Finally
                FileClose(fhandle)
            End Try
        End Function
        ''' <summary>
        ''' Same token mapping as SetConversions, applied to the name of the ETABS unit enum.
        ''' </summary>
        Public Shared Sub SetConversionsETABS(ByRef convL As Double, ByRef convF As Double, ByRef convM As Double, ByRef u As ETABSv1.eUnits, ByRef MyI As ProjectInformation)
            Dim d() As String = u.ToString.Split("_")
            Dim ndest As Integer = 1
            Dim convUnit As Double = 1
            Select Case d(0).ToUpper
                Case "LB" : convUnit = 0.001
                Case "N" : ndest = 2 : convUnit = 0.001
                Case "KN" : ndest = 2 : convUnit = 1
                Case "K" : ndest = 1 : convUnit = 1
            End Select
            Dim convF2 As Double = 1
            convF2 = DetermineUnitConvertorForce(ndest, MyI.UnitSystem)
            convF2 = convF2 * convUnit
            convF = convF2

            Select Case d(1).ToUpper
                Case "IN" : ndest = 1 : convUnit = 1 / 12
                Case "M" : ndest = 2 : convUnit = 1
                Case "CM" : ndest = 2 : convUnit = 0.01
                Case "MM" : ndest = 2 : convUnit = 0.001
                Case "FT", "FEET"
                    ndest = 1
                    convUnit = 1
            End Select
            Dim c As UnitConversion = DetermineUnitConvertor(ndest, MyI.UnitSystem)
            convL = c.L * convUnit
            convM = convL * convF
            ''N_m_C  LB_in_C  KN_mm_C
        End Sub
        ''' <summary>
        ''' The force text is matched exactly after upper-casing, while the moment text is searched
        ''' for a length unit. The order of the tests matters: IN is tried first, and MM and CM come
        ''' before M because both contain M. A moment unit of kN-mm takes the MM branch (family 2,
        ''' scale 0.001), and kN-m reaches the M branch with scale 1.
        ''' </summary>
        Public Shared Sub SetConversionsETABS(ByRef convL As Double, ByRef convF As Double, ByRef convM As Double, ByRef UnitsF As String, ByRef UnitsM As String, ByRef MyI As ProjectInformation)
            Dim ndest As Integer = 1
            Dim convUnit As Double = 1
            Select Case UnitsF.ToUpper
                Case "LB" : convUnit = 0.001
                Case "N" : ndest = 2 : convUnit = 0.001
                Case "KN" : ndest = 2 : convUnit = 1
                Case "K" : ndest = 1 : convUnit = 1
            End Select
            Dim convF2 As Double = 1
            convF2 = DetermineUnitConvertorForce(ndest, MyI.UnitSystem)
            convF2 = convF2 * convUnit
            convF = convF2
            Dim um As String = UnitsM.ToUpper
            If um.Contains("IN") Then
                ndest = 1 : convUnit = 1 / 12
            ElseIf um.Contains("FT") Or um.Contains("FEET") Then
                ndest = 1 : convUnit = 1
            ElseIf um.Contains("MM") Then
                ndest = 2 : convUnit = 0.001
            ElseIf um.Contains("CM") Then
                ndest = 2 : convUnit = 0.01
            ElseIf um.Contains("M") Or um.Contains("NETER") Then
                ndest = 2 : convUnit = 1
            End If
            Dim c As UnitConversion = DetermineUnitConvertor(ndest, MyI.UnitSystem)
            convL = c.L * convUnit
            convM = convL * convF
            ''N_m_C  LB_in_C  KN_mm_C
        End Sub
        ''' <summary>
        ''' Same merge by JointName as the other tab imports, fed by the generic tab reader.
        ''' </summary>
        Public Shared Sub ImportFrom_TABFILE(ByRef fname As String, ByRef e As ExternalLoadImporter)
            Dim L As List(Of ExternalLoadConnection) = ImportFromTABFILE_RAW(fname)
            If L Is Nothing Then Exit Sub
            If L.Count = 0 Then Exit Sub
            For Each g In L
                Dim INDEX As Integer = ExternalLoadConnection.ReturnIndexFromJointName(e.Items, g.JointName)
                If INDEX < 0 Then
                    g.GetNextTag()
                    e.Items.Add(g)
                Else
                    g.CopyTo(False, e.Items(INDEX))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Generic tab file: the header is on the first line with no title line, units are on the
        ''' second, and data rows follow with the joint name in column 1 and optional X, Y and Z
        ''' columns. Headers and unit conversion are the same as in the ETABS tab reader.
        ''' </summary>
        Public Shared Function ImportFromTABFILE_RAW(ByRef fname As String) As List(Of ExternalLoadConnection)
            'joint force results
            Dim fhandle As Integer = 159 'file handle
            FileOpen(fhandle, fname, OpenMode.Input)
            Try
            Dim words() As String = LineInput(fhandle).Split(Chr(9))
            Dim coordX As Integer = -1
            Dim coordY As Integer = -1
            Dim coordZ As Integer = -1
            coordX = System.Array.IndexOf(words, "X")
            coordY = System.Array.IndexOf(words, "Y")
            coordZ = System.Array.IndexOf(words, "Z")
            Dim fx As Integer = System.Array.IndexOf(words, "FX")
            Dim fy As Integer = System.Array.IndexOf(words, "FY")
            Dim fz As Integer = System.Array.IndexOf(words, "FZ")
            Dim mx As Integer = System.Array.IndexOf(words, "MX")
            Dim my As Integer = System.Array.IndexOf(words, "MY")
            Dim mz As Integer = System.Array.IndexOf(words, "MZ")
            Dim id_OutputCase As Integer = System.Array.IndexOf(words, "Output Case")
            Dim id_CaseType As Integer = System.Array.IndexOf(words, "Case Type")
            Dim id_StepType As Integer = System.Array.IndexOf(words, "Step Type")
            Dim UnitsF As String = ""
            Dim UnitsM As String = ""
            words = LineInput(fhandle).Split(Chr(9))
            If fx >= 0 Then UnitsF = words(fx)
            If mx >= 0 Then UnitsM = words(mx)
            Dim forceConversion As Double = 1
            Dim lengthConversion As Double = 1
            Dim momentConversion As Double = 1
            SetConversionsETABS(lengthConversion, forceConversion, momentConversion, UnitsF, UnitsM, Project3D.GeneralInfo)
            Dim JointNames As String = ""
            Dim jointRes As List(Of ExternalLoadConnection) = New List(Of ExternalLoadConnection)
            Dim linenumber As Integer = -1
            While Not EOF(fhandle)
                linenumber = linenumber + 1
                words = LineInput(fhandle).Split(Chr(9))
                If Not words Is Nothing Then
                    If words.GetUpperBound(0) > 2 Then
                        If words(1) <> JointNames Then
                            Dim jointReact As New ExternalLoadConnection(False)
                            jointReact.JointName = words(1)
                            jointRes.Add(jointReact)
                            JointNames = words(1)
                        End If
                        Dim jointReact2 As ExternalLoadConnection = jointRes(jointRes.Count - 1)
                        jointReact2.MyLoad.IsSameAllStages = False
                        Dim yy As New StagePointLoad
                        yy.IsActive = True
                        ' Coordinates are parsed with the current culture on every row of a joint,
                        ' so the joint keeps the values from its last row; text that does not
                        ' parse sets the coordinate to 0.
                        If coordX >= 0 Then Double.TryParse(words(coordX), jointReact2.PT.X)
                        If coordY >= 0 Then Double.TryParse(words(coordY), jointReact2.PT.Y)
                        If coordZ >= 0 Then Double.TryParse(words(coordZ), jointReact2.PT.Z)
                        If fx >= 0 Then yy.FX = CType((words(fx)), Double) * forceConversion
                        If fy >= 0 Then yy.FY = CType((words(fy)), Double) * forceConversion
                        If fz >= 0 Then yy.FZ = CType((words(fz)), Double) * forceConversion
                        If mx >= 0 Then yy.Mxx = CType((words(mx)), Double) * momentConversion
                        If my >= 0 Then yy.Myy = CType((words(my)), Double) * momentConversion
                        If mz >= 0 Then yy.Mzz = CType((words(mz)), Double) * momentConversion
                        If id_OutputCase >= 0 Then yy.OutputCase = words(id_OutputCase)
                        If id_CaseType >= 0 Then yy.CaseType = words(id_CaseType)
                        If id_StepType >= 0 Then yy.StepType = words(id_StepType)
                        jointReact2.MyLoad.VAL.Add(yy)
                    End If
                End If
            End While
            Return jointRes
            Finally
                FileClose(fhandle)
            End Try
        End Function
        ''' <summary>
        ''' Same merge as the SAP2000 import, except that FX, FY, Mxx and Myy are negated while FZ
        ''' and Mzz keep their sign.
        ''' </summary>
        Public Shared Sub ImportFromRobot(ByRef P3 As Project3D_Deep, ByRef fname As String, ByRef o As ExternalLoadImporter)
            Dim RES As List(Of JointReactionDataSAP) = RobotGetBaseReactionsNew(fname)
            If RES Is Nothing Then Exit Sub
            For Each v In RES
                Dim MY_JOINT As New ExternalLoadConnection(False)
                MY_JOINT.JointName = v.Name
                MY_JOINT.PT.X = v.X
                MY_JOINT.PT.Y = v.Y
                MY_JOINT.PT.Z = v.Z
                MY_JOINT.PT.Name = v.Name
                MY_JOINT.MyLoad.IsSameAllStages = False
                For Each vv In v.RES
                    Dim vvv As New StagePointLoad
                    vvv.IsActive = vv.IsActive
                    vvv.FX = -vv.FX
                    vvv.FY = -vv.FY
                    vvv.FZ = vv.FZ
                    vvv.Mxx = -vv.MX
                    vvv.Myy = -vv.MY
                    vvv.Mzz = vv.MZ
                    vvv.OutputCase = vv.LoadCase
                    vvv.CaseType = "-"
                    MY_JOINT.MyLoad.VAL.Add(vvv)
                Next
                Dim INDEX As Integer = ExternalLoadConnection.ReturnIndexFromJointName(o.Items, v.Name)
                If INDEX >= 0 Then
                    MY_JOINT.CopyTo(False, o.Items(INDEX))
                Else
                    MY_JOINT.GetNextTag()
                    o.Items.Add(MY_JOINT)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Opens the model in Robot through its COM API, regenerates and calculates it, then reads
        ''' the reactions for each supported node in each load case. Unlike the SAP2000 and ETABS
        ''' readers, any failure after the executable check closes the project and returns Nothing
        ''' instead of rethrowing.
        ''' </summary>
        Public Shared Function RobotGetBaseReactionsNew(ByRef fname As String) As List(Of JointReactionDataSAP)
            Dim finMASS As New List(Of JointReactionDataSAP)

            ' --- Configuration ---
            Dim ATTACHTONEWINSTANCE As Boolean = False
            Dim RUNFIRST As Boolean = False
            Dim RobotEXe As String = ROBOT_EXE_LOCATION
            If Not My.Computer.FileSystem.FileExists(RobotEXe) Then Return Nothing

            ' --- Variables ---
            Dim RobotObject As RobotOM.RobotApplication = Nothing
            Try
                Dim filepath As String = fname
                ' Both flags are False, so a new RobotApplication is created directly.
                If ATTACHTONEWINSTANCE Then
                    Try
                        RobotObject = CreateObject("Robot.Application")
                    Catch ex As Exception
                        Return Nothing
                    End Try
                Else
                    If RUNFIRST Then
                        Try
                            RobotObject = CreateObject("Robot.Application")
                        Catch ex As Exception
                            Return Nothing
                        End Try
                    Else
                        Try
                            RobotObject = New RobotOM.RobotApplication
                        Catch ex As Exception
                            Return Nothing
                        End Try
                    End If
                End If
                RobotObject.Interactive = 0
                RobotObject.Visible = 0
                Dim ro_struct As RobotOM.IRobotStructure = RobotObject.Project.Structure
                RobotObject.Project.Open(filepath)
                RobotObject.Project.CalcEngine.GenerationParams.GenerateNodes_BarsAndFiniteElems = True
                'ensure recalculation
                RobotObject.Project.CalcEngine.AutoGenerateModel = True
                RobotObject.Project.CalcEngine.GenerateModel()
                RobotObject.Project.CalcEngine.UseStatusWindow = True
                RobotObject.Project.CalcEngine.Calculate()
                Dim oProjectPrefs As RobotOM.RobotProjectPreferences = RobotObject.Project.Preferences
                Dim ForceUnit, StructureDimensionUnit, MomentUnit As RobotOM.IRobotUnitData
                ForceUnit = oProjectPrefs.Units.Get(RobotOM.IRobotUnitType.I_UT_FORCE)
                StructureDimensionUnit = oProjectPrefs.Units.Get(RobotOM.IRobotUnitType.I_UT_STRUCTURE_DIMENSION)
                MomentUnit = oProjectPrefs.Units.Get(RobotOM.IRobotUnitType.I_UT_MOMENT)
                Dim forceConversion As Double = 1
                Dim lengthConversion As Double = 1
                Dim momentConversion As Double = 1
                'define unit conversion
                Select Case MOD_3D_Project.Project3D.GeneralInfo.UnitSystem
                    Case 1 ' KIP, in - US Units
                        If ForceUnit.Name.ToString.ToLower = "kip" Then forceConversion = 1 / 4448.2216152605
                        'in this case length is always in inches
                        If MomentUnit.Name.ToString.ToLower = "kip" Then momentConversion = 1 / 1355.81794833587

                    Case Else
                        forceConversion = 0.001
                        momentConversion = 0.001
                        If MOD_3D_Project.Project3D.GeneralInfo.UnitSystem > 2 Then
                            Dim c1 As UnitConversion = DetermineUnitConvertor(2, MOD_3D_Project.Project3D.GeneralInfo.UnitSystem)
                            forceConversion = forceConversion * c1.F
                            momentConversion = momentConversion * c1.M
                        End If
                End Select
                'set node data
                Dim nodes As RobotOM.IRobotCollection
                nodes = ro_struct.Nodes.GetAll()
                Dim cases As RobotOM.IRobotCaseCollection
                cases = ro_struct.Cases.GetAll()
                ' Get all cases as strings list
                Dim caseNames As New List(Of String)
                ' Case names are collected in collection order. Their 1-based position, incase, is
                ' later passed to the reaction server as the case number.
                For e As Integer = 1 To cases.Count
                    Dim oc As RobotOM.IRobotCase = cases.Get(e)
                    caseNames.Add(oc.Name)
                Next
                Dim incase As Integer = 0
                finMASS = New List(Of JointReactionDataSAP)
                ' Only nodes with IsCalc False whose support has a non-zero RZ become joints, and
                ' each is named by its node number. An error while reading a node's support skips
                ' that node.
                For i As Integer = 1 To nodes.Count
                    Dim robotNode As RobotOM.IRobotNode = nodes.Get(i)
                    If robotNode.IsCalc = False Then
                        Try
                            Dim currentSupport As RobotNodeSupportData = robotNode.GetCalcSupport
                            If currentSupport IsNot Nothing Then
                                If currentSupport.RZ <> 0 Then
                                    Dim reactionCase As New JointReactionDataSAP
                                    reactionCase.Name = robotNode.Number.ToString
                                    reactionCase.X = robotNode.X * lengthConversion
                                    reactionCase.Y = robotNode.Y * lengthConversion
                                    reactionCase.Z = robotNode.Z * lengthConversion
                                    finMASS.Add(reactionCase)
                                End If
                            End If
                        Catch ex As Exception
                            Continue For
                        End Try
                    End If
                Next
                incase = 0
                For Each xLoadCase In caseNames
                    incase = incase + 1
                    'now I recover all reactions
                    For Each v1 In finMASS
                        Try
                            ' ValueEx receives the node number parsed back from the joint name.
                            ' Any error for one node and case is ignored, and that result is left
                            ' out.
                            Dim jntRea As RobotReactionData = (DirectCast(
                                    ro_struct.Results.Nodes.Reactions,
                                    RobotOM.IRobotReactionServer).ValueEx(System.Convert.ToInt32(v1.Name), incase, 1))
                            If jntRea IsNot Nothing Then
                                Dim reactionCaseMatch As New JointResultsSap
                                reactionCaseMatch.LoadCase = xLoadCase
                                reactionCaseMatch.IsActive = True
                                reactionCaseMatch.FX = jntRea.FX * forceConversion
                                reactionCaseMatch.FY = jntRea.FY * forceConversion
                                reactionCaseMatch.FZ = jntRea.FZ * forceConversion
                                reactionCaseMatch.MX = jntRea.MX * momentConversion
                                reactionCaseMatch.MY = jntRea.MY * momentConversion
                                reactionCaseMatch.MZ = jntRea.MZ * momentConversion
                                ' Fixed step values are stored with every Robot result.
                                reactionCaseMatch.StepNum = "0"
                                reactionCaseMatch.StepTyp = "Max"
                                If reactionCaseMatch.IsZERO = False Then v1.RES.Add(reactionCaseMatch)
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                Next
                RobotObject.Project.Close()
                RobotObject = Nothing
            Catch ex As Exception
                ' After any failure the project is closed if the application exists, and Nothing
                ' is returned.
                If Not RobotObject Is Nothing Then
                    Try
                        RobotObject.Project.Close()
                        RobotObject = Nothing
                    Catch ex2 As Exception
                    End Try
                End If
                Return Nothing
            End Try

            ' Walked backwards so that removing nodes without results does not shift entries still
            ' to be checked.
            For i As Integer = finMASS.Count - 1 To 0 Step -1
                If finMASS(i).RES.Count = 0 Then
                    finMASS.RemoveAt(i)
                End If
            Next
            Return finMASS
        End Function
        ''' <summary>
        ''' Sets all three factors to 1 regardless of the preferences passed in;
        ''' RobotGetBaseReactionsNew computes its own factors instead of calling this.
        ''' </summary>
        Public Shared Sub SetConversionsRobot(ByRef convL As Double, ByRef convF As Double, ByRef convM As Double, ByRef robotPrefs As RobotOM.IRobotProjectPreferences, ByRef MyI As ProjectInformation)
            convL = 1
            convF = 1
            convM = 1
        End Sub

    End Class
    ''' <summary>
    ''' One joint read from SAP2000 or Robot: its name, its coordinates after conversion, and its
    ''' non-zero results, one per load case.
    ''' </summary>
    Public Class JointReactionDataSAP
        Public Name As String
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public RES As New List(Of JointResultsSap)
    End Class
    ''' <summary>
    ''' Reaction of one joint for one load case, already scaled by the reader's conversion factors.
    ''' </summary>
    Public Class JointResultsSap
        Public LoadCase As String
        Public IsActive As Boolean = True
        Public FX As Double
        Public FY As Double
        Public FZ As Double
        Public MX As Double
        Public MY As Double
        Public MZ As Double
        Public StepNum As String
        Public StepTyp As String
        ''' <summary>
        ''' True only when all six components are exactly 0, so any tiny non-zero value counts as a
        ''' result.
        ''' </summary>
        Public Function IsZERO() As Boolean
            If Math.Abs(FX) + Math.Abs(FY) + Math.Abs(FZ) + Math.Abs(MX) + Math.Abs(MY) + Math.Abs(MZ) = 0 Then
                Return True
            Else
                Return False
            End If
        End Function
    End Class

End Module
