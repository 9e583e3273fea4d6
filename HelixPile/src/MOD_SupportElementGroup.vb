' Holds named groups of support elements and carries them through cloning, XML save and load,
' plan-view hit testing and stage edits. It then condenses the results of the elements whose Type
' is 4, which the code counts as piles, into string tables for reports. One shared counter
' supplies each generated group tag; WriteXMLlist stores it ahead of the groups and ReadXMLlist
' restores it, so tags made after a load keep counting from the saved value. Stage and activity
' calls are passed on to each element. The Nmin/Nmax box that SetDrawLimits rebuilds from element
' start nodes after ReadXML is what IsWithinViewLimits tests. The table builders size a
' two-dimensional array whose first index is the field and second the row, put headers in row 0,
' and let the Populate methods fill one row per group or per pile.
Imports System.Math
Imports MathNet.Numerics
Module MOD_SupportElementGroup

    ''' <summary>
    ''' Items may mix element types; every result and table method here looks only at elements whose
    ''' Type is 4, and the other types only take part in selection, stage forwarding, bounds and
    ''' XML.
    ''' </summary>
    Public Class SupportElementGroup

        ''' <summary>
        ''' Written as field 0 of every summary row, so a group's rows in the reports are identified
        ''' by this text.
        ''' </summary>
        Public Name As String
        ''' <summary>
        ''' Matched by exact string comparison in ReturnFromTag; when generated it has the form
        ''' "SUPELEMGROUP_" followed by the shared counter value.
        ''' </summary>
        Public TAG As String
        ''' <summary>
        ''' Every stage, selection, bounds and result method iterates this list in order, so list
        ''' position is also the element index reported in PairItemSelection.Index2 and in the
        ''' per-pile table labels.
        ''' </summary>
        Public Items As New List(Of SupportElement)

        ''' <summary>
        ''' Starts at CAT_NOT_DEFINED (0), is stored as an integer in XML, and is the only value
        ''' ReturnListFromCategoryMatch filters on; CAT_PIN_PILES is 1.
        ''' </summary>
        Public CATEGORY As Integer = CAT_NOT_DEFINED
        Public Const CAT_NOT_DEFINED = 0
        Public Const CAT_PIN_PILES = 1

        ''' <summary>
        ''' With the default False, TAG stays unset and no counter value is used, which suits
        ''' ReadXML, where TAG comes from the file; True draws a fresh tag.
        ''' </summary>
        Sub New(Optional OptSetTag As Boolean = False)
            If OptSetTag = True Then
                TAG = GetNextTag()
            End If
        End Sub

        ''' <summary>
        ''' OptCloneTag False gives the copy a new tag from the shared counter; True keeps the same
        ''' TAG. The same flag is passed to each element's CopyTo, and each element is copied into a
        ''' newly created SupportElement, so the clone's Items list holds its own element objects.
        ''' </summary>
        Public Function Clone(OptCloneTag As Boolean) As SupportElementGroup
            Clone = New SupportElementGroup
            If OptCloneTag = False Then
                Clone.TAG = GetNextTag()
            Else
                Clone.TAG = TAG
            End If
            Clone.Name = Name
            Clone.CATEGORY = CATEGORY
            For Each [ME] In Items
                Dim tmpSE As New SupportElement
                [ME].CopyTo(tmpSE, OptCloneTag)
                Clone.Items.Add(tmpSE)
            Next
        End Function
        ''' <summary>
        ''' Uses Clone(True), so every group in the new list keeps its original TAG and tag lookups
        ''' on the copy find the matching groups; L is only read despite ByRef.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of SupportElementGroup)) As List(Of SupportElementGroup)
            CloneList = New List(Of SupportElementGroup)
            For Each [ME] In L
                CloneList.Add([ME].Clone(True))
            Next
        End Function


        ''' <summary>
        ''' Shared by all groups and starting at -1, so the first tag drawn is "SUPELEMGROUP_0". The
        ''' value is saved and restored with the list XML; e.g. a saved value of 4 makes the next
        ''' tag after loading "SUPELEMGROUP_5".
        ''' </summary>
        Public Shared NextItemTagCounter As Integer = -1
        ''' <summary>
        ''' Increments before building the string, so each call uses up a number even if the tag is
        ''' later overwritten or discarded.
        ''' </summary>
        Public Function GetNextTag() As String
            NextItemTagCounter = NextItemTagCounter + 1
            Return "SUPELEMGROUP_" & CStr(NextItemTagCounter)
        End Function
        ''' <summary>
        ''' Linear scan in list order; with duplicate tags the first group wins, and Nothing comes
        ''' back when nothing matches.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef ST3 As List(Of SupportElementGroup), ByRef ValTag As String) As SupportElementGroup
            For Each O In ST3
                If O.TAG = ValTag Then Return O
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' The counter element is written before the groups, and each group element gets the same
        ''' ID attribute as the list element.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of SupportElementGroup), ByRef ID As String, Optional GENNAME As String = "SupportElementGroupList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            ' The integer counter is passed where a string is expected and relies on VB's implicit
            ' conversion to text.
            w.WriteElementString("NextItemTagCounter", NextItemTagCounter)
            Dim Pos As Integer = -1
            For Each O In L
                Pos = Pos + 1
                O.WriteToXML(w, ID, "SupportElementGroup")
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' L is replaced by a new list, which is why it is ByRef; children are dispatched on
        ''' LocalName, and any other element names are ignored.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of SupportElementGroup))
            L = New List(Of SupportElementGroup)
            For Each XN As Xml.XmlNode In wn
                Select Case XN.LocalName
                    ' Overwrites the shared counter for all groups; CInt throws if the text is not
                    ' a number.
                    Case "NextItemTagCounter" : NextItemTagCounter = CInt(XN.InnerText)
                    Case "SupportElementGroup"
                        ' Created without a tag draw, because ReadXML below sets TAG from the
                        ' stored text.
                        Dim newPun As New SupportElementGroup
                        newPun.ReadXML(XN.ChildNodes)
                        L.Add(newPun)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes Name, TAG and CATEGORY, then each element with its zero-based position in Items
        ''' as the element's own ID.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String, Optional GENNAME As String = "SupportElementGroup")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("TAG", TAG)
            ' CATEGORY is an Integer and is turned into text by implicit conversion, which CInt in
            ' ReadXML reverses.
            w.WriteElementString("CATEGORY", CATEGORY)
            Dim Pos As Integer = -1
            For Each O In Items
                Pos = Pos + 1
                O.WriteToXML(w, Pos)
            Next
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            ' Clearing first means reading into an existing group replaces its elements instead of
            ' appending to them; Name, TAG or CATEGORY absent from the XML keep their current
            ' values.
            Items.Clear()
            For Each XN As Xml.XmlNode In wn
                Select Case XN.LocalName
                    Case "Name" : Name = XN.InnerText
                    Case "TAG" : TAG = XN.InnerText
                    Case "CATEGORY" : CATEGORY = CInt(XN.InnerText)
                    Case "SupportElement"
                        Dim O As New SupportElement
                        O.ReadFromXML(XN.ChildNodes)
                        Items.Add(O)
                End Select
            Next
            ' Rebuilds the plan bounds from the loaded start nodes so that view checks right after
            ' loading use the new elements.
            SetDrawLimits()
        End Sub

        ''' <summary>
        ''' Plan-view bounding box of the elements' start nodes, only X and Y; IsWithinViewLimits
        ''' reads these and treats all four coordinates being zero as not yet computed.
        ''' </summary>
        Public Nmin As New MOD_NodeClass.NODE(False)
        Public Nmax As New MOD_NodeClass.NODE(False)
        ''' <summary>
        ''' Takes the min and max of StartNode X and Y over all elements. Example: start nodes (2,
        ''' 5) and (-1, 3) give Nmin = (-1, 3) and Nmax = (2, 5). An empty group gets a fixed box
        ''' from -1 to 1 on both axes.
        ''' </summary>
        Public Sub SetDrawLimits()
            If Items.Count = 0 Then
                Nmin.X = -1
                Nmax.X = 1
                Nmin.Y = -1
                Nmax.Y = 1
            Else
                ' Starting from the first element's node, rather than from zero, keeps an
                ' all-positive or all-negative layout from being pulled out to the origin.
                Nmin = Items(0).StartNode.Clone(False)
                Nmax = Items(0).StartNode.Clone(False)
                For Each O In Items
                    Nmin.X = Min(Nmin.X, O.StartNode.X)
                    Nmin.Y = Min(Nmin.Y, O.StartNode.Y)
                    Nmax.X = Max(Nmax.X, O.StartNode.X)
                    Nmax.Y = Max(Nmax.Y, O.StartNode.Y)
                Next
            End If
        End Sub

        ''' <summary>
        ''' A single stage is passed to the elements as a range whose first and last stage are both
        ''' MyN.
        ''' </summary>
        Public Sub SetActive(ByRef MyN As Integer, ByRef val As Boolean)
            For Each o In Items
                o.SetActive(MyN, MyN, val)
            Next
        End Sub
        Public Sub SetActive(ByRef MyN1 As Integer, ByRef MyN2 As Integer, ByRef val As Boolean)
            For Each o In Items
                o.SetActive(MyN1, MyN2, val)
            Next
        End Sub


        ''' <summary>
        ''' Box-overlap test against the view window: the group is hidden only when its box lies
        ''' completely past one edge. Touching edges count as visible. Example: Nmax.X = 3 and view
        ''' Xmin = 5 gives False.
        ''' </summary>
        Public Function IsWithinViewLimits(ByRef MyG As GraphSetting) As Boolean
            If Items.Count > 0 Then
                ' An all-zero box on a non-empty group is taken as never computed and rebuilt
                ' here; a group whose nodes really all sit at the origin is simply rebuilt each
                ' time.
                If Nmax.X = 0 And Nmin.X = 0 And Nmax.Y = 0 And Nmin.Y = 0 Then SetDrawLimits()
            End If
            If Nmax.X < MyG.Xmin Then Return False
            If Nmax.Y < MyG.Ymin Then Return False
            If Nmin.X > MyG.Xmax Then Return False
            If Nmin.Y > MyG.Ymax Then Return False
            Return True
        End Function
        ''' <summary>
        ''' An index outside Items raises in RemoveAt, is caught, and leaves the list unchanged;
        ''' Nmin and Nmax are not recomputed here.
        ''' </summary>
        Public Sub DeleteItem(ByRef n As Integer)
            Try
                Items.RemoveAt(n)
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Hit test at screen point MyX, MyY that also rewrites selection. Each visited element is
        ''' marked selected when hit and unselected when missed, and ChangeHasOccured turns True on
        ''' any flip. It is never set back to False here, so the caller must reset it. Each hit is
        ''' returned as (group index, element index).
        ''' </summary>
        Public Shared Function ReturnDetectedItemList(ByRef MyX As Integer,
                                                                ByRef MyY As Integer,
                                                                ByRef o As List(Of SupportElementGroup),
                                                                 ByRef ChangeHasOccured As Boolean,
                                                                 ByRef OptLimitTo1stSelected As Boolean,
                                                                  ByRef UseLimitView As Boolean,
                                                                 ByRef LVIEW As List(Of Integer)) As List(Of PairItemSelection)
            ' A null or empty group list returns Nothing rather than an empty list, so callers
            ' must check for Nothing before iterating.
            If o Is Nothing Then Return Nothing
            If o.Count = 0 Then Return Nothing
            ReturnDetectedItemList = New List(Of PairItemSelection)
            ' With UseLimitView only the groups whose indices appear in LVIEW are visited, and all
            ' other groups keep their current selection flags.
            If UseLimitView = True Then
                ' LVIEW values index o directly, so each must be between 0 and o.Count - 1 or the
                ' access throws; a repeated index visits the same group twice.
                For Each i In LVIEW
                    If o(i).Items.Count > 0 Then
                        For j = 0 To o(i).Items.Count - 1
                            If o(i).Items(j).MyDetect.IsDetected(MyX, MyY) = True Then
                                If o(i).Items(j).MyDetect.IsSelected = False Then
                                    ChangeHasOccured = True
                                End If
                                o(i).Items(j).MyDetect.IsSelected = True
                                Dim newP As New PairItemSelection With {.Index1 = i, .Index2 = j}
                                ReturnDetectedItemList.Add(newP)
                                ' Returning at the first hit leaves every later element unvisited,
                                ' so any that were selected before stay selected. Example:
                                ' elements 0 and 1 both hit give only (i, 0), and element 1 keeps
                                ' its old flag.
                                If OptLimitTo1stSelected = True Then
                                    Exit Function
                                End If
                            Else
                                If o(i).Items(j).MyDetect.IsSelected = True Then
                                    ChangeHasOccured = True
                                End If
                                o(i).Items(j).MyDetect.IsSelected = False
                            End If
                        Next
                    End If
                Next
            Else
                ' Without a view limit every group is visited in list order, so hits come back
                ' sorted by group and then by element.
                For i = 0 To o.Count - 1
                    If o(i).Items.Count > 0 Then
                        For j = 0 To o(i).Items.Count - 1
                            If o(i).Items(j).MyDetect.IsDetected(MyX, MyY) = True Then
                                If o(i).Items(j).MyDetect.IsSelected = False Then
                                    ChangeHasOccured = True
                                End If
                                o(i).Items(j).MyDetect.IsSelected = True
                                Dim newP As New PairItemSelection With {.Index1 = i, .Index2 = j}
                                ReturnDetectedItemList.Add(newP)
                                If OptLimitTo1stSelected = True Then
                                    Exit Function
                                End If
                            Else
                                If o(i).Items(j).MyDetect.IsSelected = True Then
                                    ChangeHasOccured = True
                                End If
                                o(i).Items(j).MyDetect.IsSelected = False
                            End If
                        Next
                    End If
                Next
            End If

        End Function
        Public Sub AddStage(ByRef nSTMAX As Integer)
            For Each it In Items
                it.AddStage(nSTMAX)
            Next
        End Sub
        ''' <summary>
        ''' A Nothing list is ignored; otherwise each group forwards nSTMAX to all its elements.
        ''' </summary>
        Public Shared Sub AddStage(ByRef nSTMAX As Integer, ByRef L As List(Of SupportElementGroup))
            If L Is Nothing Then Exit Sub
            For Each I In L
                I.AddStage(nSTMAX)
            Next
        End Sub
        ''' <summary>
        ''' Unlike the shared AddStage, there is no Nothing check here, so L must be a list.
        ''' </summary>
        Public Shared Sub DeleteStage(ByRef MyN As Integer, ByRef L As List(Of SupportElementGroup))
            For Each I In L
                I.DeleteStage(MyN)
            Next
        End Sub
        Public Sub DeleteStage(ByRef MyN As Integer)
            For Each MyItem In Items
                ' The second argument is each element's own last StageInput index, so elements
                ' with different stage counts each get their own upper bound.
                MyItem.DeleteStage(MyN, MyItem.StageInput.Count - 1)
            Next
        End Sub
        Public Sub InsertStage(ByRef MyN As Integer)
            For Each it In Items
                it.InsertStage(MyN)
            Next
        End Sub
        ''' <summary>
        ''' No Nothing check; each group forwards the same stage index to all of its elements.
        ''' </summary>
        Public Shared Sub InsertStage(ByRef MyN As Integer, ByRef L As List(Of SupportElementGroup))
            For Each it In L
                it.InsertStage(MyN)
            Next
        End Sub

#Region "RES"
        ''' <summary>
        ''' Returns Nothing for a null or empty input, otherwise a new list, possibly empty, that
        ''' holds the same group objects, not copies.
        ''' </summary>
        Public Shared Function ReturnListFromCategoryMatch(ByRef L As List(Of SupportElementGroup), ByRef CAT_TO_MATCH As Integer) As List(Of SupportElementGroup)
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            ReturnListFromCategoryMatch = New List(Of SupportElementGroup)
            For Each o In L
                If o.CATEGORY = CAT_TO_MATCH Then ReturnListFromCategoryMatch.Add(o)
            Next
        End Function
        ''' <summary>
        ''' A Nothing list is ignored, and each group then resets the detailed section of its Type 4
        ''' elements against P3.
        ''' </summary>
        Public Shared Sub ResetDetailedSection(ByRef L As List(Of SupportElementGroup), ByRef P3 As Project3D_Deep)
            If L Is Nothing Then Exit Sub
            For Each O In L
                O.ResetDetailedSection(P3)
            Next
        End Sub
        Public Sub ResetDetailedSection(ByRef P3 As Project3D_Deep)
            For Each Me1 In Items
                ' Only Type 4 elements own a MyPile to reset; other types fall through the Select
                ' untouched.
                Select Case Me1.Type
                    Case 4
                        Me1.MyPile.ResetDetailedSection(P3)

                End Select
            Next
        End Sub


        ''' <summary>
        ''' Searches groups in list order and returns the first element whose tag matches in any
        ''' group, or Nothing; L must not be Nothing.
        ''' </summary>
        Public Shared Function ReturnSupportElementFromTag(ByRef L As List(Of SupportElementGroup), ByRef TAG_TO_MATCH As String) As SupportElement
            For Each O In L
                Dim X As SupportElement = SupportElement.ReturnFromTag(O.Items, TAG_TO_MATCH)
                If X IsNot Nothing Then Return X
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Scale value for drawing plan reactions at stage MyN, taken from active Type 4 elements
        ''' only. Each pile's value is its bottom shear resultant plus a quarter of the absolute axial
        ''' component, and the largest of these is kept. Example:
        ''' VBOT_XX = 3 and VBOT_YY = 4 give 5; with the cosine of the angle equal to 1 and Paxial =
        ''' -20, the value becomes 5 + 0.25 × 20 = 10. Returns 0 when no active pile has results.
        ''' </summary>
        Public Shared Function ReturnPlanReactScaleGetVmax(ByRef MyN As Integer, ByRef L As List(Of SupportElementGroup)) As Double
            ReturnPlanReactScaleGetVmax = 0
            For Each SEG In L
                For Each SEL In SEG.Items
                    If SEL.IsActive(MyN) = True Then
                        Select Case SEL.Type
                            Case 4
                                If SEL.MyRes.StressPoints IsNot Nothing Then
                                    ' Clamps the stage to the last stored stress point, so a stage
                                    ' past the computed results uses the last one. Example: MyN =
                                    ' 7 with upper bound 4 gives Np = 4. An empty array has upper
                                    ' bound -1, so the pile is skipped.
                                    Dim Np As Integer = Min(MyN, SEL.MyRes.StressPoints.GetUpperBound(0))
                                    If Np >= 0 Then
                                        ' Only the first entry of PYpileRES at that stress point
                                        ' is read for both shear components and the axial force.
                                        Dim VMAX As Double = Math.Sqrt((SEL.MyRes.StressPoints(Np).PYpileRES(0).VBOT_XX) ^ 2 + (SEL.MyRes.StressPoints(Np).PYpileRES(0).VBOT_YY) ^ 2)
                                        Dim Fsection As Double = 0.25
                                        ' Because the running value starts at 0 and only grows
                                        ' through Max, the function can never return a negative
                                        ' scale.
                                        ReturnPlanReactScaleGetVmax = Max(ReturnPlanReactScaleGetVmax, VMAX + Fsection * Math.Abs(Math.Cos(Mod_Math.RAD(SEL.MyPile.MyPile.Angle)) * SEL.MyRes.StressPoints(Np).PYpileRES(0).Paxial))
                                    End If
                                End If
                        End Select
                    End If
                Next
            Next
        End Function


#End Region


#Region "TABLES"
        ''' <summary>
        ''' Thin public entry point; all the work is in the private _Table function below.
        ''' </summary>
        Public Shared Function CreateTableForSummaryAllStagesPiles(ByRef L As List(Of SupportElementGroup), ByRef MyI As ProjectInformation) As String(,)
            Return CreateTableForSummaryAllStagesPiles_Table(L, MyI)
        End Function
        ' CreateTableForSummaryAllStagesPiles(i, j) = v in the body indexes the table held in the local CreateTableForSummaryAllStagesPiles.
        Private Shared Function CreateTableForSummaryAllStagesPiles_Table(ByRef L As List(Of SupportElementGroup), ByRef MyI As ProjectInformation) As String(,)
            Dim CreateTableForSummaryAllStagesPiles As String(,)
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            ' Counts groups having at least one Type 4 element, starting from -1 so it ends at
            ' count - 1. The array bound Npile + 1 then gives one header column plus one per such
            ' group. Example: 3 groups, 2 with piles, give Npile = 1 and columns 0 to 2.
            Dim Npile As Integer = -1
            For Each O In L
                If O.GetNumberOfPiles > 0 Then
                    Npile = Npile + 1
                End If
            Next
            ' Returns Nothing when no group contains a Type 4 element, so no header-only table is
            ' ever produced.
            If Npile < 0 Then Return Nothing
            CreateTableForSummaryAllStagesPiles = New String(11, Npile + 1) {}

            Dim I As Integer = 0
            CreateTableForSummaryAllStagesPiles(0, I) = "Group"
            CreateTableForSummaryAllStagesPiles(1, I) = "Piles"
            CreateTableForSummaryAllStagesPiles(2, I) = "Fmax (" & MyI.UnitF & ")"
            CreateTableForSummaryAllStagesPiles(3, I) = "Fmax.comp (" & MyI.UnitF & ")"
            CreateTableForSummaryAllStagesPiles(4, I) = "Fmax.Tens (" & MyI.UnitF & ")"

            CreateTableForSummaryAllStagesPiles(5, I) = "Mmax.xx (" & MyI.UnitM & ")"
            CreateTableForSummaryAllStagesPiles(6, I) = "Mmax.yy (" & MyI.UnitM & ")"
            CreateTableForSummaryAllStagesPiles(7, I) = "Mmax (" & MyI.UnitM & ")"

            CreateTableForSummaryAllStagesPiles(8, I) = "Dxy.max (" & MyI.UnitD & ")"
            CreateTableForSummaryAllStagesPiles(9, I) = "Dz.max (" & MyI.UnitD & ")"

            CreateTableForSummaryAllStagesPiles(10, I) = "Vmax (" & MyI.UnitF & ")"

            CreateTableForSummaryAllStagesPiles(11, I) = "STR.max"

            ' The same GetNumberOfPiles > 0 test as the counting loop keeps the rows written equal
            ' to the rows allocated.
            For Each O In L
                If O.GetNumberOfPiles > 0 Then
                    I = I + 1
                    O.PopulatePileSummaryTableRow(CreateTableForSummaryAllStagesPiles, I, MyI)
                End If
            Next

            Return CreateTableForSummaryAllStagesPiles
        End Function
        ''' <summary>
        ''' Fills row i with the whole-run envelope values of this group's Type 4 elements, each
        ''' rounded to the project's digit setting for its kind, while STR is rounded to 3 decimals.
        ''' Field 1 gets the pile count through implicit conversion to text.
        ''' </summary>
        Public Sub PopulatePileSummaryTableRow(ByRef s As String(,), ByRef i As Integer, ByRef MyI As ProjectInformation)
            s(0, i) = Name

            Dim Np As Integer = GetNumberOfPiles()
            s(1, i) = GetNumberOfPiles()
            If Np < 0 Then
                For j As Integer = 2 To s.GetUpperBound(0)
                    s(j, i) = " "
                Next
                Exit Sub
            End If
            s(2, i) = CStr(Math.Round(GetMaxPileReaction, MyI.RoundF))
            s(3, i) = CStr(Math.Round(GetMaxPileReactionCompression, MyI.RoundF))
            s(4, i) = CStr(Math.Round(GetMaxPileReactionTension, MyI.RoundF))

            s(5, i) = CStr(Math.Round(GetMaxPileMomentXX, MyI.RoundM))
            s(6, i) = CStr(Math.Round(GetMaxPileMomentYY, MyI.RoundM))
            s(7, i) = CStr(Math.Round(GetMaxPileMomentCOMB, MyI.RoundM))

            s(8, i) = CStr(Math.Round(GetMaxPileDXY, MyI.RoundDX))
            ' Field 9 is the signed extreme settlement from GetMaxReportedDZ, so it can be
            ' negative when uplift is larger.
            s(9, i) = CStr(Math.Round(GetMaxReportedDZ, MyI.RoundDX))

            s(10, i) = CStr(Math.Round(GetMaxPileShear, MyI.RoundDX))
            s(11, i) = CStr(Math.Round(GetMaxPileSTR, 3))


        End Sub
        ''' <summary>
        ''' Same field layout as the envelope row above, but every value is taken at stage MyN
        ''' through the stage overloads.
        ''' </summary>
        Public Sub PopulatePileSummaryTableRow(ByRef s As String(,), ByRef i As Integer, ByRef MyI As ProjectInformation, ByRef MyN As Integer)
            s(0, i) = Name

            Dim Np As Integer = GetNumberOfPiles()
            s(1, i) = GetNumberOfPiles()
            If Np < 0 Then
                For j As Integer = 2 To s.GetUpperBound(0)
                    s(j, i) = " "
                Next
                Exit Sub
            End If
            s(2, i) = CStr(Math.Round(GetMaxPileReaction(MyN), MyI.RoundF))
            s(3, i) = CStr(Math.Round(GetMaxPileReactionCompression(MyN), MyI.RoundF))
            s(4, i) = CStr(Math.Round(GetMaxPileReactionTension(MyN), MyI.RoundF))

            s(5, i) = CStr(Math.Round(GetMaxPileMomentXX(MyN), MyI.RoundM))
            s(6, i) = CStr(Math.Round(GetMaxPileMomentYY(MyN), MyI.RoundM))
            s(7, i) = CStr(Math.Round(GetMaxPileMomentCOMB(MyN), MyI.RoundM))

            s(8, i) = CStr(Math.Round(GetMaxPileDXY(MyN), MyI.RoundDX))
            s(9, i) = CStr(Math.Round(GetMaxReportedDZ(MyN), MyI.RoundDX))

            s(10, i) = CStr(Math.Round(GetMaxPileShear(MyN), MyI.RoundDX))
            s(11, i) = CStr(Math.Round(GetMaxPileSTR(MyN), 3))


        End Sub
        ''' <summary>
        ''' Thin public entry point; the table for stage MyN is built by the private _Table function
        ''' below.
        ''' </summary>
        Public Shared Function CreateTableForSummaryAllPilesForStage(ByRef L As List(Of SupportElementGroup), ByRef MyI As ProjectInformation, ByRef MyN As Integer) As String(,)
            Return CreateTableForSummaryAllPilesForStage_Table(L, MyI, MyN)
        End Function
        ' CreateTableForSummaryAllPilesForStage(i, j) = v in the body indexes the table held in the local CreateTableForSummaryAllPilesForStage.
        Private Shared Function CreateTableForSummaryAllPilesForStage_Table(ByRef L As List(Of SupportElementGroup), ByRef MyI As ProjectInformation, ByRef MyN As Integer) As String(,)
            Dim CreateTableForSummaryAllPilesForStage As String(,)
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            ' Same sizing as the all-stage group table: one row per group with at least one Type 4
            ' element, plus the header row; Nothing when there is none.
            Dim Npile As Integer = -1
            For Each O In L
                If O.GetNumberOfPiles > 0 Then
                    Npile = Npile + 1
                End If
            Next
            If Npile < 0 Then Return Nothing
            CreateTableForSummaryAllPilesForStage = New String(11, Npile + 1) {}

            Dim I As Integer = 0
            CreateTableForSummaryAllPilesForStage(0, I) = "Group"
            CreateTableForSummaryAllPilesForStage(1, I) = "Piles"
            CreateTableForSummaryAllPilesForStage(2, I) = "Fmax (" & MyI.UnitF & ")"
            CreateTableForSummaryAllPilesForStage(3, I) = "Fmax.comp (" & MyI.UnitF & ")"
            CreateTableForSummaryAllPilesForStage(4, I) = "Fmax.Tens (" & MyI.UnitF & ")"

            CreateTableForSummaryAllPilesForStage(5, I) = "Mmax.xx (" & MyI.UnitM & ")"
            CreateTableForSummaryAllPilesForStage(6, I) = "Mmax.yy (" & MyI.UnitM & ")"
            CreateTableForSummaryAllPilesForStage(7, I) = "Mmax (" & MyI.UnitM & ")"

            CreateTableForSummaryAllPilesForStage(8, I) = "Dxy.max (" & MyI.UnitD & ")"
            CreateTableForSummaryAllPilesForStage(9, I) = "Dz.max (" & MyI.UnitD & ")"

            CreateTableForSummaryAllPilesForStage(10, I) = "Vmax (" & MyI.UnitF & ")"

            CreateTableForSummaryAllPilesForStage(11, I) = "STR.max"

            For Each O In L
                If O.GetNumberOfPiles > 0 Then
                    I = I + 1
                    ' The stage index is passed through unchanged, so each row shows that group's
                    ' maxima for stage MyN only.
                    O.PopulatePileSummaryTableRow(CreateTableForSummaryAllPilesForStage, I, MyI, MyN)
                End If
            Next
            Return CreateTableForSummaryAllPilesForStage
        End Function

        ''' <summary>
        ''' Counts elements with Type 4; always 0 or more, and 0 for an empty group.
        ''' </summary>
        Public Function GetNumberOfPiles() As Integer
            GetNumberOfPiles = 0
            For Each SE In Items
                If SE.Type = 4 Then GetNumberOfPiles = GetNumberOfPiles + 1
            Next
        End Function

        ''' <summary>
        ''' Largest absolute value of Rmax and Rmin over the group's Type 4 elements. Example: Rmax
        ''' 120 and Rmin -150 give 150. Starting at 0 makes the result never negative.
        ''' </summary>
        Public Function GetMaxPileReaction() As Double
            GetMaxPileReaction = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileReaction = Math.Max(Math.Abs(SE.MyRes.Rmax), GetMaxPileReaction)
                    GetMaxPileReaction = Math.Max(Math.Abs(SE.MyRes.Rmin), GetMaxPileReaction)
                End If
            Next
        End Function
        ''' <summary>
        ''' Fx at the stage is compared as signed, FxTension by absolute size. Example: Fx 80 and
        ''' FxTension -95 give 95. A negative Fx alone gives 0.
        ''' </summary>
        Public Function GetMaxPileReaction(ByRef MyN As Integer) As Double
            GetMaxPileReaction = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileReaction = Math.Max(SE.MyRes.Fx(MyN), GetMaxPileReaction)
                    GetMaxPileReaction = Math.Max(Math.Abs(SE.MyRes.FxTension(MyN)), GetMaxPileReaction)
                End If
            Next
        End Function

        ''' <summary>
        ''' Largest FmaxComp among Type 4 elements; if all are negative, or there are none, the
        ''' result stays 0.
        ''' </summary>
        Public Function GetMaxPileReactionCompression() As Double
            GetMaxPileReactionCompression = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileReactionCompression = Math.Max(SE.MyRes.FmaxComp, GetMaxPileReactionCompression)
                End If
            Next
        End Function
        ''' <summary>
        ''' Largest signed Fx at stage MyN, with 0 as the floor.
        ''' </summary>
        Public Function GetMaxPileReactionCompression(ByRef MyN As Integer) As Double
            GetMaxPileReactionCompression = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileReactionCompression = Math.Max(SE.MyRes.Fx(MyN), GetMaxPileReactionCompression)
                End If
            Next
        End Function
        ''' <summary>
        ''' Largest FmaxTension among Type 4 elements, starting at 0, so the all-stage value can
        ''' only be 0 or above.
        ''' </summary>
        Public Function GetMaxPileReactionTension() As Double
            GetMaxPileReactionTension = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileReactionTension = Math.Max(SE.MyRes.FmaxTension, GetMaxPileReactionTension)
                End If
            Next
        End Function
        ''' <summary>
        ''' Uses Min, so the result is the most negative FxTension at the stage and never above 0.
        ''' Example: -40 and -70 give -70, and positive values give 0. It therefore differs in sign
        ''' from the all-stage overload.
        ''' </summary>
        Public Function GetMaxPileReactionTension(ByRef MyN As Integer) As Double
            GetMaxPileReactionTension = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileReactionTension = Math.Min(SE.MyRes.FxTension(MyN), GetMaxPileReactionTension)
                End If
            Next
        End Function


        ''' <summary>
        ''' Largest Mxmax among Type 4 elements, with 0 as the floor; the stage overloads below
        ''' follow the same pattern through the per-stage accessors.
        ''' </summary>
        Public Function GetMaxPileMomentXX() As Double
            GetMaxPileMomentXX = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileMomentXX = Math.Max(SE.MyRes.Mxmax, GetMaxPileMomentXX)
                End If
            Next
        End Function
        Public Function GetMaxPileMomentXX(ByRef MyN As Integer) As Double
            GetMaxPileMomentXX = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileMomentXX = Math.Max(SE.MyRes.GetMaxAbsMomentXX(MyN), GetMaxPileMomentXX)
                End If
            Next
        End Function
        Public Function GetMaxPileMomentYY() As Double
            GetMaxPileMomentYY = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileMomentYY = Math.Max(SE.MyRes.Mymax, GetMaxPileMomentYY)
                End If
            Next
        End Function
        Public Function GetMaxPileMomentYY(ByRef MyN As Integer) As Double
            GetMaxPileMomentYY = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileMomentYY = Math.Max(SE.MyRes.GetMaxAbsMomentYY(MyN), GetMaxPileMomentYY)
                End If
            Next
        End Function
        ''' <summary>
        ''' Combined moment envelope: the largest McombMax, not a combination of the XX and YY
        ''' maxima above.
        ''' </summary>
        Public Function GetMaxPileMomentCOMB() As Double
            GetMaxPileMomentCOMB = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileMomentCOMB = Math.Max(SE.MyRes.McombMax, GetMaxPileMomentCOMB)
                End If
            Next
        End Function
        Public Function GetMaxPileMomentCOMB(ByRef MyN As Integer) As Double
            GetMaxPileMomentCOMB = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileMomentCOMB = Math.Max(SE.MyRes.GetMaxAbsMomentComb(MyN), GetMaxPileMomentCOMB)
                End If
            Next
        End Function


        ''' <summary>
        ''' The parameterless GetMaxAbsShearXY gives each element's envelope shear, and the stage
        ''' overload below asks for stage MyN.
        ''' </summary>
        Public Function GetMaxPileShear() As Double
            GetMaxPileShear = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileShear = Math.Max(SE.MyRes.GetMaxAbsShearXY, GetMaxPileShear)
                End If
            Next
        End Function
        Public Function GetMaxPileShear(ByRef MyN As Integer) As Double
            GetMaxPileShear = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileShear = Math.Max(SE.MyRes.GetMaxAbsShearXY(MyN), GetMaxPileShear)
                End If
            Next
        End Function
        Public Function GetMaxPileDXY() As Double
            GetMaxPileDXY = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileDXY = Math.Max(SE.MyRes.DxyMAX, GetMaxPileDXY)
                End If
            Next
        End Function
        Public Function GetMaxPileDXY(ByRef MyN As Integer) As Double
            GetMaxPileDXY = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileDXY = Math.Max(SE.MyRes.GetMaxAbsDxy(MyN), GetMaxPileDXY)
                End If
            Next
        End Function
        ''' <summary>
        ''' Largest DzMax with a floor of 0, so a group that only moves in the negative direction
        ''' reports 0 here; GetMinPileDZ covers that side.
        ''' </summary>
        Public Function GetMaxPileDZ() As Double
            GetMaxPileDZ = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileDZ = Math.Max(SE.MyRes.DzMax, GetMaxPileDZ)
                End If
            Next
        End Function

        Public Function GetMaxPileDZ(ByRef MyN As Integer) As Double
            GetMaxPileDZ = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileDZ = Math.Max(SE.MyRes.GetMaxDz(MyN), GetMaxPileDZ)
                End If
            Next
        End Function

        ''' <summary>
        ''' Mirror of GetMaxPileDZ: Min starting from 0 gives the most negative DzMin, never above
        ''' 0.
        ''' </summary>
        Public Function GetMinPileDZ() As Double
            GetMinPileDZ = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMinPileDZ = Math.Min(SE.MyRes.DzMin, GetMinPileDZ)
                End If
            Next
        End Function
        Public Function GetMinPileDZ(ByRef MyN As Integer) As Double
            GetMinPileDZ = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMinPileDZ = Math.Min(SE.MyRes.GetMinDz(MyN), GetMinPileDZ)
                End If
            Next
        End Function
        ''' <summary>
        ''' Returns whichever extreme has the larger magnitude, keeping its sign, and a tie goes to
        ''' the positive value. Example: min -12 and max 8 give -12, and min -5 and max 5 give 5.
        ''' </summary>
        Public Function GetMaxReportedDZ() As Double
            Dim DzMIN As Double = GetMinPileDZ()
            Dim DzMAX As Double = GetMaxPileDZ()
            If Math.Abs(DzMIN) > DzMAX Then Return DzMIN
            Return DzMAX
        End Function
        ''' <summary>
        ''' Same choice between the stage minimum and maximum at MyN.
        ''' </summary>
        Public Function GetMaxReportedDZ(ByRef MyN As Integer) As Double
            Dim DzMIN As Double = GetMinPileDZ(MyN)
            Dim DzMAX As Double = GetMaxPileDZ(MyN)
            If Math.Abs(DzMIN) > DzMAX Then Return DzMIN
            Return DzMAX
        End Function
        ''' <summary>
        ''' Largest STRmax among Type 4 elements, with 0 as the floor.
        ''' </summary>
        Public Function GetMaxPileSTR() As Double
            GetMaxPileSTR = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileSTR = Math.Max(SE.MyRes.STRmax, GetMaxPileSTR)
                End If
            Next
        End Function
        ''' <summary>
        ''' Largest StressCheck at stage MyN, with 0 as the floor.
        ''' </summary>
        Public Function GetMaxPileSTR(ByRef MyN As Integer) As Double
            GetMaxPileSTR = 0
            For Each SE In Items
                If SE.Type = 4 Then
                    GetMaxPileSTR = Math.Max(SE.MyRes.StressCheck(MyN), GetMaxPileSTR)
                End If
            Next
        End Function
        ''' <summary>
        ''' Thin public entry point for the per-pile envelope table built by the private function
        ''' below.
        ''' </summary>
        Public Shared Function CreateTableForSummaryAllPilesAllStages(ByRef L As List(Of SupportElementGroup), ByRef MyI As ProjectInformation) As String(,)
            Return CreateTableForSummaryAllPilesAllStages_Table(L, MyI)
        End Function
        ' CreateTableForSummaryAllPilesAllStages(i, j) = v in the body indexes the table held in the local CreateTableForSummaryAllPilesAllStages.
        Private Shared Function CreateTableForSummaryAllPilesAllStages_Table(ByRef L As List(Of SupportElementGroup), ByRef MyI As ProjectInformation) As String(,)
            Dim CreateTableForSummaryAllPilesAllStages As String(,)
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            ' Here rows are per pile: the total Type 4 count minus one, so with the header the
            ' array has one row per pile. Example: groups with 2 and 3 piles give Npile = 4 and
            ' columns 0 to 5.
            Dim Npile As Integer = -1
            For Each O In L
                If O.GetNumberOfPiles > 0 Then
                    Npile = Npile + O.GetNumberOfPiles
                End If
            Next
            If Npile < 0 Then Return Nothing
            ' 15 fields, 0 to 14; the per-pile tables add capacity and ratio fields the group
            ' tables do not have.
            CreateTableForSummaryAllPilesAllStages = New String(14, Npile + 1) {}

            Dim I As Integer = 0
            CreateTableForSummaryAllPilesAllStages(0, I) = "Group"
            CreateTableForSummaryAllPilesAllStages(1, I) = "Pile"
            CreateTableForSummaryAllPilesAllStages(2, I) = "Fmax.C (" & MyI.UnitF & ")"
            CreateTableForSummaryAllPilesAllStages(3, I) = "Fmax.T (" & MyI.UnitF & ")"
            CreateTableForSummaryAllPilesAllStages(4, I) = "Cap C (" & MyI.UnitF & ")"
            CreateTableForSummaryAllPilesAllStages(5, I) = "Cap T (" & MyI.UnitF & ")"
            CreateTableForSummaryAllPilesAllStages(6, I) = "Mmax.xx (" & MyI.UnitM & ")"
            CreateTableForSummaryAllPilesAllStages(7, I) = "Mmax.yy (" & MyI.UnitM & ")"
            CreateTableForSummaryAllPilesAllStages(8, I) = "Mmax (" & MyI.UnitM & ")"
            CreateTableForSummaryAllPilesAllStages(9, I) = "Dxy.max (" & MyI.UnitD & ")"
            CreateTableForSummaryAllPilesAllStages(10, I) = "Dz.max (" & MyI.UnitD & ")"
            CreateTableForSummaryAllPilesAllStages(11, I) = "Vmax (" & MyI.UnitF & ")"

            CreateTableForSummaryAllPilesAllStages(12, I) = "STR.max"
            CreateTableForSummaryAllPilesAllStages(13, I) = "RAT.max.GEO"
            CreateTableForSummaryAllPilesAllStages(14, I) = "RAT.max.STR"
            For Each O In L
                If O.GetNumberOfPiles > 0 Then
                    ' Walks Items by index so i1 is the element's position in the whole group,
                    ' including positions of other types. Example: types [1, 4, 4] label the piles
                    ' 1 and 2.
                    For i1 As Integer = 0 To O.Items.Count - 1
                        If O.Items(i1).Type = 4 Then
                            I = I + 1
                            O.PopulatePileIndividualSummaryTableRowAllStages(CreateTableForSummaryAllPilesAllStages, I, i1, MyI, O.Items(i1))
                        End If
                    Next

                End If
            Next
            Return CreateTableForSummaryAllPilesAllStages
        End Function
        ''' <summary>
        ''' Thin public entry point for the per-pile table at stage MyN built by the private
        ''' function below.
        ''' </summary>
        Public Shared Function CreateTableForSummaryAllSPilesForStage(ByRef L As List(Of SupportElementGroup), ByRef MyI As ProjectInformation, ByRef MyN As Integer) As String(,)
            Return CreateTableForSummaryAllSPilesForStage_Table(L, MyI, MyN)
        End Function
        ' CreateTableForSummaryAllSPilesForStage(i, j) = v in the body indexes the table held in the local CreateTableForSummaryAllSPilesForStage.
        Private Shared Function CreateTableForSummaryAllSPilesForStage_Table(ByRef L As List(Of SupportElementGroup), ByRef MyI As ProjectInformation, ByRef MyN As Integer) As String(,)
            Dim CreateTableForSummaryAllSPilesForStage As String(,)
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            ' Sized exactly like the all-stage per-pile table: one row per Type 4 element plus the
            ' header row.
            Dim Npile As Integer = -1
            For Each O In L
                If O.GetNumberOfPiles > 0 Then
                    Npile = Npile + O.GetNumberOfPiles
                End If
            Next
            If Npile < 0 Then Return Nothing
            CreateTableForSummaryAllSPilesForStage = New String(14, Npile + 1) {}

            Dim I As Integer = 0
            CreateTableForSummaryAllSPilesForStage(0, I) = "Group"
            CreateTableForSummaryAllSPilesForStage(1, I) = "Pile"
            CreateTableForSummaryAllSPilesForStage(2, I) = "Fx (" & MyI.UnitF & ")"
            CreateTableForSummaryAllSPilesForStage(3, I) = "Pall (" & MyI.UnitF & ")"
            CreateTableForSummaryAllSPilesForStage(4, I) = "Cap C (" & MyI.UnitF & ")"
            CreateTableForSummaryAllSPilesForStage(5, I) = "Cap T (" & MyI.UnitF & ")"
            CreateTableForSummaryAllSPilesForStage(6, I) = "Mmax.xx (" & MyI.UnitM & ")"
            CreateTableForSummaryAllSPilesForStage(7, I) = "Mmax.yy (" & MyI.UnitM & ")"
            CreateTableForSummaryAllSPilesForStage(8, I) = "Mmax (" & MyI.UnitM & ")"
            CreateTableForSummaryAllSPilesForStage(9, I) = "Dxy.max (" & MyI.UnitD & ")"
            CreateTableForSummaryAllSPilesForStage(10, I) = "Dz.max (" & MyI.UnitD & ")"
            CreateTableForSummaryAllSPilesForStage(11, I) = "V.max (" & MyI.UnitF & ")"

            CreateTableForSummaryAllSPilesForStage(12, I) = "STR.max"
            CreateTableForSummaryAllSPilesForStage(13, I) = "RAT.max.GEO"
            CreateTableForSummaryAllSPilesForStage(14, I) = "RAT.max.STR"
            For Each O In L
                If O.GetNumberOfPiles > 0 Then
                    For i1 As Integer = 0 To O.Items.Count - 1
                        If O.Items(i1).Type = 4 Then
                            I = I + 1
                            ' Passes i1 as the label index and MyN as the stage; argument order
                            ' here differs from the all-stage Populate call.
                            O.PopulatePileIndividualSummaryTableRowStage(CreateTableForSummaryAllSPilesForStage, I, i1, MyN, MyI, O.Items(i1))
                        End If
                    Next
                End If
            Next
            Return CreateTableForSummaryAllSPilesForStage
        End Function


        ''' <summary>
        ''' Fills one pile's row for stage MyN. Fields 0 and 1, group name and "index: name", are
        ''' always written. When the element is inactive at that stage every other field is a single
        ''' space, so the row still appears but holds no numbers.
        ''' </summary>
        Public Sub PopulatePileIndividualSummaryTableRowStage(ByRef s As String(,), ByRef i As Integer, ByRef Indx As Integer, ByRef MyN As Integer, ByRef MyI As ProjectInformation, ByRef o As SupportElement)
            s(0, i) = Name

            Dim Np As Integer = GetNumberOfPiles()
            s(1, i) = CStr(Indx) & ": " & o.Name
            If o.IsActive(MyN) = True Then

                s(2, i) = CStr(Math.Round(o.MyRes.Fx(MyN), MyI.RoundF))
                s(3, i) = CStr(Math.Round(o.MyRes.Pall(MyN), MyI.RoundF))
                s(4, i) = CStr(Math.Round(o.MyRes.PallGEO(MyN), MyI.RoundF))
                s(5, i) = CStr(Math.Round(o.MyRes.PallGEOtension(MyN), MyI.RoundF))

                s(6, i) = CStr(Math.Round(o.MyRes.GetMaxAbsMomentXX(MyN), MyI.RoundM))
                s(7, i) = CStr(Math.Round(o.MyRes.GetMaxAbsMomentYY(MyN), MyI.RoundM))
                s(8, i) = CStr(Math.Round(o.MyRes.GetMaxAbsMomentComb(MyN), MyI.RoundM))

                s(9, i) = CStr(Math.Round(o.MyRes.GetMaxAbsDxy(MyN), MyI.RoundDX))
                ' GetReportDZ is read per stage, and ratio fields 12 to 14 are rounded to 3
                ' decimals regardless of project settings.
                s(10, i) = CStr(Math.Round(o.MyRes.GetReportDZ(MyN), MyI.RoundDX))
                s(11, i) = CStr(Math.Round(o.MyRes.GetMaxAbsShearXY(MyN), MyI.RoundDX))

                s(12, i) = CStr(Math.Round(o.MyRes.StressCheck(MyN), 3))
                s(13, i) = CStr(Math.Round(o.MyRes.StressCheckGEO(MyN), 3))
                s(14, i) = CStr(Math.Round(o.MyRes.StressCheckSTR(MyN), 3))

            Else
                For j As Integer = 2 To s.GetUpperBound(0)
                    s(j, i) = " "
                Next

            End If

        End Sub

        ''' <summary>
        ''' Fills one pile's row from envelope values over all stages with no activity check, so
        ''' piles inactive in some stages still show their overall maxima.
        ''' </summary>
        Public Sub PopulatePileIndividualSummaryTableRowAllStages(ByRef s As String(,), ByRef i As Integer, ByRef Indx As Integer, ByRef MyI As ProjectInformation, ByRef o As SupportElement)
            s(0, i) = Name

            Dim Np As Integer = GetNumberOfPiles()
            s(1, i) = CStr(Indx) & ": " & o.Name

            s(2, i) = CStr(Math.Round(o.MyRes.FmaxComp, MyI.RoundF))
            s(3, i) = CStr(Math.Round(o.MyRes.FmaxTension, MyI.RoundF))
            s(4, i) = CStr(Math.Round(o.MyRes.RmaxComp, MyI.RoundF))
            s(5, i) = CStr(Math.Round(o.MyRes.RmaxTension, MyI.RoundF))
            s(6, i) = CStr(Math.Round(o.MyRes.Mxmax, MyI.RoundM))
            s(7, i) = CStr(Math.Round(o.MyRes.Mymax, MyI.RoundM))
            s(8, i) = CStr(Math.Round(o.MyRes.McombMax, MyI.RoundM))
            s(9, i) = CStr(Math.Round(o.MyRes.DxyMAX, MyI.RoundDX))
            ' The parameterless GetReportDZ supplies the envelope settlement, and fields 12 to 14
            ' are the maximum stress-check ratios rounded to 3 decimals.
            s(10, i) = CStr(Math.Round(o.MyRes.GetReportDZ, MyI.RoundDX))
            s(11, i) = CStr(Math.Round(o.MyRes.GetMaxAbsShearXY, MyI.RoundDX))
            s(12, i) = CStr(Math.Round(o.MyRes.StressCheckMax, 3))
            s(13, i) = CStr(Math.Round(o.MyRes.StressCheckMaxGEO, 3))
            s(14, i) = CStr(Math.Round(o.MyRes.StressCheckMaxSTR, 3))

        End Sub


#End Region

    End Class
End Module
