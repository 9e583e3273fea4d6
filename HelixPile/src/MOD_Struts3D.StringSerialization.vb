' Writes a 3D strut to a delimited, line-based text record and reads it back, with each optional
' block gated by the numeric file version MyVER so that older records still load. It also rescales
' the strut's lengths for a unit change, creates new struts and splays by copying this one into a
' list, and derives plan angles, vertical angles and distances along a wale from the strut's end
' nodes. ToString and FromString must stay in lockstep: every version threshold writes and reads
' the same fields in the same order. FromString walks a shared position n through the text,
' stepping past DIVS by one character and past vbCrLf by two.
Imports System.Math
Imports HelixPile.Mod_Math
Imports HelixPile.Mod_Plaxis3D
Imports HelixPile.MOD_GenericFunctions
Imports HelixPile.MOD_PLX_IO
Partial Module MOD_Struts3D

    Partial Class Strut3DD





        Public Function ToString(DIVS As String, ByRef MyVER As Double) As String
            Dim aux As String = ""

            Dim cc As Int32

            Dim BOOLL As Boolean

            ' BOOLL is True only when GENERALTYPE is 1. It fills the slot that FromString reads as
            ' BOOOL, which is how GENERALTYPE 1 is recovered from records older than 20.23.
            If GENERALTYPE = 1 Then BOOLL = True

            aux += Name & DIVS & SP_Index & DIVS             'Name - SP Index
            aux += N1 & DIVS & N2 & DIVS & IsConcrete & DIVS & OFFset1 & DIVS & OFFset2 & DIVS           'Nodes
            aux += UseWaleN1 & DIVS & UseWaleN2 & DIVS & WL1_Index & DIVS & WL2_Index & vbCrLf
            aux += GenMultiple & DIVS & S & vbCrLf                  'Multiple generetion
            aux += UserActive & vbCrLf


            aux += BOOLL & DIVS & AngleZ & DIVS & AngleXY & vbCrLf
            aux += UseCustomL & DIVS & Luser & vbCrLf

            ' The section type line exists only from 12.13 onward, and FromString reads it under
            ' the same threshold.
            If MyVER >= 12.13 Then
                aux += StrutSectionType & vbCrLf
            End If
            ' Gets the upper bound, not the count. If the call throws, for example when IsActive
            ' is Nothing, -1 is written and no stage lines follow. For three stages, "2" is
            ' written and then three lines.
            Try
                cc = IsActive.GetUpperBound(0)
            Catch ex As Exception
                cc = -1
            End Try
            ' FromString reads this number back as the upper bound and uses it to size IsActive.
            aux += cc & vbCrLf
            If cc >= 0 Then
                For i = 0 To cc
                    aux += IsActive(i).ToString & vbCrLf
                Next
            End If

            If MyVER >= 12.57 Then
                ' Writes a count, not an upper bound, followed by each component's own text.
                ' HYDstrutComponent.FromString must consume exactly that text.
                aux += (HYDcomponents.Count) & vbCrLf
                If HYDcomponents.Count > 0 Then
                    For i = 0 To HYDcomponents.Count - 1
                        aux += HYDcomponents(i).ToString(MyVER, DIVS)
                    Next
                End If
            End If

            If MyVER >= 17.03 Then
                ' Also writes a count. FromString subtracts one from it to get the loop bound.
                aux += (LengthPTS.Count) & vbCrLf
                If LengthPTS.Count > 0 Then
                    For i = 0 To LengthPTS.Count - 1
                        aux += LengthPTS(i).ToString(MyVER, DIVS)
                    Next
                End If
            End If

            If MyVER >= 17.15 Then
                ' An empty tag is replaced by a space so that the line is not empty. This changes
                ' the object's Tag as a side effect of writing.
                If Tag = "" Then Tag = " "
                aux += Tag & vbCrLf
            End If
            If MyVER >= 18.16 Then
                ' "-1" is the same placeholder FromString assigns for records older than 18.16.
                ' These fields are also overwritten on the object itself.
                If AttachedEndPlateTag = "" Then AttachedEndPlateTag = "-1"
                If AttachedStartPlateTag = "" Then AttachedStartPlateTag = "-1"
                aux += AttachedStartPlateTag & DIVS & AttachedEndPlateTag & vbCrLf
            End If
            If MyVER >= 20.23 Then
                ' From 20.23 GENERALTYPE is written directly, together with the end connection tag
                ' and the end offset, each on its own line.
                aux += GENERALTYPE & vbCrLf
                aux += EndConnectionItemTag + vbCrLf
                aux += OffsetFromEnd & vbCrLf
            End If
            Return aux
        End Function

        ''' <summary>
        ''' Reads one record starting at position n and leaves n just past the last field, so the
        ''' caller can continue with the next record in txt. Each field is found by searching for
        ''' the next delimiter from n, taking the text between, assigning it with VB's implicit
        ''' conversion, and advancing n. Example: with txt "A;3;…", n = 0 and DIVS ";", pos is 1,
        ''' Name becomes "A" and n becomes 2. The step of 1 assumes DIVS is a single character.
        ''' </summary>
        Public Sub FromString(ByRef txt As String, ByRef n As Int32, ByRef DIVS As String, ByRef MyVER As Double)
            Dim pos As Int32 = txt.IndexOf(DIVS, n)           'FIND DELIMITER
            Dim sub_s As String = txt.Substring(n, pos - n)     'GET STRING
            Name = sub_s       'SAVE STRING
            n += sub_s.Length + 1                           'UPDATE POSITION

            pos = txt.IndexOf(DIVS, n)                        'FIND DELIMITER
            sub_s = txt.Substring(n, pos - n)                 'GET STRING
            SP_Index = sub_s                                'SAVE PROPERTY
            n += sub_s.Length + 1                           'UPDATE POSITION

            pos = txt.IndexOf(DIVS, n)                        'FIND DELIMITER
            sub_s = txt.Substring(n, pos - n)                 'GET STRING
            N1 = sub_s                                      'N1
            n += sub_s.Length + 1                           'UPDATE POSITION

            pos = txt.IndexOf(DIVS, n)                        'FIND DELIMITER
            sub_s = txt.Substring(n, pos - n)                 'GET STRING
            N2 = sub_s                                      'N2
            n += sub_s.Length + 1                           'UPDATE POSITION


            pos = txt.IndexOf(DIVS, n)                        'FIND DELIMITER
            sub_s = txt.Substring(n, pos - n)                 'GET STRING
            IsConcrete = sub_s                              'Is Concrete
            n += sub_s.Length + 1                           'UPDATE POSITION


            pos = txt.IndexOf(DIVS, n)                        'FIND DELIMITER
            sub_s = txt.Substring(n, pos - n)                 'GET STRING
            OFFset1 = sub_s                                 'Offset Node 1
            n += sub_s.Length + 1                           'UPDATE POSITION

            pos = txt.IndexOf(DIVS, n)                        'FIND DELIMITER
            sub_s = txt.Substring(n, pos - n)                 'GET STRING
            OFFset2 = sub_s                                 'Offset Node 2
            n += sub_s.Length + 1                           'UPDATE POSITION

            pos = txt.IndexOf(DIVS, n)                            'FIND DELIMITER
            sub_s = txt.Substring(n, pos - n)                     'GET STRING
            UseWaleN1 = sub_s                               'Use Wale n1
            n += sub_s.Length + 1                           'UPDATE POSITION

            pos = txt.IndexOf(DIVS, n)                        'FIND DELIMITER
            sub_s = txt.Substring(n, pos - n)                 'GET STRING
            UseWaleN2 = sub_s                               'Use Wale n2
            n += sub_s.Length + 1                           'UPDATE POSITION

            pos = txt.IndexOf(DIVS, n)                        'FIND DELIMITER
            sub_s = txt.Substring(n, pos - n)                 'GET STRING
            WL1_Index = sub_s                               'Wale 1 index
            n += sub_s.Length + 1                           'UPDATE POSITION

            ' The last field on a line ends at vbCrLf, so n advances by its length plus 2.
            pos = txt.IndexOf(vbCrLf, n)                      'FIND DELIMITER
            sub_s = txt.Substring(n, pos - n)                 'GET STRING
            WL2_Index = sub_s                               'Wale 2 index
            n += sub_s.Length + 2                           'UPDATE POSITION

            pos = txt.IndexOf(DIVS, n)                        'FIND DELIMITER
            sub_s = txt.Substring(n, pos - n)                 'GET STRING
            GenMultiple = sub_s                             'Multiple generation
            n += sub_s.Length + 1                           'UPDATE POSITION

            pos = txt.IndexOf(vbCrLf, n)                      'FIND DELIMITER
            sub_s = txt.Substring(n, pos - n)                 'GET STRING
            S = sub_s                                       'Spacing
            n += sub_s.Length + 2                           'UPDATE POSITION

            pos = txt.IndexOf(vbCrLf, n)                      'FIND DELIMITER
            sub_s = txt.Substring(n, pos - n)                 'GET STRING
            UserActive = sub_s                              'User active
            n += sub_s.Length + 2                           'UPDATE POSITION

            Dim BOOOL As Boolean
            ' BOOOL carries the free strut flag that ToString writes as BOOLL. Records older than
            ' 8.071 lack the line, so the flag and both angles default to zero.
            If MyVER >= 8.071 Then
                pos = txt.IndexOf(DIVS, n)                        'FIND DELIMITER
                sub_s = txt.Substring(n, pos - n)                 'GET STRING
                BOOOL = sub_s                                   'Free strut
                n += sub_s.Length + 1                           'UPDATE POSITION


                pos = txt.IndexOf(DIVS, n)                        'FIND DELIMITER
                sub_s = txt.Substring(n, pos - n)                 'GET STRING
                AngleZ = sub_s                                  'Strut angle Z
                n += sub_s.Length + 1                           'UPDATE POSITION

                pos = txt.IndexOf(vbCrLf, n)                      'FIND DELIMITER
                sub_s = txt.Substring(n, pos - n)                 'GET STRING
                AngleXY = sub_s                                 'Strut angle XY
                n += sub_s.Length + 2                           'UPDATE POSITION
            Else
                BOOOL = False : AngleZ = 0 : AngleXY = 0
            End If


            ' Records older than 8.072 have no custom length, so Luser defaults to 1 with the
            ' option off.
            If MyVER >= 8.072 Then
                pos = txt.IndexOf(DIVS, n)                        'FIND DELIMITER
                sub_s = txt.Substring(n, pos - n)                 'GET STRING
                UseCustomL = sub_s                              'Use custom length
                n += sub_s.Length + 1                           'UPDATE POSITION

                pos = txt.IndexOf(vbCrLf, n)                      'FIND DELIMITER
                sub_s = txt.Substring(n, pos - n)                 'GET STRING
                Luser = sub_s                                   'Custom length
                n += sub_s.Length + 2                           'UPDATE POSITION
            Else
                Luser = 1 : UseCustomL = False
            End If

            Dim st As String

            If MyVER >= 12.13 Then
                ' The later reads here rely on GetTextToCharNew having moved n past the text it
                ' returns. Older files may hold True/False in this slot, which is mapped to 1/0.
                ' Any other value is converted as it stands.
                st = GetTextToCharNew(txt, n, vbCr)
                If st.ToUpper = "TRUE" Then
                    StrutSectionType = 1
                ElseIf st.ToUpper = "FALSE" Then
                    StrutSectionType = 0
                Else
                    StrutSectionType = st
                End If
            End If

            ' This is the stage upper bound written by ToString, and it is read for every version.
            pos = txt.IndexOf(vbCrLf, n)                      'FIND DELIMITER
            sub_s = txt.Substring(n, pos - n)                 'GET STRING
            Dim len As Int32 = sub_s                              'Upper bound of stages
            n += sub_s.Length + 2                           'UPDATE POSITION

            ' ReDim IsActive(len) gives len + 1 elements, which matches the len + 1 stage lines
            ' written. A stored -1 still leaves a one-element array.
            If len >= 0 Then
                ReDim IsActive(len)
                For i = 0 To len
                    pos = txt.IndexOf(vbCrLf, n)                      'FIND DELIMITER
                    sub_s = txt.Substring(n, pos - n)                 'GET STRING
                    IsActive(i) = sub_s                             'Active in stage
                    n += sub_s.Length + 2                           'UPDATE POSITION
                Next
            Else
                ReDim IsActive(0)
            End If

            ' The list is cleared first so that reading into an existing object does not keep old
            ' components. Records older than 12.57 leave it empty.
            HYDcomponents.Clear()
            If MyVER >= 12.57 Then
                len = GetTextToCharNew(txt, n)
                ' The stored value is a count, so 0 means no components.
                If len >= 1 Then
                    For i = 0 To len - 1
                        Dim NN As New HYDstrutComponent
                        NN.FromString(n, txt, DIVS, MyVER)
                        HYDcomponents.Add(NN)
                    Next
                End If
            End If

            LengthPTS.Clear()
            If MyVER >= 17.03 Then
                ' Subtracting one turns the stored count into a loop upper bound. A count of 0
                ' gives -1, and the loop is skipped.
                len = (GetTextToCharNew(txt, n, vbCr)) - 1
                If len >= 0 Then
                    For i = 0 To len
                        Dim NL As New StrutLengthPoint(False)
                        NL.FromString(txt, n, MyVER, DIVS)
                        LengthPTS.Add(NL)
                    Next
                End If
            End If

            ' Records older than 17.15 carry no tag, so a new one is assigned from the project's
            ' strut counter.
            If MyVER >= 17.15 Then
                Tag = GetTextToCharNew(txt, n, vbCr)
            Else
                SetTag(Project3D.CounterNextStrut3D)
            End If
            ' Both plate tags share one line, separated by DIVS. Older records get "-1", the same
            ' placeholder ToString writes for an empty tag.
            If MyVER >= 18.16 Then
                AttachedStartPlateTag = GetTextToCharNew(txt, n, DIVS)
                AttachedEndPlateTag = GetTextToCharNew(txt, n, vbCr)
            Else
                AttachedStartPlateTag = "-1"
                AttachedEndPlateTag = "-1"
            End If
            ' Starts from 0. For records older than 20.23, GENERALTYPE becomes 1 only when the
            ' stored free flag was True, mirroring how BOOLL is set on write. The connection tag
            ' and end offset are then left unchanged.
            GENERALTYPE = 0
            If MyVER >= 20.23 Then
                GENERALTYPE = GetTextToCharNew(txt, n, vbCr)
                EndConnectionItemTag = GetTextToCharNew(txt, n, vbCr)
                OffsetFromEnd = GetTextToCharNew(txt, n, vbCr)
            Else
                If BOOOL Then
                    GENERALTYPE = 1
                End If
            End If


        End Sub


        ''' <summary>
        ''' Multiplies every stored length by U.L. S and the two offsets are rounded to U.rL
        ''' decimals when DoRound is set, but Luser and the HYD component lengths are not. Example:
        ''' with U.L = 1000, S = 2.5 becomes 2500. Stage properties and the PT nodes convert
        ''' themselves. The temperature flags are only passed on to the stage properties.
        ''' </summary>
        Public Sub Modify_Units(ByRef U As UnitConversion, ByRef DoRound As Boolean, ByRef ConvertTemp As Boolean, ByRef ConvertToC As Boolean)
            Dim i As Int32
            S *= U.L
            OFFset1 *= U.L
            OFFset2 *= U.L
            Luser *= U.L
            If DoRound Then
                S = Math.Round(S, U.rL)
                OFFset1 = Math.Round(OFFset1, U.rL)
                OFFset2 = Math.Round(OFFset2, U.rL)
            End If
            If HYDcomponents.Count > 0 Then
                For i = 0 To HYDcomponents.Count - 1
                    HYDcomponents(i).Length *= U.L
                    HYDcomponents(i).LengthOut *= U.L
                    HYDcomponents(i).rangeMax *= U.L
                    HYDcomponents(i).rangeMin *= U.L
                Next
            End If

            For Each SP As MOD_Supports.SupportStageProperties In StageProperties
                SP.ModifyUnits(U, DoRound, ConvertTemp, ConvertToC)
            Next

            ' Entries that are Nothing in PT are skipped.
            For Each NDD As NODE In PT
                If NDD IsNot Nothing Then NDD.ModifyUnits(U.L, False)
            Next
        End Sub


        ''' <summary>
        ''' Appends a new strut built with P3 and copies this strut into it with CopyTo. It then
        ''' rebuilds the stage activity so that stages iST through nST are active. The name uses the
        ''' 1-based position: a list of 4 gives "Strut 5". Wale tags are then set from the copied
        ''' indexes and checked for this strut only.
        ''' </summary>
        Public Sub Add_NewStrut3D(ByRef S As List(Of Strut3DD), ByRef iST As Integer, nST As Integer, ByRef P3 As Project3D_Deep)
            Dim NewIndex As Int32 = -1
            S.Add(New Strut3DD(True, P3))
            NewIndex = S.Count - 1
            CopyTo(S(NewIndex), False)
            ' ReDim without Preserve discards the copied activity, and the new Boolean array
            ' starts all False. Stages before iST therefore stay inactive.
            ReDim S(NewIndex).IsActive(nST)
            For j = iST To nST
                S(NewIndex).IsActive(j) = True
            Next
            S(NewIndex).Name = "Strut " & NewIndex + 1

            'Assign Waler tags from index (just in case of multiple assignment for stages)
            P3.SetStrut3DWaleTagsFromIndexes(S(NewIndex))
            'and in case possibly change them for different wale index
            P3.CheckStrutTagsForDifferentWalerIndex(S(NewIndex))

        End Sub


        ''' <summary>
        ''' Same steps as Add_NewStrut3D, but the copy becomes type 2 and its end is tied to
        ''' TagToConnect1. The final check runs over the project's struts, not only the new one.
        ''' </summary>
        Public Sub Add_NewStrutSplay3D(ByRef S As List(Of Strut3DD), ByRef iST As Integer, nST As Integer, ByRef TagToConnect1 As String, ByRef P3 As Project3D_Deep)
            Dim NewIndex As Int32 = -1
            S.Add(New Strut3DD(True, P3))
            NewIndex = S.Count - 1
            CopyTo(S(NewIndex), False)
            ReDim S(NewIndex).IsActive(nST)
            For j = iST To nST
                S(NewIndex).IsActive(j) = True
            Next
            S(NewIndex).Name = "Splay " & NewIndex + 1
            S(NewIndex).GENERALTYPE = 2
            S(NewIndex).EndConnectionItemTag = TagToConnect1


            'Assign Waler tags from index (just in case of multiple assignment for stages)
            P3.SetStrut3DWaleTagsFromIndexes(S(NewIndex))
            'and in case possibly change them for different wale index
            P3.CheckStrutsTagsForDifferentWalerIndex()
        End Sub


        ''' <summary>
        ''' Same copy and stage setup, but the copy becomes type 3, tied to items at both ends. Its
        ''' wale tags are cleared, and neither project wale-tag routine is called here.
        ''' </summary>
        Public Sub Add_NewStrutSplay3DStrutToStrut(ByRef S As List(Of Strut3DD), ByRef iST As Integer, nST As Integer, ByRef TagToConnect1 As String, ByRef P3 As Project3D_Deep, ByRef TagToConnect0 As String)
            Dim NewIndex As Int32 = -1
            S.Add(New Strut3DD(True, P3))
            NewIndex = S.Count - 1
            CopyTo(S(NewIndex), False)
            ReDim S(NewIndex).IsActive(nST)
            For j = iST To nST
                S(NewIndex).IsActive(j) = True
            Next
            S(NewIndex).Name = "Splay " & NewIndex + 1
            S(NewIndex).GENERALTYPE = 3
            S(NewIndex).EndConnectionItemTag = TagToConnect1
            S(NewIndex).StartConnectionItemTag = TagToConnect0
            S(NewIndex).WL1_TAG = ""
            S(NewIndex).WL2_TAG = ""

        End Sub

        ''' <summary>
        ''' Returns the distance along wale W from its start to where this strut meets it: the N1
        ''' end when OptStartPT, otherwise the N2 end. An offset is measured from the strut's node.
        ''' When that node is the wale's start node, the offset is the distance itself; otherwise it
        ''' counts back from the far end. Example: L = 10 and OFFset1 = 3 with N1 not the start
        ''' gives 7. When the matching UseWaleN flag is False, D keeps its default of 0.
        ''' </summary>
        Public Function DistanceFromStartWaleNode(ByRef W As WaleSegment, OptStartPT As Boolean, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment), ByRef OptConsiderWalerExtensions As Boolean) As Double
            Dim L As Double = W.ReturnLength(NN, NV, WP, WLS, OptConsiderWalerExtensions)
            Dim D As Double
            If OptConsiderWalerExtensions = False Then
                If OptStartPT Then
                    If UseWaleN1 = True Then
                        Select Case N1
                            Case W.GetStartNodeIndex(WP(W.WP_Index).SEGS(W.WS_Index))
                                'Start node corresponds to OFFset1
                                D = OFFset1
                            Case Else
                                D = L - OFFset1
                        End Select
                    End If
                Else
                    If UseWaleN2 = True Then
                        Select Case N2
                            Case W.GetStartNodeIndex(WP(W.WP_Index).SEGS(W.WS_Index))
                                'Start node corresponds to OFFset2
                                D = OFFset2
                            Case Else
                                D = L - OFFset2
                        End Select
                    End If
                End If
            Else
                If OptStartPT Then
                    If UseWaleN1 = True Then
                        Dim StartIdx As Int32 = W.GetStartNodeIndex(WP(W.WP_Index).SEGS(W.WS_Index))
                        ' With extensions, index 0 of each node list is used as the start and
                        ' index 1 as the end. Distances are then taken in plan from the extended
                        ' start NodesExt(0).
                        Dim NodesW As List(Of NODE) = W.GetStartEndNodes(NN, NV, WP, WLS, False)
                        Dim NodesExt As List(Of NODE) = W.GetStartEndNodes(NN, NV, WP, WLS, True)
                        Select Case N1
                            Case StartIdx
                                'Start node corresponds to OFFset1
                                D = OFFset1
                                ' If the extended start differs in plan from the wale start, the
                                ' gap between them is added so the distance counts from the
                                ' extended start.
                                Select Case NodesMatchPlan(NodesW(0), NodesExt(0), True)
                                    Case False
                                        D += Node_DistancePlan(NodesExt(0), NodesW(0))
                                End Select
                            Case Else
                                D = L - OFFset1
                                ' If the wale end differs from the extended end, the distance is
                                ' the plan span from the extended start to the wale end minus the
                                ' offset. Otherwise L - OFFset1 stands.
                                Select Case NodesMatchPlan(NodesW(1), NodesExt(1), True)
                                    Case False
                                        D = Node_DistancePlan(NodesExt(0), NodesW(1)) - OFFset1
                                End Select
                        End Select
                    End If
                Else
                    If UseWaleN2 = True Then
                        Dim StartIdx As Int32 = W.GetStartNodeIndex(WP(W.WP_Index).SEGS(W.WS_Index))
                        Dim NodesW As List(Of NODE) = W.GetStartEndNodes(NN, NV, WP, WLS, False)
                        Dim NodesExt As List(Of NODE) = W.GetStartEndNodes(NN, NV, WP, WLS, True)
                        ' For the N2 end, the plan-distance form is used in both cases, without
                        ' the match check applied to N1.
                        Select Case N2
                            Case StartIdx
                                'Start node corresponds to OFFset2
                                D = Node_DistancePlan(NodesExt(0), NodesW(0)) + OFFset2
                            Case Else
                                D = Node_DistancePlan(NodesExt(0), NodesW(1)) - OFFset2
                        End Select
                    End If
                End If
            End If
            Return D
        End Function

        ''' <summary>
        ''' Gets the strut's end nodes from SetStartAndEndNodes and returns FindAnglefromX for them.
        ''' OptRefStart swaps the two points passed, which reverses the direction measured. Any
        ''' exception is swallowed, and D stays 0.
        ''' </summary>
        Public Function MyAngle(ByRef NN As List(Of NODE), ByRef WLS As List(Of WaleSegment), ByRef OptRefStart As Boolean, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep) As Double
            Dim NS As NODE
            Dim NE As NODE
            Dim D As Double
            Dim Z As Double
            Dim XY As Double


            Try
                SetStartAndEndNodes(NS, NE, NN, Z, XY, WP, WLS, False, P3, False, False)
                'find direction
                If OptRefStart = True Then
                    D = FindAnglefromX(NE.X, NE.Y, NS.X, NS.Y)
                Else
                    D = FindAnglefromX(NS.X, NS.Y, NE.X, NE.Y)
                End If
            Catch ex As Exception

            End Try
            Return D
        End Function
        ''' <summary>
        ''' Returns the slope angle in radians as Asin of the height difference over the 3D length.
        ''' Example: NS.Z = 0, NE.Z = 1 and L = 2 with OptRefStart False gives Asin(0.5), about
        ''' 0.5236. OptRefStart flips the sign. A zero length or any exception returns 0.
        ''' </summary>
        Public Function MyAngleZ(ByRef NN As List(Of NODE), ByRef WLS As List(Of WaleSegment), ByRef OptRefStart As Boolean, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep) As Double
            Dim NS As NODE
            Dim NE As NODE
            Dim D As Double
            Dim L As Double
            Dim Z As Double
            Dim XY As Double

            Try
                SetStartAndEndNodes(NS, NE, NN, Z, XY, WP, WLS, False, P3, False, False)
                'find direction
                L = Node_Distance(NS, NE)
                If L <= 0 Then Return 0
                If OptRefStart = True Then
                    D = Math.Asin((NS.Z - NE.Z) / L)
                Else
                    D = Math.Asin((NE.Z - NS.Z) / L)
                End If
            Catch ex As Exception

            End Try
            Return D
        End Function

        ''' <summary>
        ''' Same as the other MyAngle overload, but it also copies X and Y, not Z, into NNapply. It
        ''' copies from the start node when OptRefStart is True and from the end node otherwise.
        ''' </summary>
        Public Function MyAngle(ByRef NN As List(Of NODE), ByRef WLS As List(Of WaleSegment), ByRef OptRefStart As Boolean, ByRef NNapply As NODE, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep) As Double
            Dim NS As NODE
            Dim NE As NODE
            Dim D As Double
            Dim Z As Double
            Dim XY As Double

            Try
                SetStartAndEndNodes(NS, NE, NN, Z, XY, WP, WLS, False, P3, False, False)
                'find direction
                If OptRefStart = True Then
                    D = FindAnglefromX(NE.X, NE.Y, NS.X, NS.Y)
                    NNapply.X = NS.X
                    NNapply.Y = NS.Y
                Else
                    D = FindAnglefromX(NS.X, NS.Y, NE.X, NE.Y)
                    NNapply.X = NE.X
                    NNapply.Y = NE.Y
                End If
            Catch ex As Exception

            End Try
            Return D
        End Function

    End Class

End Module
