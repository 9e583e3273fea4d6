''' <summary>
''' Holds a slab placed in a staged 3D model, together with the module-level routine that removes
''' one from a list. The slab takes its outline either from a perimeter of its own (Type 0) or from
''' a hosted surface's perimeter (Type 1). It takes its elevation either from a design-section
''' support or from a user Z with an alignment offset. A Boolean array keyed by stage index records
''' whether the slab is active, and stages past its end reuse the last entry. That array is grown,
''' shrunk and shifted through the stage methods, and it is saved with the rest of the slab by the
''' XML writer and reader pair or loaded from older delimited text.
''' </summary>
Module MOD_Slabs3D
    Public Class Slab3D
        Public Name As String
        Public Tag As String
        Public Type As Integer
        Public SL_Index As Integer
        Public DS_Index As Integer
        Public SUR_Index As Integer
        Public PER_Index As Integer
        Public SP_Index As Integer
        Public ACT_SUR As Boolean ' TRUE IF THE SURFACE HOSTED BY THE SLAB IS ACTIVE
        Public UserZ As Boolean
        Public Z As Double
        Public RelateToDS As Boolean
        Public AutoSupZ As Boolean
        Public Allign As Integer = 1
        Public Zoff As Double
        Public UserActive As Boolean
        ''' <summary>
        ''' One entry per stage index; GetActiveState and ReturnActive treat every stage beyond the
        ''' upper bound as having the last entry's value.
        ''' </summary>
        Public IsActive() As Boolean
        Public IsBaseSlab As Boolean
        ''' <summary>
        ''' Takes one of the four ConnectionType_ constants below; it starts as pinned.
        ''' </summary>
        Public ConnectionType As Integer = ConnectionType_Pinned
        Public Const ConnectionType_Pinned As Integer = 0
        Public Const ConnectionType_Fixed As Integer = 1
        Public Const ConnectionType_Partial As Integer = 2
        Public Const ConnectionType_NotConnected As Integer = 3
        ''' <summary>
        ''' Starts at 1; only Copy and the XML read and write touch it in this class.
        ''' </summary>
        Public ConnectionPartial As Double = 1
        ''' <summary>
        ''' Takes VerticalConnectionFixed or VerticalConnectionfree.
        ''' </summary>
        Public VerticalConnection As Integer = VerticalConnectionFixed
        Public Const VerticalConnectionFixed As Integer = 0
        Public Const VerticalConnectionfree As Integer = 1
        ''' <summary>
        ''' Starts at -1; it is read and written with the XML and copied, and nothing else in this
        ''' class uses it.
        ''' </summary>
        Public SealAfterStage As Integer = -1

        Public Cuts As New List(Of SectionForExtraction) 'UTILIZZATI PER LO SCAVO

        Public MyAreaLoads As New List(Of WallAreaLoad3D)
        Public MyLoadGroups As New List(Of LoadGroup)
        Public MyLinearLoads As New List(Of LinearLoad)
        Public ModelAsVolumeElement As Boolean = False 'INSERIRE COME SLAB O COME VOLUME?

        Public Sub New()
        End Sub
        ''' <summary>
        ''' Name and Tag start as a single space. When OptionSetTag is set, the tag is drawn from
        ''' the project counter, which SetTag advances.
        ''' </summary>
        Public Sub New(OptionSetTag As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Name = " "
            Tag = " "
            If OptionSetTag Then SetTag(P3.CounterNextSlab3D)
        End Sub
        ''' <summary>
        ''' NextTag is ByRef so the caller's counter moves on. For example, 7 gives the tag
        ''' "SLAB3DD_7" and leaves the counter at 8.
        ''' </summary>
        Public Sub SetTag(ByRef NextTag As Integer)
            'IMPOSTO I TAG
            Tag = "SLAB3DD_" & NextTag
            NextTag += 1
        End Sub

        ''' <summary>
        ''' Returns True for every stage when no stage data exists. Otherwise the stage index is
        ''' clamped to the last entry. With IsActive = {False, True}, stage 5 reads index 1 and
        ''' returns True.
        ''' </summary>
        Public Function GetActiveState(ByRef MyN As Integer) As Boolean
            If IsActive Is Nothing Then Return True
            Dim md As Integer = IsActive.GetUpperBound(0)
            md = Math.Min(MyN, md)
            Return IsActive(md)
        End Function
        ''' <summary>
        ''' Scans stages 0 to nMAX through GetActiveState, so clamping applies and a slab with no
        ''' stage data gives 0. It returns -1 when none of those stages is active.
        ''' </summary>
        Public Function GetFirstActiveStage(ByRef nMAX As Integer) As Integer
            For j As Integer = 0 To nMAX
                If GetActiveState(j) Then Return j
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Looks for deactivation only from the first active stage onward. With {False, True, True,
        ''' False} and nMAX 5, the first active stage is 1 and the result is 3. A slab never active,
        ''' or never switched off before nMAX, gives -1.
        ''' </summary>
        Public Function GetFirstDeactivatedStage(ByRef nMAX As Integer) As Integer
            Dim ist1 = GetFirstActiveStage(nMAX)
            If ist1 < 0 Then Return -1
            For j As Integer = ist1 To nMAX
                If GetActiveState(j) = False Then Return j
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Sets stages iST1 through iST2 to val. If iST1 &gt; iST2, the loop does nothing.
        ''' </summary>
        Public Sub SetActiveState(ByRef iST1 As Integer, ByRef iST2 As Integer, ByRef val As Boolean)
            ' With no stage data the slab starts from one active entry, as GetActiveState reads it.
            If IsActive Is Nothing Then IsActive = New Boolean() {True}
            Try
                Dim MAXia As Integer = IsActive.GetUpperBound(0)
                ' Grows the array to the larger index and fills the new slots with the old last
                ' value, so the stages that are not set keep the clamped state GetActiveState
                ' already reported. For example, {True} with stages 2 to 3 set to False becomes
                ' {True, True, False, False}.
                If MAXia < Math.Max(iST1, iST2) Then
                    Dim newMAX = Math.Max(iST1, iST2)
                    ReDim Preserve IsActive(newMAX)
                    If MAXia >= 0 Then
                        For j As Integer = MAXia To newMAX
                            IsActive(j) = IsActive(MAXia)
                        Next
                    End If
                End If

            Catch ex As Exception

            End Try
            ' A negative index raises an exception, which is caught here. Entries written before
            ' that point keep their new value.
            Try
                For j As Integer = iST1 To iST2
                    IsActive(j) = val
                Next
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Each slab's ID attribute is its position in the list, starting at 0, converted to text
        ''' when it is passed to the string parameter.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of Slab3D))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "list")

            Dim cont As Integer = -1
            For Each s As Slab3D In L
                cont += 1
                s.WriteToXML(wn, "Slab3D", cont)
            Next
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears L first, so the list holds only what the XML contains. Child nodes with any other
        ''' local name are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of Slab3D))
            L.Clear()

            For Each node As Xml.XmlNode In wn
                Select Case node.LocalName
                    Case "Slab3D"
                        Dim s As New Slab3D
                        s.ReadXML(node.ChildNodes)
                        L.Add(s)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Numeric and Boolean fields are turned into text by implicit conversion, and ReadXML
        ''' converts them back. Element names must stay in step with the Case labels there.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("Name", Name)
            wn.WriteElementString("Tag", Tag)
            wn.WriteElementString("Type", Type)
            wn.WriteElementString("SL_Index", SL_Index)
            wn.WriteElementString("DS_Index", DS_Index)
            wn.WriteElementString("SUR_Index", SUR_Index)
            wn.WriteElementString("PER_Index", PER_Index)
            wn.WriteElementString("SP_Index", SP_Index)
            wn.WriteElementString("ACT_SUR", ACT_SUR)
            wn.WriteElementString("UserZ", UserZ)
            wn.WriteElementString("Z", Z)
            wn.WriteElementString("RelateToDS", RelateToDS)
            wn.WriteElementString("AutoSupZ", AutoSupZ)
            wn.WriteElementString("Allign", Allign)
            wn.WriteElementString("Zoff", Zoff)
            wn.WriteElementString("UserActive", UserActive)
            ' The stage array goes through the shared helper so ReadXML can restore it with
            ' ReadBooleanArrayFromXML.
            WriteBooleanArrayToXM(wn, "IsActive", IsActive, "array")
            wn.WriteElementString("IsBaseSlab", IsBaseSlab)

            wn.WriteElementString("ConnectionType", ConnectionType)
            wn.WriteElementString("ConnectionPartial", ConnectionPartial)
            wn.WriteElementString("SealAfterStage", SealAfterStage)
            wn.WriteElementString("VerticalConnection", VerticalConnection)
            wn.WriteElementString("ModelAsVolumeElement", ModelAsVolumeElement)

            ' Lists that are Nothing produce no element, and ReadXML then leaves the default empty
            ' list in place.
            If Cuts IsNot Nothing Then SectionForExtraction.WriteXMLlist(wn, Cuts, "Cuts")

            If MyAreaLoads IsNot Nothing Then WallAreaLoad3D.WriteXMLlist(wn, "MyAreaLoads", MyAreaLoads)
            If MyLinearLoads IsNot Nothing Then LinearLoad.WriteXMLlist(wn, "MyLinearLoads", MyLinearLoads)
            If MyLoadGroups IsNot Nothing Then LoadGroup.WriteXMLlist(wn, "MyLoadGroups", MyLoadGroups)

            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Each child is matched by name, so element order does not matter. A missing element
        ''' leaves the field at its constructor default, so older files still load, and unknown
        ''' names are ignored.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each node As Xml.XmlNode In wn
                Select Case node.LocalName
                    Case "Name" : Name = node.InnerText
                    Case "Tag" : Tag = node.InnerText
                    Case "Type" : Type = node.InnerText
                    Case "SL_Index" : SL_Index = node.InnerText
                    Case "DS_Index" : DS_Index = node.InnerText
                    Case "SUR_Index" : SUR_Index = node.InnerText
                    Case "PER_Index" : PER_Index = node.InnerText
                    Case "SP_Index" : SP_Index = node.InnerText
                    Case "ACT_SUR" : ACT_SUR = node.InnerText
                    Case "UserZ" : UserZ = node.InnerText
                    Case "Z" : Z = node.InnerText
                    Case "RelateToDS" : RelateToDS = node.InnerText
                    Case "AutoSupZ" : AutoSupZ = node.InnerText
                    Case "Allign" : Allign = node.InnerText
                    Case "Zoff" : Zoff = node.InnerText
                    Case "UserActive" : UserActive = node.InnerText
                    Case "IsActive" : ReadBooleanArrayFromXML(node, IsActive)
                    Case "IsBaseSlab" : IsBaseSlab = node.InnerText

                    Case "ConnectionType" : ConnectionType = node.InnerText
                    Case "ConnectionPartial" : ConnectionPartial = node.InnerText
                    Case "SealAfterStage" : SealAfterStage = node.InnerText
                    Case "VerticalConnection" : VerticalConnection = node.InnerText

                    Case "Cuts" : SectionForExtraction.ReadXMLlist(node.ChildNodes, Cuts)
                    Case "MyAreaLoads" : WallAreaLoad3D.ReadXMLlist(node.ChildNodes, MyAreaLoads)
                    Case "ModelAsVolumeElement" : ModelAsVolumeElement = node.InnerText
                    Case "MyLinearLoads" : LinearLoad.ReadXMLlist(node.ChildNodes, MyLinearLoads)
                    Case "MyLoadGroups" : LoadGroup.ReadXMLlist(node.ChildNodes, MyLoadGroups)
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Copies this slab into A2. The stage array is copied element by element and each list is
        ''' rebuilt through its CloneList, so A2 does not share these arrays or lists with the
        ''' source. The tag moves only when OptionCopyTag is set, which lets a duplicate keep its
        ''' own identity.
        ''' </summary>
        Public Sub Copy(ByRef A2 As Slab3D, ByRef OptionCopyTag As Boolean)
            A2.Name = Name
            If OptionCopyTag Then A2.Tag = Tag

            Dim mdb As Integer
            ' GetUpperBound throws when IsActive is Nothing. That case is mapped to -1 so A2 ends
            ' up with no stage data either.
            Try
                mdb = IsActive.GetUpperBound(0)
            Catch ex As Exception
                mdb = -1
            End Try
            If mdb >= 0 Then
                ReDim Preserve A2.IsActive(mdb)

                For j As Integer = 0 To mdb
                    A2.IsActive(j) = IsActive(j)
                Next
            Else
                Try
                    A2.IsActive = Nothing
                Catch ex As Exception

                End Try
            End If
            A2.Type = Type
            A2.SL_Index = SL_Index
            A2.DS_Index = DS_Index
            A2.SUR_Index = SUR_Index
            A2.PER_Index = PER_Index
            A2.SP_Index = SP_Index
            A2.ACT_SUR = ACT_SUR
            A2.UserZ = UserZ
            A2.Z = Z
            A2.RelateToDS = RelateToDS
            A2.AutoSupZ = AutoSupZ
            A2.Allign = Allign
            A2.Zoff = Zoff
            A2.UserActive = UserActive
            A2.IsBaseSlab = IsBaseSlab

            A2.ConnectionPartial = ConnectionPartial
            A2.ConnectionType = ConnectionType

            A2.SealAfterStage = SealAfterStage
            A2.VerticalConnection = VerticalConnection

            A2.Cuts = SectionForExtraction.CloneList(Cuts)
            A2.MyAreaLoads = WallAreaLoad3D.CloneList(MyAreaLoads)
            A2.ModelAsVolumeElement = ModelAsVolumeElement
            A2.MyLinearLoads = LinearLoad.CloneList(MyLinearLoads)
            A2.MyLoadGroups = LoadGroup.CloneList(MyLoadGroups)
        End Sub
        ''' <summary>
        ''' Draws the outline in light gray, and in a translucent version (alpha 100) when the slab
        ''' is inactive at the project's current stage. Type 0 draws the slab's own perimeter, and
        ''' Type 1 draws the perimeter of the surface it hosts. Each excavation cut whose outer item
        ''' is active at that stage is then drawn over it in white with a black outline. Any error
        ''' stops the drawing without being reported.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Graphics, ByRef NN As List(Of MOD_NodeClass.NODE), ByRef NV As List(Of Mod_Math.NODE_VAR), ByRef PER As List(Of MOD_Perimeters3D.Perimeter3D), ByRef SUR3D As List(Of MOD_Surfaces3D.Surface3D), ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef SCLP As Double)
            Try
                Dim col As Color = Color.LightGray
                Dim st As Integer = MOD_3D_Project.Project3D.StageNumber
                If Not GetActiveState(st) Then col = Color.FromArgb(100, col)

                Select Case Type
                    Case 0 : PER(PER_Index).DrawPlan(g, NN, NV, MyG, MyI, Xo, Yo, SCLP, col, 0)
                    Case 1 : PER(SUR3D(SUR_Index).iPER).DrawPlan(g, NN, NV, MyG, MyI, Xo, Yo, SCLP, col, 0)
                End Select
                For Each csct As SectionForExtraction In Cuts
                    If csct.outer.ReturnItemStageCondition(st).ReturnIsActiveState(False) Then
                        MOD_3D_ProjectDraw.ProjectPlanDraw.DrawPerimeterLined3Dplan(csct.outer.PER, Pens.Black, Brushes.White, g, MyG, Xo, Yo)
                    End If
                Next
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Resolves the outline the same way DrawPlan does. It returns Nothing for any other Type
        ''' or a bad index.
        ''' </summary>
        Public Function ReturnDrawPerimeter(ByRef P3 As MOD_3D_Project.Project3D_Deep) As MOD_Perimeters3D.Perimeter3D
            Try
                Select Case Type
                    Case 0 : Return P3.Perimeters3D(PER_Index)
                    Case 1 : Return P3.Perimeters3D(P3.Surfaces3D(SUR_Index).iPER)
                End Select
            Catch ex As Exception

            End Try
            Return Nothing
        End Function
        ''' <summary>
        ''' Lists the stored stage indices whose entry is True. When ExtendToNstages is nonzero and
        ''' the last entry is True, the indices up to Nstages are added as well, matching the
        ''' clamping rule. For example, {False, True, True} with Nstages 4 gives 1, 2, 3, 4.
        ''' </summary>
        Public Function ReturnListOfActiveStages(Optional ByVal ExtendToNstages As Integer = 0, Optional ByVal Nstages As Integer = 0) As List(Of Integer)
            Dim MyL As New List(Of Integer)
            If IsActive Is Nothing Then Return MyL
            For j = 0 To IsActive.GetUpperBound(0)
                If IsActive(j) Then MyL.Add(j)
            Next
            If ExtendToNstages = 0 Then Return MyL
            Dim MAXa = IsActive.GetUpperBound(0)
            If IsActive(MAXa) = False Then Return MyL
            If Nstages <= MAXa Then Return MyL

            For j As Integer = MAXa + 1 To Nstages
                MyL.Add(j)
            Next
            Return MyL
        End Function
        ''' <summary>
        ''' Parses fields from e starting at position n. After each field, n moves past the field
        ''' and one separator character, or past the two-character vbNewLine at a line end, so n
        ''' ends just after this slab's data for the next reader. A missing separator makes IndexOf
        ''' return -1 and Substring throw.
        ''' </summary>
        Public Sub StringToSlab3D(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)

            Dim a, P1 As Integer
            Dim txt As String

            a = e.IndexOf(DIVS, n) : txt = e.Substring(n, a - n) : Name = txt : n += txt.Length + 1

            a = e.IndexOf(DIVS, n) : txt = e.Substring(n, a - n) : DS_Index = txt : n += txt.Length + 1
            a = e.IndexOf(DIVS, n) : txt = e.Substring(n, a - n) : SL_Index = txt : n += txt.Length + 1
            a = e.IndexOf(DIVS, n) : txt = e.Substring(n, a - n) : PER_Index = txt : n += txt.Length + 1
            a = e.IndexOf(DIVS, n) : txt = e.Substring(n, a - n) : ACT_SUR = txt : n += txt.Length + 1
            a = e.IndexOf(DIVS, n) : txt = e.Substring(n, a - n) : Allign = txt : n += txt.Length + 1
            a = e.IndexOf(DIVS, n) : txt = e.Substring(n, a - n) : AutoSupZ = txt : n += txt.Length + 1
            a = e.IndexOf(DIVS, n) : txt = e.Substring(n, a - n) : RelateToDS = txt : n += txt.Length + 1
            a = e.IndexOf(DIVS, n) : txt = e.Substring(n, a - n) : SUR_Index = txt : n += txt.Length + 1
            a = e.IndexOf(DIVS, n) : txt = e.Substring(n, a - n) : Type = txt : n += txt.Length + 1
            a = e.IndexOf(DIVS, n) : txt = e.Substring(n, a - n) : UserZ = txt : n += txt.Length + 1
            a = e.IndexOf(DIVS, n) : txt = e.Substring(n, a - n) : Z = txt : n += txt.Length + 1
            a = e.IndexOf(vbNewLine, n) : txt = e.Substring(n, a - n) : Zoff = txt : n += txt.Length + 2

            ' Files older than version 8.067 have no support index or user-active flag, so both
            ' take fixed values.
            If MyVER >= 8.067 Then
                a = e.IndexOf(DIVS, n) : txt = e.Substring(n, a - n) : SP_Index = txt : n += txt.Length + 1
                a = e.IndexOf(vbNewLine, n) : txt = e.Substring(n, a - n) : UserActive = txt : n += txt.Length + 2
            Else
                SP_Index = 0
                UserActive = False
            End If

            Dim n1 As Integer
            ' This line holds the upper bound of the stage array, followed by one line per entry.
            ' A negative bound still leaves a single-entry array.
            a = e.IndexOf(vbNewLine, n) : txt = e.Substring(n, a - n) : n1 = txt : n += txt.Length + 2
            If n1 >= 0 Then
                ReDim IsActive(n1)
                For P1 = 0 To n1
                    a = e.IndexOf(vbNewLine, n) : txt = e.Substring(n, a - n) : IsActive(P1) = txt : n += txt.Length + 2
                Next
            Else
                ReDim IsActive(0)
            End If

            ' Before version 18.12 the text holds no tag, so a new one is drawn from the project
            ' counter.
            If MyVER >= 18.12 Then
                Tag = GetTextToCharNew(e, n, ControlChars.Cr)
            Else
                MOD_3D_Project.Project3D.SetNextSlab3DTag(Me, MOD_3D_Project.Project3D.CounterNextSlab3D)
            End If
        End Sub
        ''' <summary>
        ''' Returns the top Z. If DS_Index is past the design-section array, it returns Z as stored.
        ''' When linked to a design section with SP_Index &gt;= 0, it uses that support's Z, with
        ''' the index clamped to the last support (SP_Index 5 with three supports reads support 2).
        ''' Otherwise, when UserZ is set, it adds an offset to Z by Allign: 0 adds Zoff, 2 adds H/2
        ''' and 3 adds H. For example, Z 10 with scaled H 0.4 and Allign 2 gives 10.2. In every
        ''' other case the result stays 0.
        ''' </summary>
        Public Function GetTopElevation(ByRef SUR As List(Of MOD_Surfaces3D.Surface3D), ByRef DS() As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            Dim iPER As Integer
            Dim ZA As Double
            Dim curScale = P3.GeneralInfo.ConvDX
            Select Case Type
                Case 0 : iPER = PER_Index
                Case 1 : iPER = SUR(SUR_Index).iPER
            End Select
            ' H of the referenced slab entry is multiplied by ConvDX before any use, so the
            ' offsets are in project length units.
            Dim H = P3.Slabs(SL_Index).H * curScale
            Dim dsi As Integer = DS_Index
            Dim Sup As Integer = SP_Index

            If dsi > DS.GetUpperBound(0) Then
                Return Z
            Else

                If RelateToDS And SP_Index >= 0 Then
                    If Not DS(dsi).Supports Is Nothing Then
                        Sup = Math.Min(Sup, DS(dsi).Supports.Count - 1)
                        ZA = DS(dsi).Supports(Sup).Z
                    End If
                Else
                    'ESAMINO LE ELEVAZIONI INSERITE MANUALMENTE
                    Dim GoOn As Boolean
                    If UserZ Then GoOn = True
                    If GoOn Then
                        ZA = Z
                        Select Case Allign
                            Case 0 : ZA += Zoff
                            Case 2 : ZA += H / 2
                            Case 3 : ZA += H
                        End Select
                    End If

                End If
            End If
            Return ZA
        End Function
        ''' <summary>
        ''' Subtracts the same scaled H from the top, so a top of 10.2 with H 0.4 gives 9.8.
        ''' </summary>
        Public Function GetBottomElevation(ByRef SUR As List(Of MOD_Surfaces3D.Surface3D), ByRef DS() As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            Dim ZA As Double = GetTopElevation(SUR, DS, P3)
            Dim H = P3.Slabs(SL_Index).H * P3.GeneralInfo.ConvDX
            Return ZA - H
        End Function
        ''' <summary>
        ''' The midpoint of top and bottom, which is 10.0 in the example above. It computes the top
        ''' twice, once directly and once inside GetBottomElevation.
        ''' </summary>
        Public Function GetCenterElevation(ByRef SUR As List(Of MOD_Surfaces3D.Surface3D), ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            Dim z1 As Double = GetTopElevation(SUR, P3.DesignSections, P3)
            Dim Z2 As Double = GetBottomElevation(SUR, P3.DesignSections, P3)
            Return 0.5 * (Z2 + z1)
        End Function
        ''' <summary>
        ''' Runs after design section nDES is deleted. Slabs on it move to its parent, or are
        ''' removed when the parent lookup returns nDES itself. Slabs on higher indices shift down
        ''' by one, so deleting 2 turns 3 into 2. Walking backward keeps RemoveAt from skipping the
        ''' next slab.
        ''' </summary>
        Public Shared Sub RemoveOrMatchDSitemsForDeletedDS(ByRef nDES As Integer, ByRef S3 As List(Of Slab3D), ByRef DS() As MOD_DesignSection.DesignSection)
            Dim PDS = MOD_DesignSection.GetMyDSparent(DS, nDES)
            For i As Integer = S3.Count - 1 To 0 Step -1
                Dim s As Slab3D = S3(i)
                If s.DS_Index = nDES Then
                    If PDS <> nDES Then
                        s.DS_Index = PDS
                    Else
                        S3.RemoveAt(i)
                    End If
                ElseIf s.DS_Index > nDES Then
                    s.DS_Index -= 1
                End If
            Next
        End Sub
        ''' <summary>
        ''' Area of the slab's own perimeter. It stays 0 when PER_Index is negative or the lookup
        ''' fails.
        ''' </summary>
        Public Function GetArea(ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            Dim A As Double
            Try
                If PER_Index >= 0 Then
                    A = P3.Perimeters3D(PER_Index).ReturnArea(P3.NODES, P3.NODES_VAR, 0)
                End If
            Catch ex As Exception

            End Try
            Return A
        End Function
        ''' <summary>
        ''' That perimeter's area multiplied by the scaled H. Any error leaves whatever value was
        ''' reached before it.
        ''' </summary>
        Public Function GetVolume(ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            Dim V As Double
            Try
                If PER_Index >= 0 Then
                    V = P3.Perimeters3D(PER_Index).ReturnArea(P3.NODES, P3.NODES_VAR, 0)
                End If
                V *= P3.Slabs(SL_Index).H * P3.GeneralInfo.ConvDX
            Catch ex As Exception
            End Try
            Return V
        End Function
        ''' <summary>
        ''' Finds slabs active at stage MyN that touch a wall segment. ItemCoord is the segment top,
        ''' andRadWall its direction in radians and Lwall its length downward. Each match adds an
        ''' elevation to ELS.
        ''' </summary>
        Public Shared Function ReturnListOfAttachedSlabsToWallSegment(ByRef MyN As Integer, ByRef L As List(Of Slab3D), ByRef ItemCoord As MOD_NodeClass.NODE, ByVal andRadWall As Double, ByRef Lwall As Double, ByRef CheckExistEL As Boolean, ByRef ELS As List(Of Double), ByRef P3 As MOD_3D_Project.Project3D_Deep) As List(Of Slab3D)

            Dim MyL As New List(Of Slab3D)

            ' Two probe points sit 0.25 to either side, perpendicular to the wall direction. A
            ' slab counts as attached when its perimeter contains either one, so a slab on either
            ' face of the wall is found.
            Dim OFS = 0.25
            Dim XY1, XY2 As New MOD_NodeClass.NODE(False)
            XY1 = ItemCoord.Clone(False)
            XY2 = ItemCoord.Clone(False)
            Mod_Math.OffSetNode(XY1, OFS, andRadWall - Math.PI / 2, 0)
            Mod_Math.OffSetNode(XY2, OFS, andRadWall + Math.PI / 2, 0)
            For Each s As Slab3D In L
                If s.ReturnActive(MyN) Then
                    Dim ZT = s.GetTopElevation(P3.Surfaces3D, P3.DesignSections, P3)
                    Dim ZB = s.GetBottomElevation(P3.Surfaces3D, P3.DesignSections, P3)
                    ' The slab's span from bottom to top must overlap the wall's span from
                    ' ItemCoord.Z - Lwall to ItemCoord.Z.
                    If ZB <= ItemCoord.Z And ZT >= ItemCoord.Z - Lwall Then
                        Select Case s.Type
                            Case Slab3D.ConnectionType_Pinned

                                Dim IsInside As Boolean = False
                                Dim pd As MOD_Perimeters3D.Perimeter3D = P3.Perimeters3D(s.PER_Index)
                                If pd.PointIsWithinPerimeter(P3.NODES, P3.NODES_VAR, XY1.X, XY1.Y) Then
                                    IsInside = True
                                ElseIf pd.PointIsWithinPerimeter(P3.NODES, P3.NODES_VAR, XY2.X, XY2.Y) Then
                                    IsInside = True
                                End If
                                If IsInside Then
                                    ' The recorded elevation is capped at the wall top. With
                                    ' CheckExistEL set, an elevation is added only if ELS does not
                                    ' already hold it.
                                    Dim EL As Double = Math.Min(s.Z, ItemCoord.Z)
                                    If CheckExistEL Then
                                        If Not ELS.Contains(EL) Then ELS.Add(EL)
                                    Else
                                        ELS.Add(EL)
                                        MyL.Add(s)
                                    End If
                                End If
                        End Select
                    End If
                End If
            Next

            Return MyL
        End Function
        ''' <summary>
        ''' Uses the same clamping as GetActiveState but reads IsActive directly, so it expects
        ''' stage data to exist.
        ''' </summary>
        Public Function ReturnActive(ByRef MyN As Integer) As Boolean
            Dim maxa = IsActive.GetUpperBound(0)
            maxa = Math.Min(MyN, maxa)
            Return IsActive(maxa)
        End Function
        ''' <summary>
        ''' Linear search that returns the first slab whose tag matches exactly, or Nothing.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef ST3 As List(Of Slab3D), ByRef ValTag As String) As Slab3D
            For Each a As Slab3D In ST3
                If a.Tag = ValTag Then Return a
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Same match as ReturnFromTag, but returns the position, or -1.
        ''' </summary>
        Public Shared Function ReturnIndexFromTag(ByRef ST3 As List(Of Slab3D), ByRef ValTag As String) As Integer
            Dim CND As Integer = -1
            For Each a As Slab3D In ST3
                CND += 1
                If a.Tag = ValTag Then Return CND
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Resizes the array to nSTMAX and fills new stages with the previous last value. {False,
        ''' True} with nSTMAX 4 becomes {False, True, True, True, True}. A smaller nSTMAX trims the
        ''' array.
        ''' </summary>
        Public Sub AddStage(ByRef nSTMAX As Integer)
            Dim cur = IsActive.GetUpperBound(0)
            ReDim Preserve IsActive(nSTMAX)
            If cur >= 0 Then
                For K = cur + 1 To nSTMAX
                    IsActive(K) = IsActive(cur)
                Next
            End If
        End Sub
        Public Shared Sub AddStage(ByRef nSTMAX As Integer, ByRef L As List(Of Slab3D))
            If L Is Nothing Then Exit Sub
            For Each s As Slab3D In L
                s.AddStage(nSTMAX)
            Next
        End Sub
        ''' <summary>
        ''' Keeps at least one entry and ignores indices outside the array, so a slab never loses
        ''' all its stage data here.
        ''' </summary>
        Public Sub DeleteStage(ByRef MyN As Integer)
            Dim maxa = IsActive.GetUpperBound(0)
            If maxa = 0 Then Exit Sub
            If MyN < 0 Or MyN > maxa Then Exit Sub
            Array_RemoveItem(IsActive, MyN)
        End Sub
        Public Shared Sub DeleteStage(ByRef MyN As Integer, ByRef L As List(Of Slab3D))
            If L Is Nothing Then Exit Sub
            For Each s As Slab3D In L
                s.DeleteStage(MyN)
            Next
        End Sub
        Public Shared Sub InsertStage(ByRef MyN As Integer, ByRef nSTMAX As Integer, ByRef L As List(Of Slab3D))
            If L Is Nothing Then Exit Sub
            For Each s As Slab3D In L
                s.InsertStage(MyN, nSTMAX)
            Next
        End Sub
        ''' <summary>
        ''' First pads the array to nSTMAX. Only the first AddStage call changes anything and the
        ''' later calls repeat the same size. It then passes the entry at MyN as the value to insert
        ''' at position MyN.
        ''' </summary>
        Public Sub InsertStage(ByRef MyN As Integer, ByRef nSTMAX As Integer)
            Dim md = IsActive.GetUpperBound(0)
            If md < nSTMAX Then
                For K = md + 1 To nSTMAX
                    AddStage(nSTMAX)
                Next
            End If
            Array_InsertPoint(IsActive, IsActive(MyN), MyN)
        End Sub

        ''' <summary>
        ''' Z and Zoff are lengths, so they are scaled by the length factor. The area loads and cuts
        ''' convert themselves, and the linear loads and load groups are not passed the factor here.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As UnitConversion, DoRound As Boolean)
            Z *= u.L
            Zoff *= u.L

            If MyAreaLoads IsNot Nothing Then
                For Each ld In MyAreaLoads
                    ld.ModifyUnits(u, DoRound)
                Next
            End If
            If Cuts IsNot Nothing Then
                For Each c In Cuts
                    c.ModifyUnits(u, DoRound)
                Next
            End If

        End Sub
        ''' <summary>
        ''' New groups are named from the current count. With two groups the new one is "LG3",
        ''' because + binds tighter than &amp;.
        ''' </summary>
        Public Sub AddLoadGroup()
            Dim l As New LoadGroup
            Dim nl = MyLoadGroups.Count

            l.Name = "LG" & nl + 1
            MyLoadGroups.Add(l)
        End Sub
        ''' <summary>
        ''' Unlike GetFirstActiveStage, this checks only the stored entries and returns -1 when
        ''' there is no stage data.
        ''' </summary>
        Public Function GetFirstActive() As Integer
            Dim ia As Integer
            If IsActive Is Nothing Then Return -1
            For ia = 0 To IsActive.GetUpperBound(0)
                If IsActive(ia) Then Return ia
            Next
            Return -1
        End Function
    End Class

    ''' <summary>
    ''' An index outside the list raises an exception that is caught, so the list stays unchanged.
    ''' </summary>
    Public Sub Delete_Slab3D(ByRef A3D As List(Of Slab3D), ByRef n As Integer)
        Try
            A3D.RemoveAt(n)
        Catch ex As Exception

        End Try
    End Sub
End Module
