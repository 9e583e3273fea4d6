' Selects strut sections, keeps node references and stage data consistent, and lays out hydraulic
' strut components for 3D struts. OptimizeFromAvailableSectionList runs the structural checks once
' per candidate section on a copy of the current strut. It then applies the lightest passing
' section, or the one the user picks, to this strut, and can re-optimize the attached connections.
' For hydraulic struts, AutocompleteHydStruts measures the net length and autoCompleteHydWale
' fills it with standard pieces ending in one hydraulic piece. fixTransitions and adjustHydraulics
' reshape such a component list, using getHydraulicsCount and getRemainingLength. The remaining
' members handle lookups by tag, name and elevation, stage activity, unbraced lengths from length
' points, and XML list I/O.
Imports HelixPile.LoadsHandler
Imports DeepEx
Imports HelixPile.Mod_Math
Imports GeometryLibNet
Imports HelixPile.MOD_CoupledLoads
Imports MathNet.Numerics.RootFinding

Partial Module MOD_Struts3D
Partial Class Strut3DD
    Public Function OptimizeFromAvailableSectionList(ByRef MySTRS As List(Of Strut), ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef OptAutoSelect As Boolean, ByRef OptimizeConnections As Boolean, ByRef P3 As Project3D_Deep, Optional ratMaxToLimit As Double = 1.0) As Integer
        'optimize stay based on revisit criterion
        ReturnCriticalStage()
        'tHE CURRENT STRUT contains the design data
        'MySteel contains the list of available sections
        Dim MyFinalStrut As New Strut3DD
        ' The trial checks run on a full copy of this strut, so the current strut's results stay
        ' untouched until a section is chosen.
        CopyTo(MyFinalStrut, True)

        'Load this temporarily with the design data of the critical stage 
        Dim Imax As Integer = MySTRS.Count - 1
        Dim RatMax(Imax) As Double
        Dim MyWs(Imax) As Double
        Dim MinW As Double = 1.0E+30
        Dim SectionOK(Imax) As Boolean
        Dim FoundOK As Integer = -1
        ' Beam type of the section in use before optimization; it is compared later to decide
        ' whether connections need a forced element reset.
        Dim BM_TYPE As Integer = MySTRS(SP_Index).BM.Type
        For I = 0 To Imax
            MyWs(I) = MySTRS(I).BM.W
            ' Double members weigh twice the single section, so the lightest-section search
            ' compares real weight.
            If MySTRS(I).IsDoubleMember Then MyWs(I) *= 2
            ' Each candidate starts from fresh support results filled with this strut's forces, so
            ' one candidate's results cannot carry into the next.
            MyFinalStrut.Reset_Support_Results(IsActive.GetUpperBound(0))
            CopySupport(MySupport, MyFinalStrut.MySupport, True, True, True)
            Array_Copy(MySupport.Fx, MyFinalStrut.MySupport.Fx, -1)
            Array_Copy(MySupport.FxEND, MyFinalStrut.MySupport.FxEND, -1)
            Array_Copy(MySupport.FxBasic, MyFinalStrut.MySupport.FxBasic, -1)
            MyFinalStrut.SP_Index = I
            MyFinalStrut.MySupport.StressCheckMax = 0
            MyFinalStrut.MySupport.StressCheckMaxSTR = 0
            'handover the critical moment check

            MyFinalStrut.PerformStructuralChecks(DS, MyIndex, P3, Nothing)
            ' The governing ratio is the larger of the two stress checks; a section passes when it
            ' is at or below ratMaxToLimit (default 1.0).
            RatMax(I) = Math.Max(MyFinalStrut.MySupport.StressCheckMaxSTR, MyFinalStrut.MySupport.StressCheckMax)
            If RatMax(I) <= ratMaxToLimit Then
                SectionOK(I) = True
                ' Ties keep the earlier index, because only a strictly lower weight replaces the
                ' current best.
                If MyWs(I) < MinW Then FoundOK = I : MinW = MyWs(I)
            End If
        Next

        ' In manual mode the automatic pick stays in FoundOK unless the candidate list below is
        ' non-empty, in which case the dialog result replaces it.
        If OptAutoSelect = False Then
            'manual selection with sorting iterations
            Dim COUNTall As Integer = -1
            Dim ALLselI() As Integer
            Dim ALLselW() As Double
            Dim ALLselText() As String
            Dim ALLselTextSorted() As String

            For I = 0 To Imax
                ' The manual list uses a fixed ratio range (0, 1], independent of ratMaxToLimit; a
                ' ratio of exactly 0 is left out.
                If RatMax(I) <= 1 And RatMax(I) > 0 Then
                    COUNTall += 1
                    ReDim Preserve ALLselI(COUNTall)
                    ReDim Preserve ALLselW(COUNTall)
                    ReDim Preserve ALLselText(COUNTall)
                    ALLselI(COUNTall) = I
                    ALLselW(COUNTall) = MyWs(I)
                    ALLselText(COUNTall) = MySTRS(I).name & ", Stress check= " & CStr(Math.Round(RatMax(I), 3))
                End If
            Next
            If COUNTall >= 0 Then
                SortListRedesignList(ALLselW, ALLselI, ALLselText, 10, DS.ProjectInfo, ALLselTextSorted, True)
                Dim HEADER As String = "Select section from existing struts for 3D Strut: " & Me.Name
                Dim FRMOPTSEL As New FRM_OptimizeSlabsSelect(ALLselI, ALLselW, ALLselTextSorted, MyIndex, HEADER)
                ' A negative dialog value gives -1, so nothing is applied to the strut.
                FoundOK = If(FRMOPTSEL.MyVAL >= 0, ALLselI(FRMOPTSEL.MyVAL), -1)
            End If

        End If
        'set the optimization results and rerun the structural checks to activate last set of results
        If FoundOK >= 0 Then
            SP_Index = FoundOK
            ' The checks are rerun on this strut itself so that its stored results match the
            ' chosen section.
            Me.PerformStructuralChecks(DS, MyIndex, P3, Nothing)
            If OptimizeConnections Then 'optimize also connection where the beam is present
                Dim BM_TYPE2 As Integer = MySTRS(SP_Index).BM.Type
                Dim ForceElementReset As Boolean = False
                ' When the chosen section has a different beam type from the old one, connection
                ' elements are rebuilt rather than updated.
                If BM_TYPE2 <> BM_TYPE Then ForceElementReset = True
                Dim MyConnects As List(Of SteelConnectionInstance) = SteelConnectionInstance.ReturnListForStrutTag(P3.SteelConnections, Tag)
                For Each C In MyConnects
                    SteelConnectionGenerator.SetFromWalerAndStrut(C, Me, ForceElementReset, P3)
                    SteelConnectionDeepCalculator.OptimizeConnection(C, P3)
                Next


            End If
        End If
        ' Returns the index of the chosen section in MySTRS, or -1 when none passed or none was
        ' chosen.
        Return FoundOK
    End Function
    ''' <summary>
    ''' Shifts node indices down by one after the node at NodeDelIndx1 is removed. Example: deleting
    ''' node 3 turns N1 = 5 into 4; an index equal to the deleted one is not changed.
    ''' </summary>
    Public Sub ReadjustForDeletedNode(ByRef NodeDelIndx1 As Integer, ByRef IsVAR As Boolean, ByRef WL3 As List(Of WaleSegment))
        If Me.UseWaleN1 Then
            ' Ends attached to a wale segment are only shifted when that segment belongs to the
            ' same node set as the deletion (matching IsVar1).
            If WL3.Item(WL1_Index).IsVar1 = IsVAR Then
                ' If the wale's own N1 lies past the deleted node, N1 is decremented even when N1
                ' itself is below it.
                If WL3.Item(WL1_Index).N1 > NodeDelIndx1 Then
                    Me.N1 -= 1
                ElseIf Me.N1 > NodeDelIndx1 Then
                    Me.N1 -= 1
                End If
            End If
        Else
            If Me.N1 > NodeDelIndx1 Then Me.N1 -= 1
        End If
        If Me.UseWaleN2 Then
            If WL3.Item(WL2_Index).IsVar1 = IsVAR Then
                If WL3.Item(WL2_Index).N2 > NodeDelIndx1 Then
                    Me.N2 -= 1
                ElseIf Me.N2 > NodeDelIndx1 Then
                    Me.N2 -= 1
                End If
            End If
        Else
            If Me.N2 > NodeDelIndx1 Then Me.N2 -= 1
        End If
    End Sub
    ''' <summary>
    ''' Applies the single-strut adjustment to every strut in the list; a Nothing list is ignored.
    ''' </summary>
    Public Shared Sub ReadjustForDeletedNode(ByRef NodeDelIndx1 As Integer, ByRef IsVAR As Boolean, ByRef WL3 As List(Of WaleSegment), ByRef A3 As List(Of Strut3DD))
        If A3 IsNot Nothing Then
            For I = 0 To A3.Count - 1
                A3.Item(I).ReadjustForDeletedNode(NodeDelIndx1, IsVAR, WL3)
            Next
        End If
    End Sub
    Public Sub ResetActivationsFromWaler(ByRef WP As WaleSegment)
        Array_Copy(WP.IsActive, Me.IsActive, -1)
    End Sub
    ''' <summary>
    ''' Only the start wale is consulted; -1 is returned when the start is not on a wale or when any
    ''' error occurs on the lookup.
    ''' </summary>
    Public Function ReturnWallPerimeterIndex(ByRef WL3 As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter)) As Integer
        Dim myIndex As Integer = -1
        On Error GoTo but
        If Me.UseWaleN1 Then myIndex = WL3.Item(WL1_Index).WP_Index
but:
        Return myIndex
    End Function
    ''' <summary>
    ''' Ordinary struts take Z from the start wale, then the end wale, then node N1. Type 3 struts
    ''' take the elevation of the strut linked at their start, or else at their end, found by tag
    ''' and resolved recursively.
    ''' </summary>
    Public Function ReturnMyElevation(ByRef NN As List(Of NODE), ByRef WL3 As List(Of WaleSegment), ByRef STR3 As List(Of Strut3DD)) As Double
        On Error GoTo but
        If Me.GENERALTYPE <> 3 Then
            If Me.UseWaleN1 Then Return WL3.Item(Me.WL1_Index).Z
            If Me.UseWaleN2 Then Return WL3.Item(Me.WL2_Index).Z
            Return NN.Item(Me.N1).Z
        Else
            Dim St = ReturnFromTag(STR3, Me.StartConnectionItemTag)
            If St IsNot Nothing Then Return St.ReturnMyElevation(NN, WL3, STR3)
            Dim Endst = ReturnFromTag(STR3, Me.EndConnectionItemTag)
            If Endst IsNot Nothing Then Return Endst.ReturnMyElevation(NN, WL3, STR3)

        End If
but:
        ' Reached on errors or when no linked strut is found; Nothing as a Double gives 0.
        Return Nothing
    End Function
    Public Function ReturnDescription(ByRef P3 As Project3D_Deep) As String
        On Error GoTo but
        ' Non-zero section types get only their name; steel sections (type 0) add the yield
        ' strength from the first Ft entry, rounded to 3 decimals, with the project unit.
        If Me.StrutSectionType <> 0 Then
            Return ReturnQuickDescription(P3)
        Else
            Dim AA = P3.Struts.Item(Me.SP_Index).name
            If P3.Struts.Item(Me.SP_Index).IsDoubleMember Then AA = "2x(" & AA & ")"
            Return AA & "/Fy= " & CStr(Math.Round(P3.Steel(P3.Struts.Item(Me.SP_Index).SteelMatIndex).Ft(0), 3)) & P3.GeneralInfo.UnitFy
        End If

' Any error, such as a bad section index, yields an empty string.
but:
        Return ""
    End Function
    Public Function ReturnQuickDescription(ByRef P3 As Project3D_Deep) As String
        On Error GoTo but

        ' SP_Index points into a different project list depending on the section type: hydraulic
        ' (1), steel (0), timber (2) or slab (3). Other types return "".
        Select Case Me.StrutSectionType
            Case 1
                Return P3.HydraulicStruts(Me.SP_Index).Name
            Case 0
                Dim AA = P3.Struts.Item(Me.SP_Index).name
                If P3.Struts.Item(Me.SP_Index).IsDoubleMember Then AA = "2x(" & AA & ")"
                Return AA
            Case 2
                Return P3.TimberStrutSections(Me.SP_Index).Name
            Case 3
                Return P3.Slabs(Me.SP_Index).Name

        End Select


but:
        Return ""
    End Function
    ''' <summary>
    ''' Returns True as soon as any strut has a section type other than 0, which includes timber and
    ''' slab sections as well as hydraulic ones.
    ''' </summary>
    Public Shared Function HYDstrutExist(ByRef WL3 As List(Of Strut3DD)) As Boolean
        HYDstrutExist = False
        If WL3 IsNot Nothing Then
            For I = 0 To WL3.Count - 1
                If WL3(I).StrutSectionType <> 0 Then
                    Return True
                End If
            Next
        End If
    End Function
    Public Shared Sub AutocompleteHydStruts(ByRef S3 As List(Of Strut3DD), ByRef P3 As Project3D_Deep)
        If S3 IsNot Nothing Then
            For I = 0 To S3.Count - 1
                If S3(I).StrutSectionType = 1 Then
                    ' Half the hydraulic strut's Lconnect is passed as the wale segment length
                    ' when computing the net length that the components must fill.
                    Dim HYDwaleSegmentlengths As Double = P3.HydraulicStruts(S3(I).SP_Index).Lconnect * 0.5
                    S3(I).HYDcomponents = S3(I).autoCompleteHydWale(S3(I).Return_NetLengthMinusWalersAndConnectors(P3.NODES, P3.GeneralInfo, 0, 0, False, P3.WaleSegments, HYDwaleSegmentlengths, P3), P3.HydraulicStruts(S3(I).SP_Index))
                End If

            Next

        End If

    End Sub
    'template: autocomplete HYD_wale
    Public Function autoCompleteHydWale(ByVal segmentlength As Double, ByRef refStrut As HydraulicStrut) As List(Of HYDstrutComponent)
        Dim LstToFill As New List(Of HYDstrutComponent)
        Dim Lmin As Double = refStrut.HYD_Lmin
        Dim Lmax As Double = refStrut.HYD_Lmax
        Dim Buseless As Boolean = False
        'genero dei valori teorici
        Dim LIST As New List(Of Double)
        ' Standard lengths are sorted in descending order, so larger pieces are used first; at
        ' least one standard length must exist, since item 0 is read directly.
        LIST.AddRange(refStrut.STDL)
        LIST.Sort()
        LIST.Reverse()
        ''inserisco colonne di transizione
        Dim transitionLength = getTransitionLength(refStrut, 2)
        ' Left and right transition lengths are taken off first. If what remains is at most Lmin,
        ' the loop never runs and the list stays empty.
        Dim LengthLeft = segmentlength - transitionLength
        Dim indexLengthPart As Integer = 0
        Dim currentLengthPart As Double = LIST.Item(indexLengthPart)
        Dim exit_ As Boolean = False
        LstToFill.Clear()
        ' Example with LengthLeft 9, Lmin 1, Lmax 2 and standard lengths {3, 2}: two 3s leave 3.
        ' Using 3 again would leave 0 and 2 would leave 1, neither above Lmin, so exit_ is set and
        ' a hydraulic of min(3, 2) = 2 is added.
        While Not LengthLeft <= Lmin
            If LengthLeft = currentLengthPart And Buseless Then
                'trovati esattamente
                'CREO IL TRATTO
                Dim MyNewSegm As New HYDstrutComponent
                With MyNewSegm
                    .Type = 0
                    .Length = currentLengthPart
                End With
                LstToFill.Add(MyNewSegm)

                LengthLeft -= currentLengthPart
                Exit While

            ElseIf (LengthLeft > Lmin And LengthLeft < Lmax) Or (exit_) Then
                'creo un hyd
                'CREO IL TRATTO
                Dim MyNewSegm As New HYDstrutComponent
                With MyNewSegm
                    .Type = 1
                    ' When entered through exit_, the remainder can exceed Lmax; the piece is
                    ' capped at Lmax and the loop ends anyway.
                    .Length = System.Math.Min(LengthLeft, Lmax)
                    .LengthOut = refStrut.HYD_Lout
                End With
                LstToFill.Insert(0, MyNewSegm)
                LengthLeft = 0
                Exit While
            Else
                ' A standard piece is only used if the part left after it stays above Lmin, which
                ' leaves room for the hydraulic.
                If LengthLeft - currentLengthPart > Lmin Then
                    'CREO IL TRATTO
                    Dim MyNewSegm As New HYDstrutComponent
                    With MyNewSegm
                        .Type = 0
                        .Length = currentLengthPart
                    End With
                    LstToFill.Add(MyNewSegm)
                    LengthLeft -= currentLengthPart
                Else
                    'devo usare un pezzo più piccolo
                    If indexLengthPart < LIST.Count - 1 Then
                        indexLengthPart += 1
                        currentLengthPart = LIST.Item(indexLengthPart)
                    Else
                        ' No smaller standard length is left, so the next pass is forced into the
                        ' hydraulic branch.
                        exit_ = True
                    End If
                End If
            End If
        End While
        Return LstToFill
    End Function 'template: geometry validation: hydraulic
    ''' <summary>
    ''' Counts components of type 1, which are the hydraulic pieces.
    ''' </summary>
    Public Function getHydraulicsCount(ByRef segList As List(Of HYDstrutComponent)) As Integer
        'returns the amount of hydraulics
        Dim count As Double
        For Each segment As HYDstrutComponent In segList
            If segment.Type = 1 Then count += 1
        Next
        getHydraulicsCount = count
    End Function
    ''' <summary>
    ''' pos selects which transitions are summed: 0 for left, 1 for right, 2 for both; any other
    ''' value returns 0.
    ''' </summary>
    Public Function getTransitionLength(ByRef refStrut As HydraulicStrut, ByVal pos As Integer) As Double
        '0-left 1-right 2-both'
        Dim length As Double
        If pos = 0 Or pos = 2 Then
            For Each tran As StrutTransition In refStrut.LeftTransitions
                length += tran.L
            Next
        End If
        If pos = 1 Or pos = 2 Then
            For Each tran As StrutTransition In refStrut.RightTransitions
                length += tran.L
            Next
        End If
        getTransitionLength = length

    End Function
    ''' <summary>
    ''' Rebuilds the transition components (type 3): existing ones are removed, left transitions are
    ''' inserted in order, and right transitions are appended at the end. Always returns True.
    ''' </summary>
    Public Function fixTransitions(ByRef segList As List(Of HYDstrutComponent), ByRef refStrut As HydraulicStrut) As Boolean
        Dim indexNtouse As Integer
        For i As Integer = segList.Count - 1 To 0 Step -1
            If segList.Item(i).Type = 3 Then segList.RemoveAt(i)
        Next
        If segList.Count > 0 Then
            ' In a non-empty list the left transitions go after the first component, which is
            ' where autoCompleteHydWale puts the hydraulic piece. Example: [H, F, F] with left
            ' transitions a, b becomes [H, a, b, F, F].
            indexNtouse = 1
        Else
            indexNtouse = 0
        End If

        'LEFT
        For Each tran As StrutTransition In refStrut.LeftTransitions
            Dim newTran As New HYDstrutComponent
            newTran.Type = 3
            newTran.Length = tran.L
            segList.Insert(indexNtouse, newTran)
            indexNtouse += 1
        Next

        For Each tran As StrutTransition In refStrut.RightTransitions
            Dim newTran As New HYDstrutComponent
            newTran.Type = 3
            newTran.Length = tran.L
            segList.Add(newTran)

        Next
        Return True

    End Function
    ''' <summary>
    ''' Returns totalLength minus the lengths used. With the flag set, hydraulic pieces count at
    ''' rangeMin, their fully compressed length, instead of their current Length.
    ''' </summary>
    Public Function getRemainingLength(ByVal totalLength As Double, ByRef segList As List(Of HYDstrutComponent), ByVal flagRemaingWithHydFullyCompressed As Boolean) As Double
        Dim usedLenght As Double
        For Each segment As HYDstrutComponent In segList
            If segment.Type = 1 And flagRemaingWithHydFullyCompressed Then
                usedLenght += segment.rangeMin
            Else
                usedLenght += segment.Length

            End If
        Next
        getRemainingLength = totalLength - usedLenght

    End Function
    ''' <summary>
    ''' Shares the remaining length equally among the hydraulic pieces, counting them at rangeMin,
    ''' and clamps each to [Lmin, Lmax]. Returns False when there are no hydraulics or any clamp was
    ''' applied. Example: total 10, fixed pieces 6, two hydraulics with rangeMin 0.5 leave 3, so
    ''' each gets 1.5 plus its rangeMin, i.e. 2.
    ''' </summary>
    Public Function adjustHydraulics(ByVal totalLength As Double, ByRef segList As List(Of HYDstrutComponent), ByRef refStr As HydraulicStrut) As Boolean
        Dim totNhyd As Integer = getHydraulicsCount(segList)
        'True-extend or unaffected
        If totNhyd = 0 Then
            Return False
        End If
        Dim flagCanAdjust As Boolean = True  'True if hydraulics CAN be expanded to fit the required length
        Dim Lmin As Double = refStr.HYD_Lmin
        Dim Lmax As Double = refStr.HYD_Lmax
        Dim remainingLenDivNhyd As Double = getRemainingLength(totalLength, segList, True) / totNhyd

        For Each segment As HYDstrutComponent In segList
            If segment.Type = 1 Then
                Dim a As Double = remainingLenDivNhyd + segment.rangeMin
                If a >= Lmin Then
                    segment.Length = Math.Min(a, Lmax)
                    If a > Lmax Then
                        segment.Length = Lmax
                        flagCanAdjust = False
                    End If
                Else
                    ' A share below Lmin is raised to Lmin, so the pieces then exceed totalLength
                    ' and the result is False.
                    flagCanAdjust = False
                    segment.Length = Lmin
                End If
            End If
        Next

        Return flagCanAdjust

    End Function
    ''' <summary>
    ''' Returns the type of the first segment whose closed range [L1, L2] contains pos, so at a
    ''' shared boundary the earlier segment wins; returns -1 when no segment contains pos.
    ''' </summary>
    Public Function getSegmentTypeAt(ByVal pos As Double, ByRef refSeg As List(Of HYDwaleSEG)) As Integer
        'gets the HYD_segment type at a given position pos
        For Each Seg As HYDwaleSEG In refSeg
            If pos >= Seg.L1 And pos <= Seg.L2 Then
                getSegmentTypeAt = Seg.Type
                Exit Function
            End If
        Next
        getSegmentTypeAt = -1
    End Function
    Public Function GetStartEndNodes(ByRef MyN As Integer, ByRef NN As List(Of NODE), ByRef MyI As ProjectInformation,
         ByRef WLS As List(Of WaleSegment), ByVal OptConsiderWaleConnectors As Boolean, ByRef P3 As Project3D_Deep, Optional ByRef ConnectorFoundStart As Boolean = False, Optional ByRef ConnectorFoundEnd As Boolean = False) As List(Of NODE)
        Dim MyLIST As New List(Of NODE)
        Dim N1 As New NODE(False)
        Dim N2 As New NODE(False)
        Dim Y1 As Double, Y2 As Double
        ' Start and end nodes come from SetStartAndEndNodes using the project's wall perimeters;
        ' the Y1 and Y2 values it fills are not returned.
        SetStartAndEndNodes(N1, N2, NN, Y1, Y2, P3.WallPerimeters, WLS, OptConsiderWaleConnectors, P3, ConnectorFoundStart, ConnectorFoundEnd)
        MyLIST.Add(N1)
        MyLIST.Add(N2)
        Return MyLIST
    End Function
    ''' <summary>
    ''' Lists the indices of active stages. Example: with 4 flags (Imax 3), the last one active and
    ''' Nstages 6, stages 4, 5 and 6 are added, because a strut active at the last stored stage
    ''' counts as active beyond it.
    ''' </summary>
    Public Function ReturnListOfActiveStages(Optional ByVal ExtendToNstages As Boolean = False, Optional ByVal Nstages As Integer = 0) As List(Of Integer)
        Dim MyLIST As New List(Of Integer)
        For I = 0 To Me.IsActive.GetUpperBound(0)
            If Me.IsActive(I) Then MyLIST.Add(I)
        Next
        'to considera previous collapse actions
        If ExtendToNstages Then
            Dim Imax As Integer = Me.IsActive.GetUpperBound(0)
            If Me.IsActive(Imax) And Nstages > Imax Then
                For I = Imax + 1 To Nstages
                    MyLIST.Add(I)
                Next
            End If
        End If

        Return MyLIST
    End Function
    Public Function ReturnIsActive(ByRef MyN As Integer) As Boolean
        If Me.IsActive Is Nothing Then Return False
        Dim ustage As Integer = MyN
        ' Stages beyond the stored array reuse the last flag; a negative stage is not clamped.
        ustage = Math.Min(Me.IsActive.GetUpperBound(0), MyN)
        Return IsActive(ustage)
    End Function
    ''' <summary>
    ''' Start and end nodes are found without wale connectors, and each length point is then placed
    ''' along the strut's plan direction from the start node.
    ''' </summary>
    Public Sub RepositiionLengthPoints(ByRef MyN As Integer, ByRef NN As List(Of NODE), ByRef MyI As ProjectInformation,
         ByRef WLS As List(Of WaleSegment), ByRef P3 As Project3D_Deep)
        If Me.LengthPTS.Count = 0 Then Exit Sub
        Dim NSEG = Me.GetStartEndNodes(MyN, NN, MyI, WLS, False, P3, False, False)
        If NSEG.Count = 2 Then
            Dim Theta = FindAnglefromX(NSEG(0), NSEG(1))
            For I = 0 To Me.LengthPTS.Count - 1
                Me.SetRepositionLengthPoint(Me.LengthPTS(I), NSEG(0), Theta)
            Next
        End If
    End Sub
    ''' <summary>
    ''' The point is set at distance L from ND0 in plan along THETArad and takes ND0's elevation.
    ''' Example: L = 2 and THETArad = 0 move it 2 along X.
    ''' </summary>
    Public Sub SetRepositionLengthPoint(ByRef LP As StrutLengthPoint, ND0 As NODE, ByRef THETArad As Double)
        LP.POS.X = ND0.X + LP.L * Math.Cos(THETArad)
        LP.POS.Y = ND0.Y + LP.L * Math.Sin(THETArad)
        LP.POS.Z = ND0.Z
    End Sub
    ''' <summary>
    ''' Derives unbraced lengths from the largest gap between bracing points on [0, Lfree]; points
    ''' at or beyond Lfree are ignored, and with no effective bracing the custom values are switched
    ''' off.
    ''' </summary>
    Public Sub SetSupportUnbracedLengthsForLengthPoints()
        If Me.LengthPTS.Count = 0 Then Me.MySupport.UseCustomUnbraced = False : Exit Sub
        Dim LuHz As New List(Of Double)
        Dim LuVert As New List(Of Double)
        LuHz.Add(0)
        LuVert.Add(0)
        For I = 0 To Me.LengthPTS.Count - 1
            If LengthPTS(I).L < Me.MySupport.Lfree Then
                Select Case LengthPTS(I).FixityMode
                    ' BraceHorizontal points are added to LuVert and BraceVertical points to LuHz;
                    ' below, LuV is computed from the LuHz gaps and LuH from the LuVert gaps.
                    Case LengthPointFixityModes.BraceHV
                        LuHz.Add(LengthPTS(I).L)
                        LuVert.Add(LengthPTS(I).L)
                    Case LengthPointFixityModes.BraceHorizontal
                        LuVert.Add(LengthPTS(I).L)
                    Case LengthPointFixityModes.BraceVertical
                        LuHz.Add(LengthPTS(I).L)
                End Select

            End If
        Next
        LuHz.Add(Me.MySupport.Lfree)
        LuVert.Add(Me.MySupport.Lfree)
        If LuHz.Count = 2 And LuVert.Count = 2 Then Me.MySupport.UseCustomUnbraced = False : Exit Sub
        Me.MySupport.UseCustomUnbraced = True
        Dim LmaxVert As Double, LmaxHz As Double
        For I = 0 To LuHz.Count - 2
            ' Example: Lfree 10 with one BraceVertical point at 3 gives LuHz {0, 3, 10}, so LuV =
            ' 7, while LuVert stays {0, 10} and LuH = 10.
            LmaxVert = Math.Max(LmaxVert, LuHz.Item(I + 1) - LuHz.Item(I))
        Next
        For I = 0 To LuVert.Count - 2
            LmaxHz = Math.Max(LmaxHz, LuVert.Item(I + 1) - LuVert.Item(I))
        Next
        Me.MySupport.LuH = LmaxHz
        Me.MySupport.LuV = LmaxVert
    End Sub
    ''' <summary>
    ''' Returns the first strut with a matching tag, or Nothing when there is none.
    ''' </summary>
    Public Shared Function ReturnFromTag(ByRef ST3 As List(Of Strut3DD), ByRef ValTag As String) As Strut3DD
        For Each A In ST3
            If A.Tag = ValTag Then Return A
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the zero-based position of the first strut with a matching tag, or -1.
    ''' </summary>
    Public Shared Function ReturnIndexFromTag(ByRef ST3 As List(Of Strut3DD), ByRef ValTag As String) As Integer
        Dim COUNT As Integer = -1
        For Each A In ST3
            COUNT += 1
            If A.Tag = ValTag Then Return COUNT
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Returns the first strut with a matching name, or Nothing when there is none.
    ''' </summary>
    Public Shared Function ReturnFromName(ByRef ST3 As List(Of Strut3DD), ByRef ValName As String) As Strut3DD
        For Each A In ST3
            If A.Name = ValName Then Return A
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Selection uses only the start node's Z, with both limits inclusive; wale connectors are not
    ''' considered when finding that node.
    ''' </summary>
    Public Shared Function ReturnListWithinElevationLimits(ByRef ST3 As List(Of Strut3DD), ByRef MaxEL As Double, ByRef MinEL As Double,
                                                       ByRef P3 As Project3D_Deep) As List(Of Strut3DD)
        Dim mylist As New List(Of Strut3DD)
        For I = 0 To ST3.Count - 1
            Dim NSEG = ST3.Item(I).GetStartEndNodes(0, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3, False, False)
            If MinEL <= NSEG.Item(0).Z And NSEG.Item(0).Z <= MaxEL Then
                mylist.Add(ST3.Item(I))
            End If
        Next
        Return mylist
    End Function
    ''' <summary>
    ''' Writes one GENNAME element with an ID attribute, holding one child per strut numbered from
    ''' 1; a Nothing list gives an empty element.
    ''' </summary>
    Public Shared Sub WriteXMLlist(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef sl As List(Of Strut3DD))
        wn.WriteStartElement(GENNAME)
        wn.WriteAttributeString("ID", ID)
        Dim COUNT As Integer
        If sl IsNot Nothing Then
            For Each PA In sl
                COUNT += 1
                PA.WriteToXML(wn, "Strut3DD", COUNT)
            Next
        End If
        wn.WriteEndElement()
    End Sub
    ''' <summary>
    ''' The target list is cleared first; only nodes named "Strut3DD" are read, and all other nodes
    ''' are skipped.
    ''' </summary>
    Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef sl As List(Of Strut3DD))
        sl.Clear()
        For Each node1 As System.Xml.XmlNode In wn
            Select Case node1.LocalName
                Case "Strut3DD"
                    Dim MyPR As New Strut3DD
                    MyPR.ReadXML(node1.ChildNodes)
                    sl.Add(MyPR)
            End Select
        Next
    End Sub

End Class

End Module
